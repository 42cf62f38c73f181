Option Strict Off
Option Explicit On

'詳細登録画面：送信元メールアドレスごとの詳細情報を登録する
'コントロール名の txt/chk を除いた部分が entMailInfoD のプロパティ名（レジストリのキー名）
Public Class frmMailInfo

    Private m_strMailAddress As String
    Private m_objRegistry As edtRegistryD = New edtRegistryD()

    'インスタンスを作成すると詳細登録画面を表示し、閉じられるまで待つ
    Public Sub New(ByVal strMailAddress As String)
        ' This object is only used to fill the controls; entries are written through m_objRegistry
        ' instead.
        Dim objMailInfo As entMailInfoD = New entMailInfoD(strMailAddress)

        InitializeComponent()
        m_strMailAddress = strMailAddress
        Me.Text = Me.Text & "　" & strMailAddress

        For Each objControl As Control In Me.Controls
            If TypeOf objControl Is TextBox Then
                ' Mid(name, 4) drops the three-letter prefix, so txtSmtpServer reads the property
                ' SmtpServer through late-bound CallByName.
                objControl.Text = CallByName(objMailInfo, Mid(objControl.Name, 4), CallType.Get)
            ElseIf TypeOf objControl Is CheckBox Then
                ' The box is checked only when the stored text is exactly "True", so an empty or
                ' missing value shows as unchecked.
                CType(objControl, CheckBox).Checked = (CallByName(objMailInfo, Mid(objControl.Name, 4), CallType.Get) = "True")
            End If
        Next

        ' Blocks inside the constructor until the form closes, so New returns only after Entry or
        ' Cancel.
        Me.ShowDialog()
    End Sub

    Private Sub cmdEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEntry.Click
        For Each objControl As Control In Me.Controls
            If TypeOf objControl Is TextBox Then
                ' Me.Controls holds only the form's direct children, so a field placed inside a
                ' container would be neither loaded nor stored. Text is trimmed, and boxes are
                ' stored as Checked.ToString, under the same key names that were read.
                m_objRegistry.gfnc_blnSetRegistry(m_strMailAddress, Mid(objControl.Name, 4), objControl.Text.Trim)
            ElseIf TypeOf objControl Is CheckBox Then
                m_objRegistry.gfnc_blnSetRegistry(m_strMailAddress, Mid(objControl.Name, 4), CType(objControl, CheckBox).Checked.ToString)
            End If
        Next
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without writing, so the registry is left as it was.
        Me.Close()
    End Sub

End Class
