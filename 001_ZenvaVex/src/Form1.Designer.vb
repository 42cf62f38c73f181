<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSendMailAddress = New System.Windows.Forms.TextBox()
        Me.txtReceiveMailAddress = New System.Windows.Forms.TextBox()
        Me.cmdGuide = New System.Windows.Forms.Button()
        Me.cmdEntry = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(157, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "送信元メールアドレス"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(157, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "送信先メールアドレス"
        '
        'txtSendMailAddress
        '
        Me.txtSendMailAddress.Location = New System.Drawing.Point(32, 27)
        Me.txtSendMailAddress.Name = "txtSendMailAddress"
        Me.txtSendMailAddress.Size = New System.Drawing.Size(314, 19)
        Me.txtSendMailAddress.TabIndex = 2
        '
        'txtReceiveMailAddress
        '
        Me.txtReceiveMailAddress.Location = New System.Drawing.Point(32, 75)
        Me.txtReceiveMailAddress.Name = "txtReceiveMailAddress"
        Me.txtReceiveMailAddress.Size = New System.Drawing.Size(314, 19)
        Me.txtReceiveMailAddress.TabIndex = 3
        '
        'cmdGuide
        '
        Me.cmdGuide.AutoSize = True
        Me.cmdGuide.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdGuide.Location = New System.Drawing.Point(349, 25)
        Me.cmdGuide.Name = "cmdGuide"
        Me.cmdGuide.Size = New System.Drawing.Size(63, 22)
        Me.cmdGuide.TabIndex = 4
        Me.cmdGuide.Text = "詳細登録"
        Me.cmdGuide.UseVisualStyleBackColor = True
        '
        'cmdEntry
        '
        Me.cmdEntry.Location = New System.Drawing.Point(13, 120)
        Me.cmdEntry.Name = "cmdEntry"
        Me.cmdEntry.Size = New System.Drawing.Size(75, 23)
        Me.cmdEntry.TabIndex = 5
        Me.cmdEntry.Text = "登録"
        Me.cmdEntry.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(337, 120)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(425, 154)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdEntry)
        Me.Controls.Add(Me.cmdGuide)
        Me.Controls.Add(Me.txtReceiveMailAddress)
        Me.Controls.Add(Me.txtSendMailAddress)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSendMailAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtReceiveMailAddress As System.Windows.Forms.TextBox
    Friend WithEvents cmdGuide As System.Windows.Forms.Button
    Friend WithEvents cmdEntry As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
