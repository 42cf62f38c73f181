Option Strict Off
Option Explicit On

'送信元メールアドレスごとの詳細情報（レジストリの メールアドレス キーに登録）
'値はプロパティを読むたびにレジストリから取得する
Public Class entMailInfoD

    ''' <summary>
    ''' The sender address doubles as the registry subkey name, so each sender's fields live under
    ''' Software\&lt;address&gt;.
    ''' </summary>
    Private m_strMailAddress As String
    Private m_objRegistry As edtRegistryD = New edtRegistryD()

    Public Sub New(ByVal strMailAddress As String)
        m_strMailAddress = strMailAddress
    End Sub

    ''' <summary>
    ''' Every property reads through here with no caching, so a value stored by the detail screen
    ''' shows on the next read. A field that was never stored reads as "".
    ''' </summary>
    Private Function mfnc_strGet(ByVal strKey As String) As String
        Return m_objRegistry.gfnc_strRegistry(m_strMailAddress, strKey)
    End Function

    Public ReadOnly Property MailName() As String
        Get
            Return mfnc_strGet("MailName")
        End Get
    End Property

    Public ReadOnly Property SmtpServer() As String
        Get
            Return mfnc_strGet("SmtpServer")
        End Get
    End Property

    ''' <summary>
    ''' Ports are kept as text; any conversion is up to the caller.
    ''' </summary>
    Public ReadOnly Property SmtpPort() As String
        Get
            Return mfnc_strGet("SmtpPort")
        End Get
    End Property

    ''' <summary>
    ''' Authenticate and Same hold the text written from the check boxes, "True" or "False".
    ''' frmMailInfo checks its box only for exactly "True".
    ''' </summary>
    Public ReadOnly Property Authenticate() As String
        Get
            Return mfnc_strGet("Authenticate")
        End Get
    End Property

    Public ReadOnly Property Same() As String
        Get
            Return mfnc_strGet("Same")
        End Get
    End Property

    Public ReadOnly Property SmtpUserID() As String
        Get
            Return mfnc_strGet("SmtpUserID")
        End Get
    End Property

    Public ReadOnly Property SmtpPassword() As String
        Get
            Return mfnc_strGet("SmtpPassword")
        End Get
    End Property

    Public ReadOnly Property Pop3Server() As String
        Get
            Return mfnc_strGet("Pop3Server")
        End Get
    End Property

    Public ReadOnly Property Pop3Port() As String
        Get
            Return mfnc_strGet("Pop3Port")
        End Get
    End Property

    Public ReadOnly Property Pop3UserID() As String
        Get
            Return mfnc_strGet("Pop3UserID")
        End Get
    End Property

    Public ReadOnly Property Pop3Password() As String
        Get
            Return mfnc_strGet("Pop3Password")
        End Get
    End Property

    '詳細登録画面を開く
    Public Sub gsub_setMailInfo()
        ' The frmMailInfo constructor calls ShowDialog, so this line returns only after the detail
        ' screen has closed. The form object is not used afterwards.
        Dim objFrmMailInfo As frmMailInfo
        objFrmMailInfo = New frmMailInfo(m_strMailAddress)
    End Sub

End Class
