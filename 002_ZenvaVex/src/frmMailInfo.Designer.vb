<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMailInfo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMailName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSmtpServer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSmtpPort = New System.Windows.Forms.TextBox()
        Me.chkAuthenticate = New System.Windows.Forms.CheckBox()
        Me.chkSame = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSmtpUserID = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSmtpPassword = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPop3Server = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPop3Port = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtPop3UserID = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPop3Password = New System.Windows.Forms.TextBox()
        Me.cmdEntry = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "メール名"
        '
        'txtMailName
        '
        Me.txtMailName.Location = New System.Drawing.Point(130, 12)
        Me.txtMailName.Name = "txtMailName"
        Me.txtMailName.Size = New System.Drawing.Size(240, 19)
        Me.txtMailName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "SMTPサーバー"
        '
        'txtSmtpServer
        '
        Me.txtSmtpServer.Location = New System.Drawing.Point(130, 37)
        Me.txtSmtpServer.Name = "txtSmtpServer"
        Me.txtSmtpServer.Size = New System.Drawing.Size(240, 19)
        Me.txtSmtpServer.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "SMTPポート"
        '
        'txtSmtpPort
        '
        Me.txtSmtpPort.Location = New System.Drawing.Point(130, 62)
        Me.txtSmtpPort.Name = "txtSmtpPort"
        Me.txtSmtpPort.Size = New System.Drawing.Size(240, 19)
        Me.txtSmtpPort.TabIndex = 2
        '
        'chkAuthenticate
        '
        Me.chkAuthenticate.AutoSize = True
        Me.chkAuthenticate.Location = New System.Drawing.Point(130, 87)
        Me.chkAuthenticate.Name = "chkAuthenticate"
        Me.chkAuthenticate.TabIndex = 3
        Me.chkAuthenticate.Text = "SMTP認証を行う"
        Me.chkAuthenticate.UseVisualStyleBackColor = True
        '
        'chkSame
        '
        Me.chkSame.AutoSize = True
        Me.chkSame.Location = New System.Drawing.Point(130, 112)
        Me.chkSame.Name = "chkSame"
        Me.chkSame.TabIndex = 4
        Me.chkSame.Text = "POP3と同じユーザーを使う"
        Me.chkSame.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 140)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "SMTPユーザーID"
        '
        'txtSmtpUserID
        '
        Me.txtSmtpUserID.Location = New System.Drawing.Point(130, 137)
        Me.txtSmtpUserID.Name = "txtSmtpUserID"
        Me.txtSmtpUserID.Size = New System.Drawing.Size(240, 19)
        Me.txtSmtpUserID.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 165)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "SMTPパスワード"
        '
        'txtSmtpPassword
        '
        Me.txtSmtpPassword.Location = New System.Drawing.Point(130, 162)
        Me.txtSmtpPassword.Name = "txtSmtpPassword"
        Me.txtSmtpPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSmtpPassword.Size = New System.Drawing.Size(240, 19)
        Me.txtSmtpPassword.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 190)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "POP3サーバー"
        '
        'txtPop3Server
        '
        Me.txtPop3Server.Location = New System.Drawing.Point(130, 187)
        Me.txtPop3Server.Name = "txtPop3Server"
        Me.txtPop3Server.Size = New System.Drawing.Size(240, 19)
        Me.txtPop3Server.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 215)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "POP3ポート"
        '
        'txtPop3Port
        '
        Me.txtPop3Port.Location = New System.Drawing.Point(130, 212)
        Me.txtPop3Port.Name = "txtPop3Port"
        Me.txtPop3Port.Size = New System.Drawing.Size(240, 19)
        Me.txtPop3Port.TabIndex = 8
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 240)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "POP3ユーザーID"
        '
        'txtPop3UserID
        '
        Me.txtPop3UserID.Location = New System.Drawing.Point(130, 237)
        Me.txtPop3UserID.Name = "txtPop3UserID"
        Me.txtPop3UserID.Size = New System.Drawing.Size(240, 19)
        Me.txtPop3UserID.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 265)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "POP3パスワード"
        '
        'txtPop3Password
        '
        Me.txtPop3Password.Location = New System.Drawing.Point(130, 262)
        Me.txtPop3Password.Name = "txtPop3Password"
        Me.txtPop3Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPop3Password.Size = New System.Drawing.Size(240, 19)
        Me.txtPop3Password.TabIndex = 10
        '
        'cmdEntry
        '
        Me.cmdEntry.Location = New System.Drawing.Point(12, 295)
        Me.cmdEntry.Name = "cmdEntry"
        Me.cmdEntry.Size = New System.Drawing.Size(75, 23)
        Me.cmdEntry.TabIndex = 11
        Me.cmdEntry.Text = "登録"
        Me.cmdEntry.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(295, 295)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmMailInfo
        '
        Me.AcceptButton = Me.cmdEntry
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(382, 330)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdEntry)
        Me.Controls.Add(Me.txtPop3Password)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtPop3UserID)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtPop3Port)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPop3Server)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtSmtpPassword)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtSmtpUserID)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkSame)
        Me.Controls.Add(Me.chkAuthenticate)
        Me.Controls.Add(Me.txtSmtpPort)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSmtpServer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMailName)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMailInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "詳細登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMailName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSmtpServer As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSmtpPort As System.Windows.Forms.TextBox
    Friend WithEvents chkAuthenticate As System.Windows.Forms.CheckBox
    Friend WithEvents chkSame As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSmtpUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSmtpPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPop3Server As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPop3Port As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPop3UserID As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPop3Password As System.Windows.Forms.TextBox
    Friend WithEvents cmdEntry As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
