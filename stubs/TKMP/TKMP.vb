' Stand-in for the TKMP mail library (TKMP.Net, TKMP.Writer), which no package registry serves.
' It holds only the members that ZenvaVex calls, and hands the SMTP dialogue and the encoding
' of the message to MailKit and MimeKit.
Option Strict On

Namespace TKMP.Writer

    Public Class TextPart
        Friend ReadOnly Body As String

        Public Sub New(ByVal text As String)
            Body = text
        End Sub
    End Class

    Public Class MailWriter
        ' The envelope sender and recipients; Headers are what the message shows.
        Public Property FromAddress As String
        Public ReadOnly Property ToAddressList As New List(Of String)
        Public ReadOnly Property Headers As New MimeKit.HeaderList()
        Public Property MainPart As TextPart
    End Class

End Namespace

Namespace TKMP.Net

    Public Class AuthLogin
        Friend ReadOnly UserID As String
        Friend ReadOnly Password As String

        Public Sub New(ByVal userID As String, ByVal password As String)
            Me.UserID = userID
            Me.Password = password
        End Sub
    End Class

    Public Class SmtpClient
        Private ReadOnly m_host As String
        Private ReadOnly m_port As Integer
        Private ReadOnly m_login As AuthLogin
        Private ReadOnly m_client As New MailKit.Net.Smtp.SmtpClient()

        Public Sub New(ByVal host As String, ByVal port As Integer)
            m_host = host
            m_port = port
        End Sub

        Public Sub New(ByVal ipAddress As System.Net.IPAddress, ByVal port As Integer, ByVal login As AuthLogin)
            Me.New(ipAddress.ToString(), port)
            m_login = login
        End Sub

        ' Connects, and logs in with AUTH LOGIN when a login was given; False when either fails.
        Public Function Connect() As Boolean
            Try
                m_client.Connect(m_host, m_port, MailKit.Security.SecureSocketOptions.None)
                If m_login IsNot Nothing Then
                    m_client.Authenticate(New MailKit.Security.SaslMechanismLogin(m_login.UserID, m_login.Password))
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub SendMail(ByVal mail As TKMP.Writer.MailWriter)
            Dim message As New MimeKit.MimeMessage()
            For Each header As MimeKit.Header In mail.Headers
                message.Headers.Replace(header)
            Next
            message.Body = New MimeKit.TextPart("plain") With {.Text = mail.MainPart.Body}
            m_client.Send(message, MimeKit.MailboxAddress.Parse(mail.FromAddress),
                          mail.ToAddressList.ConvertAll(Function(address) MimeKit.MailboxAddress.Parse(address)))
        End Sub

        Public Sub Close()
            m_client.Disconnect(True)
        End Sub
    End Class

End Namespace
