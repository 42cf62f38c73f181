' The size check: ZenvaVex <file> [limit].
Public Class SizeCheckTests

    ' Stores both addresses and a sender record whose SMTP server is the given port on 127.0.0.1.
    Private Function Prepare(ByVal smtpPort As Integer, ByVal ParamArray record() As String) As String
        Dim home As String = NewHome()
        Store("ZenvaVex", "SendMailAddress=from@example.com", "ReceiveMailAddress=to@example.com")
        Store("from@example.com", {"MailName=送信者", "SmtpServer=127.0.0.1", "SmtpPort=" & smtpPort}.Concat(record).ToArray())
        Return home
    End Function

    Private Function NewFile(ByVal home As String, ByVal size As Long) As String
        Dim path As String = IO.Path.Combine(home, "data.bin")
        Using file As New IO.FileStream(path, IO.FileMode.Create)
            ' SetLength gives the file its exact byte size without writing any data, so only the
            ' length matters to the check.
            file.SetLength(size)
        End Using
        Return path
    End Function

    <Fact>
    Public Sub MailsTheReceiverWhenTheFileIsLargerThanTheLimit()
        Using smtp As New SmtpListener()
            Dim home As String = Prepare(smtp.Port)
            ' 3 * 1024 * 1024 bytes is 3,145,728, which the body shows as 3,072 KB against the 10
            ' KB limit.
            Dim path As String = NewFile(home, 3 * 1024 * 1024)

            ' A run with no second argument prints nothing when the mail is sent.
            Assert.Equal("", Run(home, Nothing, path, "10K"))

            Dim mail As SmtpListener.Mail = Assert.Single(smtp.Mails)
            Assert.Equal("from@example.com", mail.Sender)
            Assert.Equal({"to@example.com"}, mail.Recipients)
            Assert.Equal("送信者", mail.Message.From.Mailboxes.Single().Name)
            ' The subject ends in a date and time to the minute, so it is matched by pattern, not
            ' by equality.
            Assert.Matches("^【ZenvaVex エラー】 \d{4}/\d\d/\d\d \d\d:\d\d$", mail.Message.Subject)
            Assert.Equal(path & vbLf & "のファイルサイズがリミットを越えました。" & vbLf &
                         "ファイルサイズ： 3,072 KB" & vbLf & "リミットサイズ：    10 KB" & vbLf, mail.Message.TextBody)
            ' With no Authenticate entry in the record, the mail goes out without a login.
            Assert.Null(mail.Login)
        End Using
    End Sub

    <Fact>
    Public Sub ReadsTheLimitInItsUnitAndShowsBothSizesInIt()
        ' Each case is limit text, file size, expected file size text and expected limit text.
        ' Both sizes use the limit's unit, rounded to whole units: 3000 bytes is 2.93 KB and shows
        ' as 3 KB, and 1,572,864 bytes is 1.5 MB and shows as 2 MB. Numbers are right-aligned in
        ' six characters, and 1,000,000 overflows the padding. Nothing means no mail is expected.
        For Each limitCase As Object() In {
                ({"100", 101L, "   101 B", "   100 B"}),
                ({"100b", 101L, "   101 B", "   100 B"}),
                ({"100", 1000000L, "1,000,000 B", "   100 B"}),
                ({"2KB", 3000L, "     3 KB", "     2 KB"}),
                ({"1M", 1572864L, "     2 MB", "     1 MB"}),
                ({"1GB", 1073741825L, "     1 GB", "     1 GB"}),
                ({"", 1932735284L, "     2 GB", "     2 GB"}),
                ({"10K", 10240L, Nothing, Nothing}),
                ({"", 1932735283L, Nothing, Nothing})}
            Using smtp As New SmtpListener()
                Dim home As String = Prepare(smtp.Port)
                Run(home, Nothing, NewFile(home, limitCase(1)), limitCase(0))

                If limitCase(2) Is Nothing Then
                    Assert.Empty(smtp.Mails)
                Else
                    Dim body As String = Assert.Single(smtp.Mails).Message.TextBody
                    Assert.Contains("ファイルサイズ：" & limitCase(2) & vbLf & "リミットサイズ：" & limitCase(3) & vbLf, body)
                End If
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AuthenticatesWithSmtpOrPop3UserWhenAsked()
        ' Same=False logs in with the SMTP account and Same=True with the POP3 account, so the
        ' expected login differs although both accounts are stored.
        For Each authCase As String() In {
                ({"Authenticate=True", "Same=False", "smtpuser:smtppass"}),
                ({"Authenticate=True", "Same=True", "popuser:poppass"})}
            Using smtp As New SmtpListener()
                Dim home As String = Prepare(smtp.Port, authCase(0), authCase(1), "SmtpUserID=smtpuser", "SmtpPassword=smtppass", "Pop3UserID=popuser", "Pop3Password=poppass")
                Run(home, Nothing, NewFile(home, 2048), "1K")

                Assert.Equal(authCase(2), Assert.Single(smtp.Mails).Login)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ShowsWhatWentWrong()
        Dim home As String = NewHome()
        ' A home with no stored settings asks for initial setup before looking at the file.
        Assert.Contains("初期設定を行ってください", Run(home, "ProgramRun.PrintDialogs", "/tmp/none.bin"))

        home = Prepare(1)
        Assert.Equal("[dialog] 指定されたファイルが存在しません", Run(home, "ProgramRun.PrintDialogs", IO.Path.Combine(home, "none.bin")).Trim())

        Dim path As String = NewFile(home, 2048)
        ' Dialog lines break with CRLF, not the LF used in the mail body, and a sending failure
        ' adds a warning after the size report.
        Assert.Equal("[dialog] 接続失敗" & vbLf & "[dialog] " & path & vbCrLf & "のファイルサイズがリミットを越えました。" & vbCrLf &
                     "ファイルサイズ：     2 KB" & vbCrLf & "リミットサイズ：     1 KB" & vbCrLf & vbCrLf & "【注意！】エラーメールの送信に失敗しました。",
                     Run(home, "ProgramRun.PrintDialogs", path, "1K").Trim())
    End Sub

End Class
