' Example of the mail part: sends one mail from the sender given on the command line to itself
' with clsSendSmtpMail, then lists what clsReceivePop3Mail receives for that sender.
'   mono ZenvaVex.MailExample.exe sender@example.com
' The sender's servers are those of its detail record, which the library asks for when missing.
Module Program

    Sub Main(ByVal args() As String)
        Dim strFromAddress As String = args(0)

        Console.WriteLine("sent: " & New ZenvaVex.clsSendSmtpMail().gfnc_blnSendMail(strFromAddress, {strFromAddress}, "ZenvaVex example", "A mail sent by the example."))

        Dim mails As ZenvaVex.clsReceivePop3Mail.ReceiveMail() = New ZenvaVex.clsReceivePop3Mail().gfnc_strReceiveMails(strFromAddress, False)
        If mails Is Nothing Then
            Console.WriteLine("no mails")
            Return
        End If
        For Each mail As ZenvaVex.clsReceivePop3Mail.ReceiveMail In mails
            Console.WriteLine(mail.SendDateTime & "  " & mail.FromAddress & "  " & mail.Subject)
        Next
    End Sub

End Module
