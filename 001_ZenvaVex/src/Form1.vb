' Checks a file against a size limit, and otherwise edits the mail addresses that limit reports
' are sent to. When started with a file path argument, Form1_Load reads the sender and receiver
' addresses from the registry through m_objRegistry. It compares the file length with a limit,
' which is either a default or a second argument such as 10KB. If the limit is exceeded, it builds
' a report and mails it through mfnc_blnSendMail, then closes the form. When started without
' arguments, the form shows the stored addresses; cmdEntry validates them and writes them back,
' and these are the same values the command-line run and mfnc_blnSendMail read.
Imports edtRegistryD
Imports entMailInfoD

Imports TKMP.Net
Imports TKMP.Writer

Public Class Form1
    ''' <summary>
    ''' The single registry helper for the form: Form1_Load, cmdEntry_Click and mfnc_blnSendMail all
    ''' read or write the SendMailAddress and ReceiveMailAddress values under the assembly name
    ''' through it.
    ''' </summary>
    Dim m_objRegistry As edtRegistryD = New edtRegistryD()

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Command() returns the raw argument string, so with no arguments arg(0) is empty and the
        ' form opens in settings mode.
        Dim strCommand As String = Command()
        Dim curMin As Long
        Dim curObj As Long
        Dim lngObj As Long

        Dim strSendMailAddress As String
        Dim strReceiveMailAddress As String
        Dim strUnit As String
        Dim fl As IO.FileInfo

        Dim arg() As String = strCommand.Split(" ")
        ' Default limit in bytes, used when no second argument is given or the unit suffix is not
        ' recognised.
        curMin = 1932735283
        Dim strErrMsg As String = ""
        Dim chkX As String = ""
        Dim lngX As Long = 0
        Dim strUnit2 As String = ""



        '送信元メールアドレスの取得
        strSendMailAddress = m_objRegistry.gfnc_strRegistry(My.Application.Info.AssemblyName, "SendMailAddress")
        strReceiveMailAddress = m_objRegistry.gfnc_strRegistry(My.Application.Info.AssemblyName, "ReceiveMailAddress")

        lngObj = 0
        strUnit = ""

        Me.Text = My.Application.Info.Title


        ' A first argument means a batch check; all paths through this branch end by closing the
        ' form without leaving it open for input.
        If arg(0).Length > 0 Then
            strErrMsg = ""
            If strSendMailAddress.Trim.Length = 0 Then strErrMsg += "送信元メールアドレスが指定されていません" & vbCrLf
            If strReceiveMailAddress.Trim.Length = 0 Then strErrMsg += "送信先メールアドレスが指定されていません" & vbCrLf

            '並行処理で呼ばれて両方に初期設定メッセージが表示されるのを回避するために
            '設定可能かどうかを再チェックする
            If strErrMsg.Trim.Length > 0 Then
                '初期設定
                strErrMsg += vbCrLf & "初期設定を行ってください" & vbCrLf & vbCrLf
                strErrMsg += "引数を指定せずにプログラムを起動すると設定画面が開きます。"

            Else
                ' The size check runs only when the path exists and both addresses are configured.
                If Dir(arg(0)) <> "" Then
                    If arg.Length > 1 Then
                        If IsNumeric(arg(1)) Then
                            ' A purely numeric second argument is taken as bytes here, so the Else
                            ' branch below only sees values with a suffix.
                            curMin = arg(1)

                        Else
                            chkX = arg(1)

                            If IsNumeric(chkX) Then   '第2引数が数値だけの場合、バイトとみなす
                                lngX = chkX
                                strUnit2 = ""

                            Else        'それ以外は最後の１文字を取得してそこから単位を判断する
                                ' A one-character unit is tried first: for "5m", "5" is numeric,
                                ' so lngX is 5 and strUnit2 is "M". For "10KB", "10K" is not
                                ' numeric, so the two-character branch gives 10 and "KB".
                                If IsNumeric(Mid(chkX, 1, chkX.Length - 1)) Then
                                    '単位が１文字の場合
                                    lngX = Mid(chkX, 1, chkX.Length - 1)
                                    strUnit2 = Mid(chkX, chkX.Length).ToUpper

                                ElseIf chkX.Length > 1 AndAlso IsNumeric(Mid(chkX, 1, chkX.Length - 2)) Then
                                    '単位が２文字の場合　（つまりKB等）
                                    lngX = Mid(chkX, 1, chkX.Length - 2)
                                    strUnit2 = Mid(chkX, chkX.Length - 1).ToUpper

                                End If

                            End If


                            ' Example: "10KB" gives 10 * 1024 = 10240. An unlisted unit such as
                            ' "X" matches no case and leaves curMin unchanged. If neither prefix
                            ' was numeric, lngX stays 0 and strUnit2 stays "", so curMin becomes
                            ' 0.
                            Select Case strUnit2
                                Case ""
                                    curMin = lngX
                                Case "B"
                                    curMin = lngX
                                Case "K", "KB"
                                    curMin = lngX * 1024
                                Case "M", "MB"
                                    curMin = lngX * 1024 * 1024
                                Case "G", "GB"
                                    curMin = lngX * 1024 * 1024 * 1024
                            End Select


                        End If
                    End If

                        fl = New IO.FileInfo(arg(0))

                        curObj = fl.Length

                        ' Only a file strictly larger than the limit is reported; a file exactly
                        ' at the limit passes silently.
                        If curMin < curObj Then

                            ' The display unit is chosen from the limit, not the file, so both
                            ' figures share one unit. Example: a 2 MB limit (2,097,152) picks MB,
                            ' and a 3,145,728-byte file is then shown as 3 MB.
                            Select Case curMin
                                Case Is >= (1024 * 1024 * 1024)
                                    lngObj = 1024 * 1024 * 1024
                                    strUnit = " GB"
                                Case Is >= (1024 * 1024)
                                    lngObj = 1024 * 1024
                                    strUnit = " MB"
                                Case Is >= 1024
                                    lngObj = 1024
                                    strUnit = " KB"
                                Case Else
                                    lngObj = 1
                                    strUnit = " B"
                            End Select

                            strErrMsg += arg(0) & vbCrLf
                            strErrMsg += "のファイルサイズがリミットを越えました。" & vbCrLf

                            ' Dividing Long by Long yields a Double, which is rounded to the
                            ' nearest whole number when stored back in lngX.
                            lngX = curObj / lngObj
                            ' Padding with five spaces and keeping the last six characters, or the whole
                            ' figure when it is longer, right-aligns it. For example, "3,072" becomes " 3,072".
                            chkX = Space(5) & Format(lngX, "#,##0")
                            strErrMsg = strErrMsg & "ファイルサイズ：" & Mid(chkX, Math.Min(chkX.Length - 5, 6)) & strUnit & vbCrLf
                            lngX = curMin / lngObj
                            chkX = Space(5) & Format(lngX, "#,##0")
                            strErrMsg = strErrMsg & "リミットサイズ：" & Mid(chkX, Math.Min(chkX.Length - 5, 6)) & strUnit & vbCrLf

                            ' On a successful send the message is cleared, so the run ends without
                            ' a dialog; on failure the report is shown locally with a warning
                            ' appended.
                            If mfnc_blnSendMail(strErrMsg) Then
                                strErrMsg = ""
                            Else
                                strErrMsg += vbCrLf & "【注意！】エラーメールの送信に失敗しました。"
                            End If

                        End If
                Else
                    '指定されたファイルなし
                    strErrMsg = "指定されたファイルが存在しません"
                End If

            End If

            ' Shows configuration errors, a missing file, or an unsent size report; a file within
            ' the limit produces no output.
            If strErrMsg.Length > 0 Then
                MsgBox(strErrMsg, MsgBoxStyle.Critical, My.Application.Info.Title)
            End If

            Me.Close()

        Else
            '詳細設定
            txtSendMailAddress.Text = strSendMailAddress
            txtReceiveMailAddress.Text = strReceiveMailAddress

        End If

    End Sub

    Private Sub cmdGuide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGuide.Click
        Dim objMailInfo As entMailInfoD
        Dim strSendMailAddress As String

        Dim strErrMsg As String

        ' The address is trimmed, so an all-space entry is treated as empty and rejected.
        strSendMailAddress = txtSendMailAddress.Text.Trim
        strErrMsg = ""

        If strSendMailAddress.Length > 0 Then
            objMailInfo = New entMailInfoD(strSendMailAddress)
            ' Creates the mail-information object for the trimmed sender address and calls its
            ' gsub_setMailInfo.
            objMailInfo.gsub_setMailInfo()
        Else
            strErrMsg = "送信元メールアドレスを指定してください"
            MsgBox(strErrMsg, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End If

    End Sub

    Private Sub cmdEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEntry.Click
        Dim objMailInfo As entMailInfoD

        Dim strSendMailAddress As String
        Dim strErrMsg As String

        strSendMailAddress = txtSendMailAddress.Text.Trim
        strErrMsg = ""
        If strSendMailAddress.Length > 0 Then
            objMailInfo = New entMailInfoD(strSendMailAddress)
            ' The "@" check runs only when mail details already exist for this sender, so a
            ' missing-details error takes precedence.
            If objMailInfo.MailName.Trim.Length = 0 Then
                strErrMsg = "送信元メールアドレスの詳細情報を登録してください"
            ElseIf InStr(strSendMailAddress, "@") = 0 Then
                strErrMsg = "正しい送信元メールアドレスを指定してください"

            End If
        Else
            strErrMsg = "送信元メールアドレスを指定してください"

        End If

        If txtReceiveMailAddress.Text.Trim.Length = 0 Then
            ' Receiver errors are appended to any sender error, so both problems can appear in one
            ' dialog.
            strErrMsg += "送信先メールアドレスを指定してください"
        ElseIf InStr(txtReceiveMailAddress.Text, "@") = 0 Then
            strErrMsg += "正しい送信先メールアドレスを指定してください"
        End If

        ' Both values are written to the registry only when every check passed; otherwise the form
        ' stays open for correction.
        If strErrMsg.Trim.Length = 0 Then
            'OKならばレジストリに登録
            m_objRegistry.gfnc_blnSetRegistry(My.Application.Info.AssemblyName, "SendMailAddress", txtSendMailAddress.Text.Trim)
            m_objRegistry.gfnc_blnSetRegistry(My.Application.Info.AssemblyName, "ReceiveMailAddress", txtReceiveMailAddress.Text.Trim)
            Me.Close()

        Else
            MsgBox(strErrMsg, MsgBoxStyle.Exclamation, My.Application.Info.Title)

        End If
    End Sub
    'メール送信のユーザデフォルト
    Private Function mfnc_blnSendMail(ByVal strBody As String) As Boolean
        Dim blnRes As Boolean
        Dim blnError As Boolean

        blnRes = False
        blnError = False
        Try
            Dim strPass As String
            Dim strSendMailAddress As String
            Dim strReceiveMailAddress As String
            Dim objMailInfo As entMailInfoD
            Dim smtp As SmtpClient
            Dim strServer As String
            Dim intPort As Integer
            Dim ipAddress As System.Net.IPAddress
            Dim strUserID As String
            Dim mail As MailWriter

            ' Addresses are re-read from the registry instead of being passed in, so the values
            ' saved by cmdEntry_Click are the ones used.
            strSendMailAddress = m_objRegistry.gfnc_strRegistry(My.Application.Info.AssemblyName, "SendMailAddress")
            strReceiveMailAddress = m_objRegistry.gfnc_strRegistry(My.Application.Info.AssemblyName, "ReceiveMailAddress")

            objMailInfo = New entMailInfoD(strSendMailAddress)
            strServer = objMailInfo.SmtpServer
            intPort = objMailInfo.SmtpPort
            ' Uses the first resolved address of the SMTP host; this is used only for the
            ' authenticated connection below.
            ipAddress = System.Net.Dns.GetHostByName(strServer).AddressList(0)

            mail = New MailWriter
            '' 送り主関連
            mail.FromAddress = strSendMailAddress
            mail.Headers.Add("From", objMailInfo.MailName & " <" & strSendMailAddress & ">")

            '' 宛先関連
            mail.ToAddressList.Add(strReceiveMailAddress)
            mail.Headers.Add("To", "宛先人名 <" & strReceiveMailAddress & ">")

            mail.Headers.Add("Subject", "【" & My.Application.Info.Title & " エラー】 " & Format(Now, "yyyy/MM/dd HH:mm"))
            mail.MainPart = New TextPart(strBody)

            'smtp 接続
            smtp = Nothing
            ' The settings are stored as text, so only the exact string "True" enables
            ' authentication or reuse of the POP3 credentials.
            If objMailInfo.Authenticate = "True" Then
                'SMTP認証設定
                If objMailInfo.Same = "True" Then
                    strUserID = objMailInfo.Pop3UserID
                    strPass = objMailInfo.Pop3Password
                Else
                    strUserID = objMailInfo.SmtpUserID
                    strPass = objMailInfo.SmtpPassword

                End If

                Dim login As AuthLogin = New AuthLogin(strUserID, strPass)
                smtp = New SmtpClient(ipAddress, intPort, login)

            Else
                smtp = New SmtpClient(strServer, intPort)

            End If

            ' A failed connect shows a message and forces a False result even if the following
            ' send raises no exception.
            If smtp.Connect() = False Then
                MessageBox.Show("接続失敗")
                blnError = True
            End If

            smtp.SendMail(mail)
            smtp.Close()

            blnRes = True

        Catch ex As Exception
            blnError = True

        End Try
        If blnError Then
            blnRes = False
        End If

        Return (blnRes)

    End Function
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class
