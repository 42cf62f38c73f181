Imports System.Text

' The mail part (002): clsSendSmtpMail and clsReceivePop3Mail, called as a program calls them.
Public Class MailLibraryTests

    ' Answers the detail screen that the library opens when the sender has no server stored.
    Private Shared Function RegisterDetails(ByVal ParamArray fields() As String) As Task
        WatchForms()
        Return Task.Run(Sub()
                            Dim detail As Form = WaitForm("frmMailInfo")
                            For Each field As String In fields
                                SetText(detail, "txt" & field.Split("="c)(0), field.Split("="c)(1))
                            Next
                            Click(detail, "cmdEntry")
                        End Sub)
    End Function

    <Fact>
    Public Sub SendsThroughTheSendersSmtpServer()
        NewHome()
        Using smtp As New SmtpListener(25)
            Dim registering As Task = RegisterDetails("SmtpServer=127.0.0.1", "SmtpUserID=smtpuser", "SmtpPassword=smtppass")

            Assert.True(New clsSendSmtpMail().gfnc_blnSendMail("from@example.com", {" to@example.com", "cc@example.com "}, "件名", "本文です"))

            registering.Wait()
            Dim mail As SmtpListener.Mail = Assert.Single(smtp.Mails)
            Assert.Equal("from@example.com", mail.Sender)
            Assert.Equal({"to@example.com", "cc@example.com"}, mail.Recipients)
            Assert.Equal("smtpuser:smtppass", mail.Login)
            Assert.Equal("件名", mail.Message.Subject)
            Assert.Equal("本文です", mail.Message.TextBody.TrimEnd())
        End Using

        Assert.False(New clsSendSmtpMail().gfnc_blnSendMail("from@example.com", {"to@example.com"}, "件名", "本文です"))
    End Sub

    <Fact>
    Public Sub ReceivesParsesSavesAndDeletesTheMails()
        Dim home As String = NewHome()
        Environment.CurrentDirectory = home
        Dim jis As Encoding = Encoding.GetEncoding("iso-2022-jp")
        Using pop3 As New Pop3Responder()
            pop3.Messages.Add("To: <to@example.com>" & vbCrLf & "From: <from@example.com>" & vbCrLf & "Date: Tue, 15 Dec 2026 09:30:05 +0900" & vbCrLf &
                              "Subject: Plain subject" & vbCrLf & "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf & "First body")
            pop3.Messages.Add("To: <to@example.com>," & vbCrLf & " <to2@example.com>" & vbCrLf & "From: <other@example.com>" & vbCrLf & "Cc: <cc@example.com>" & vbCrLf &
                              "Date: Wed, 16 Dec 2026 10:00:00 +0900" & vbCrLf & "Subject: =?ISO-2022-JP?B?" & Convert.ToBase64String(jis.GetBytes("日本語の件名")) & "?=" & vbCrLf &
                              "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf & Encoding.ASCII.GetString(jis.GetBytes("日本語の本文")))
            Dim registering As Task = RegisterDetails("Pop3Server=127.0.0.1", "Pop3Port=" & pop3.Port, "Pop3UserID=popuser", "Pop3Password=poppass")

            Dim mails As clsReceivePop3Mail.ReceiveMail() = New clsReceivePop3Mail().gfnc_strReceiveMails("from@example.com", False)

            registering.Wait()
            Assert.Equal("popuser:poppass", pop3.Login)
            Assert.Equal(2, mails.Length)
            Assert.Equal({"from@example.com", "to@example.com", "Plain subject", "2026/12/15 9:30:05"},
                         {mails(0).FromAddress, String.Join(",", mails(0).ToAddresses), mails(0).Subject, mails(0).SendDateTime.ToString("yyyy/MM/dd H:mm:ss")})
            Assert.Null(mails(0).CcAddresses)
            Assert.Contains("First body", mails(0).Body)
            Assert.Equal({"other@example.com", "to@example.com,to2@example.com", "cc@example.com", "日本語の件名"},
                         {mails(1).FromAddress, String.Join(",", mails(1).ToAddresses), String.Join(",", mails(1).CcAddresses), mails(1).Subject})
            Assert.Contains("日本語の本文", mails(1).Body)
            Assert.Contains(IO.Directory.GetFiles(home), Function(file) IO.Path.GetFileName(file) Like "c:\temp\########_######.txt" AndAlso IO.File.ReadAllText(file).Contains("From: <"))

            Assert.Equal(2, New clsReceivePop3Mail().gfnc_strReceiveMails("from@example.com", True).Length)
            Assert.Empty(pop3.Messages)
            Assert.Null(New clsReceivePop3Mail().gfnc_strReceiveMails("from@example.com", False))
        End Using
    End Sub

End Class
