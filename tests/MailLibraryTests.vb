Imports System.Security.Cryptography.X509Certificates
Imports System.Text

' The mail part (002): clsSendSmtpMail and clsReceivePop3Mail, called as a program calls them, in
' a process of their own, since they may open the detail screen.
Public Class MailLibraryTests

    ' Answers the detail screen that the library opens when the sender has no server stored.
    Private Shared Sub RegisterServer(ByVal field As String)
        ' Runs on its own thread because the library shows frmMailInfo modally and blocks its
        ' caller. This thread waits for that window, fills the one server field with the loopback
        ' address and presses Entry, which stores it under the sender's key.
        Dim thread As New Threading.Thread(
            Sub()
                Dim detail As Form = WaitForm("frmMailInfo")
                SetText(detail, field, "127.0.0.1")
                Click(detail, "cmdEntry")
            End Sub)
        ' Background, so a waiting thread does not keep the driver's process alive after the
        ' driver returns.
        thread.IsBackground = True
        thread.Start()
    End Sub

    <Fact>
    Public Sub SendsThroughTheSendersSmtpServer()
        Dim home As String = NewHome()
        ' Only the credentials are stored, not the server, so the library must open the detail
        ' screen and RegisterServer answers it.
        Store("from@example.com", "SmtpUserID=smtpuser", "SmtpPassword=smtppass")
        Using smtp As New SmtpListener(25)
            ' RunAlone runs SendDriver in a process of its own with this home, and the driver
            ' prints the library's Boolean result.
            Assert.Equal("True", RunAlone(home, "MailLibraryTests.SendDriver").Trim())

            Dim mail As SmtpListener.Mail = Assert.Single(smtp.Mails)
            Assert.Equal("from@example.com", mail.Sender)
            ' The driver passes addresses with spaces around them; the listener receives them bare
            ' and in the given order.
            Assert.Equal({"to@example.com", "cc@example.com"}, mail.Recipients)
            Assert.Equal("smtpuser:smtppass", mail.Login)
            ' Secure is set only when the client sent STARTTLS.
            Assert.True(mail.Secure)
            Assert.Equal("件名", mail.Message.Subject)
            Assert.Equal("本文です", mail.Message.TextBody.TrimEnd())
        End Using

        ' The same home is used without calling NewHome, so the server stored by the first run
        ' remains. With the listener disposed, the send fails and the driver prints False.
        Assert.Equal("False", RunAlone(home, "MailLibraryTests.SendDriver").Trim())
    End Sub

    Public Shared Sub SendDriver()
        RegisterServer("txtSmtpServer")
        ' Accepts only a certificate whose hash equals that of the listener's smtp.pfx, so the
        ' STARTTLS handshake can succeed against the test certificate.
        Net.ServicePointManager.ServerCertificateValidationCallback =
            Function(sender, certificate, chain, errors) certificate.GetCertHashString() = New X509Certificate2(SmtpListener.CertificatePath).GetCertHashString()
        Console.WriteLine(New clsSendSmtpMail().gfnc_blnSendMail("from@example.com", {" to@example.com", "cc@example.com "}, "件名", "本文です"))
    End Sub

    <Fact>
    Public Sub ReceivesParsesSavesAndDeletesTheMails()
        Dim home As String = NewHome()
        Dim jis As Encoding = Encoding.GetEncoding("iso-2022-jp")
        Using pop3 As New Pop3Responder()
            Store("from@example.com", "Pop3Port=" & pop3.Port, "Pop3UserID=popuser", "Pop3Password=poppass")
            pop3.Messages.Add("To: <to@example.com>" & vbCrLf & "From: <from@example.com>" & vbCrLf & "Date: Tue, 15 Dec 2026 09:30:05 +0900" & vbCrLf &
                              "Subject: Plain subject" & vbCrLf & "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf & "First body")
            ' The To header is folded onto a second line, and the subject is an RFC 2047 B-encoded
            ' word, so this message exercises unfolding and header decoding.
            pop3.Messages.Add("To: <to@example.com>," & vbCrLf & " <to2@example.com>" & vbCrLf & "From: <other@example.com>" & vbCrLf & "Cc: <cc@example.com>" & vbCrLf &
                              "Date: Wed, 16 Dec 2026 10:00:00 +0900" & vbCrLf & "Subject: =?ISO-2022-JP?B?" & Convert.ToBase64String(jis.GetBytes("日本語の件名")) & "?=" & vbCrLf &
                              "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf & Encoding.ASCII.GetString(jis.GetBytes("日本語の本文")))
            pop3.Messages.Add("From: Third Sender <third@example.com>" & vbCrLf & "To: Receiver <to@example.com>" & vbCrLf & "In-Reply-To: <id@example.com>" & vbCrLf &
                              "Date: Thu, 17 Dec 2026 08:00:00 -0500" & vbCrLf & "Subject: Re: what? now" & vbCrLf & "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf & "Third body")
            ' Fields in each expected line are sender, To joined by commas, Cc (empty when there
            ' is none), send time, subject and body, separated by "|". The third mail keeps the
            ' clock time written in its Date header despite its different offset.
            Dim mails As String() = {"[mail] from@example.com|to@example.com||2026/12/15 09:30:05|Plain subject|First body",
                                     "[mail] other@example.com|to@example.com,to2@example.com|cc@example.com|2026/12/16 10:00:00|日本語の件名|日本語の本文",
                                     "[mail] third@example.com|to@example.com||2026/12/17 08:00:00|Re: what? now|Third body"}

            Dim output As String = RunAlone(home, "MailLibraryTests.ReceiveDriver")

            ' The driver receives three times (keep, delete, then the emptied box), so the three
            ' mails appear twice and the last run prints Nothing.
            Assert.Equal(mails.Concat(mails).Concat({"[mail] Nothing"}), output.Split({vbLf}, StringSplitOptions.None).Where(Function(line) line.StartsWith("[mail]")))
            Assert.Equal("popuser:poppass", pop3.Login)
            ' The POP3 password must not appear anywhere in the driver's output.
            Assert.DoesNotContain("poppass", output)
            ' The deleting run marked every message with DELE, and its QUIT removed them from the
            ' responder.
            Assert.Empty(pop3.Messages)
            ' In Like, each # matches one digit, and the literal "c:\temp\" prefix is part of the
            ' file name sought in home. Each expected sender must occur in at least one dump.
            Dim dumps As String() = IO.Directory.GetFiles(home).Where(Function(file) IO.Path.GetFileName(file) Like "c:\temp\########_######_#.txt").Select(AddressOf IO.File.ReadAllText).ToArray()
            Assert.All({"<from@example.com>", "<other@example.com>", "<third@example.com>"}, Sub(sender) Assert.Contains(dumps, Function(dump) dump.Contains(sender)))
        End Using
    End Sub

    <Fact>
    Public Sub StopsWhenTheServerHangsUp()
        Dim home As String = NewHome()
        Using pop3 As New Pop3Responder()
            ' The responder drops the connection at RETR without replying, and the library must
            ' raise ApplicationException with a message ending in "Connection closed".
            pop3.HangUpOnRetr = True
            pop3.Messages.Add("From: <from@example.com>")
            Store("from@example.com", "Pop3Server=127.0.0.1", "Pop3Port=" & pop3.Port)
            Assert.EndsWith("Connection closed", RunAlone(home, "MailLibraryTests.ReceiveOnceDriver").Trim())
        End Using
    End Sub

    Public Shared Sub ReceiveOnceDriver()
        Try
            Call New clsReceivePop3Mail().gfnc_strReceiveMails("from@example.com", False)
        Catch ex As ApplicationException
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ' Receives three times: keeping the mails, deleting them, and from the emptied box.
    Public Shared Sub ReceiveDriver()
        RegisterServer("txtPop3Server")
        For Each blnDelete As Boolean In {False, True, False}
            Dim mails As clsReceivePop3Mail.ReceiveMail() = New clsReceivePop3Mail().gfnc_strReceiveMails("from@example.com", blnDelete)
            If mails Is Nothing Then Console.WriteLine("[mail] Nothing")
            ' If(mails, {}) lets Nothing be looped over like an empty array.
            For Each mail As clsReceivePop3Mail.ReceiveMail In If(mails, {})
                ' The body is trimmed of CR, LF and "." at both ends before comparison.
                Console.WriteLine("[mail] " & String.Join("|", mail.FromAddress, Join(mail.ToAddresses, ","), Join(If(mail.CcAddresses, {}), ","),
                                                          mail.SendDateTime.ToString("yyyy/MM/dd HH:mm:ss"), mail.Subject, mail.Body.Trim(vbCr, vbLf, "."c)))
            Next
        Next
    End Sub

End Class
