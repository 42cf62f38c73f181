' The settings screen: ZenvaVex started with no arguments.
Public Class SettingsScreenTests

    ''' <summary>
    ''' This test process shares the program runs' home and registry store, so values the program
    ''' wrote are visible here after Run returns.
    ''' </summary>
    Private ReadOnly m_objRegistry As New edtRegistryD()

    ''' <summary>
    ''' Joins the two stored addresses with "|"; "|" alone means neither was stored.
    ''' </summary>
    Private Function StoredAddresses() As String
        Return m_objRegistry.gfnc_strRegistry("ZenvaVex", "SendMailAddress") & "|" & m_objRegistry.gfnc_strRegistry("ZenvaVex", "ReceiveMailAddress")
    End Function

    <Fact>
    Public Sub ShowsStoredAddresses()
        Dim home As String = NewHome()
        Store("ZenvaVex", "SendMailAddress=from@example.com", "ReceiveMailAddress=to@example.com")

        ' Run starts ZenvaVex.exe with this driver beside it, and the driver prints the window
        ' title and both text boxes.
        Dim output As String = Run(home, "SettingsScreenTests.ShowsStoredAddressesDriver")

        Assert.Equal("ZenvaVex|from@example.com|to@example.com", output.Trim())
    End Sub

    Public Shared Sub ShowsStoredAddressesDriver()
        Dim form As Form = WaitForm("Form1")
        Console.WriteLine(form.Text & "|" & GetText(form, "txtSendMailAddress") & "|" & GetText(form, "txtReceiveMailAddress"))
        ' Closing the main window ends the program, so Run can return.
        form.Invoke(Sub() form.Close())
    End Sub

    <Fact>
    Public Sub EntryStoresTrimmedAddresses()
        Dim home As String = NewHome()
        ' A detail record exists for the sender. The errors test shows Entry rejecting a sender
        ' that has no record.
        Store("from@example.com", "MailName=Sender")

        Dim output As String = Run(home, "SettingsScreenTests.EntryStoresTrimmedAddressesDriver")

        ' Empty output means no message box appeared.
        Assert.Equal("", output)
        ' Spaces around both addresses are trimmed before storing.
        Assert.Equal("from@example.com|to@example.com", StoredAddresses())
    End Sub

    Public Shared Sub EntryStoresTrimmedAddressesDriver()
        Dim form As Form = WaitForm("Form1")
        SetText(form, "txtSendMailAddress", "  from@example.com ")
        SetText(form, "txtReceiveMailAddress", " to@example.com  ")
        Click(form, "cmdEntry")
        ' PrintDialogs blocks until the program ends. WaitForm gives up after 300 tries, so the
        ' run passes only if Entry ends the program without showing a message box.
        PrintDialogs()
    End Sub

    <Fact>
    Public Sub EntryShowsSenderAndReceiverErrorsInOneDialog()
        Dim home As String = NewHome()
        ' The record sits under a key with no "@", so the third case shows the address check
        ' failing even though a record exists.
        Store("from.example.com", "MailName=Sender")

        Dim output As String = Run(home, "SettingsScreenTests.EntryShowsErrorsDriver")

        ' All errors from one click are joined in one dialog, sender first. The cases are blank
        ' fields; a sender with no record plus a malformed receiver; and a malformed sender.
        Assert.Equal({"[dialog] 送信元メールアドレスを指定してください送信先メールアドレスを指定してください",
                      "[dialog] 送信元メールアドレスの詳細情報を登録してください正しい送信先メールアドレスを指定してください",
                      "[dialog] 正しい送信元メールアドレスを指定してください"},
                     output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        ' None of the three clicks stored anything.
        Assert.Equal("|", StoredAddresses())
    End Sub

    Public Shared Sub EntryShowsErrorsDriver()
        Dim form As Form = WaitForm("Form1")
        For Each addresses As String() In {({"", " "}), ({"nobody@example.com", "to.example.com"}), ({"from.example.com", "to@example.com"})}
            SetText(form, "txtSendMailAddress", addresses(0))
            SetText(form, "txtReceiveMailAddress", addresses(1))
            Click(form, "cmdEntry")
            ' PrintDialog waits until the message box's loop has ended, so the next SetText does
            ' not meet an open modal dialog.
            PrintDialog()
        Next
        form.Invoke(Sub() form.Close())
    End Sub

    <Fact>
    Public Sub DetailScreenShowsAndStoresTheSendersRecord()
        Dim home As String = NewHome()
        Store("from@example.com", "MailName=Old name", "Same=True")

        Dim output As String = Run(home, "SettingsScreenTests.DetailScreenDriver")

        ' The first line is the error for Guide with an empty sender. The second is what the
        ' detail screen loaded: the stored name, chkSame checked from "True", and chkAuthenticate
        ' unchecked because that field was never stored.
        Assert.Equal({"[dialog] 送信元メールアドレスを指定してください", "Old name|True|False"}, output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Dim objMailInfo As New entMailInfoD("from@example.com")
        Assert.Equal({"New name", "smtp.example.com", "587", "True", "False", "smtpuser", "smtppass", "pop.example.com", "110", "popuser", "poppass"},
                     {objMailInfo.MailName, objMailInfo.SmtpServer, objMailInfo.SmtpPort, objMailInfo.Authenticate, objMailInfo.Same, objMailInfo.SmtpUserID,
                      objMailInfo.SmtpPassword, objMailInfo.Pop3Server, objMailInfo.Pop3Port, objMailInfo.Pop3UserID, objMailInfo.Pop3Password})
        Assert.Equal("|", StoredAddresses())
    End Sub

    Public Shared Sub DetailScreenDriver()
        Dim form As Form = WaitForm("Form1")
        Click(form, "cmdGuide")
        PrintDialog()
        ' The address has spaces around it; the record read back under the bare address shows that
        ' the detail screen used the trimmed form.
        SetText(form, "txtSendMailAddress", " from@example.com ")
        Click(form, "cmdGuide")
        Dim detail As Form = WaitForm("frmMailInfo")
        ' The controls are fetched here but read and set only through Invoke, since they belong to
        ' the program's UI thread.
        Dim chkSame As CheckBox = detail.Controls("chkSame")
        Dim chkAuthenticate As CheckBox = detail.Controls("chkAuthenticate")
        Console.WriteLine(GetText(detail, "txtMailName") & "|" & detail.Invoke(Function() chkSame.Checked) & "|" & detail.Invoke(Function() chkAuthenticate.Checked))
        For Each field As String() In {({"MailName", "New name"}), ({"SmtpServer", "smtp.example.com"}), ({"SmtpPort", "587"}), ({"SmtpUserID", "smtpuser"}),
                                        ({"SmtpPassword", "smtppass"}), ({"Pop3Server", "pop.example.com"}), ({"Pop3Port", "110"}), ({"Pop3UserID", "popuser"}), ({"Pop3Password", "poppass"})}
            SetText(detail, "txt" & field(0), field(1))
        Next
        detail.Invoke(Sub()
                          chkAuthenticate.Checked = True
                          chkSame.Checked = False
                      End Sub)
        ' Entry writes every field and box under the sender's key, then closes the detail screen.
        Click(detail, "cmdEntry")
        ' Waits for the detail screen's handle to go, so Cancel is pressed only after the modal
        ' loop has ended.
        WaitClosed(detail)
        ' Cancel on the main screen stores no addresses, as the final "|" assertion checks.
        Click(form, "cmdCancel")
    End Sub

    <Fact>
    Public Sub CancelClosesWithoutStoring()
        Dim home As String = NewHome()
        Store("from@example.com", "MailName=Sender")

        ' Cancel shows no dialog and ends the program, so the output is empty.
        Assert.Equal("", Run(home, "SettingsScreenTests.CancelDriver"))
        Assert.Equal("|", StoredAddresses())
    End Sub

    Public Shared Sub CancelDriver()
        Dim form As Form = WaitForm("Form1")
        SetText(form, "txtSendMailAddress", "from@example.com")
        SetText(form, "txtReceiveMailAddress", "to@example.com")
        Click(form, "cmdCancel")
    End Sub

End Class
