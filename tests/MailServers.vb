Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

' Small mail servers on 127.0.0.1 for the tests: each serves its clients one after another on
' a thread of its own and keeps what it was told.
Public MustInherit Class MailServer
    Implements IDisposable

    Private ReadOnly m_listener As TcpListener

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which is read back through Port. Serving starts in
    ''' the constructor, so the listener is already accepting when New returns.
    ''' </summary>
    Protected Sub New(ByVal port As Integer)
        m_listener = New TcpListener(IPAddress.Loopback, port)
        m_listener.Start()
        ' Background, so a thread still blocked in AcceptTcpClient does not keep the test process
        ' alive.
        Dim thread As New Threading.Thread(AddressOf Serve)
        thread.IsBackground = True
        thread.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(m_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Clients are served one after another; Talk returns to end a session, and the Using block
    ''' closes its socket. Stopping the listener makes AcceptTcpClient throw SocketException or
    ''' ObjectDisposedException, which ends the loop quietly; any other exception escapes the
    ''' thread.
    ''' </summary>
    Private Sub Serve()
        Try
            Do
                ' ISO-8859-1 maps each byte to one char and back, so 8-bit message data passes
                ' through unchanged.
                Using client As TcpClient = m_listener.AcceptTcpClient(),
                      reader As New StreamReader(client.GetStream(), Encoding.GetEncoding("iso-8859-1")),
                      writer As New StreamWriter(client.GetStream(), Encoding.GetEncoding("iso-8859-1"))
                    ' Protocol lines end in CRLF, and AutoFlush sends each reply at once, because
                    ' the client waits for it before sending its next command.
                    writer.NewLine = vbCrLf
                    writer.AutoFlush = True
                    Talk(reader, writer)
                End Using
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Protected MustOverride Sub Talk(ByVal reader As StreamReader, ByVal writer As StreamWriter)

    Protected Shared Function FromBase64(ByVal text As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(text))
    End Function

    ''' <summary>
    ''' Stop closes only the listening socket, which ends the Serve loop; a session already inside
    ''' Talk goes on.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_listener.Stop()
    End Sub

End Class

Public Class SmtpListener
    Inherits MailServer

    ''' <summary>
    ''' One Mail per session collects the STARTTLS, AUTH, MAIL and RCPT state, and is added to Mails
    ''' when DATA completes.
    ''' </summary>
    Public Class Mail
        Public Sender As String
        Public Recipients As New List(Of String)
        Public Login As String
        Public Message As MimeKit.MimeMessage
        Public Secure As Boolean
    End Class

    ' The certificate offered with STARTTLS, made once beside the tests; a driver trusts it alone.
    Public Shared ReadOnly CertificatePath As String = IO.Path.Combine(AppContext.BaseDirectory, "smtp.pfx")

    ''' <summary>
    ''' Written from the serving thread under SyncLock Mails; tests read it after the exchange has
    ''' ended.
    ''' </summary>
    Public ReadOnly Mails As New List(Of Mail)

    Public Sub New(Optional ByVal port As Integer = 0)
        MyBase.New(port)
    End Sub

    Protected Overrides Sub Talk(ByVal reader As StreamReader, ByVal writer As StreamWriter)
        Dim mail As New Mail()
        writer.WriteLine("220 localhost")
        Do
            Dim line As String = reader.ReadLine()
            ' Commands are matched on their first word, case-insensitively.
            Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
            Select Case verb
                Case "EHLO"
                    ' A multi-line EHLO reply: "250-" continues the list and "250 " ends it,
                    ' advertising STARTTLS and AUTH LOGIN.
                    writer.WriteLine("250-localhost" & vbCrLf & "250-STARTTLS" & vbCrLf & "250 AUTH LOGIN")
                Case "STARTTLS"
                    writer.WriteLine("220 go on")
                    If Not File.Exists(CertificatePath) Then
                        Process.Start("sh", "-c 'openssl req -x509 -newkey rsa:2048 -noenc -days 36500 -subj /CN=127.0.0.1 -keyout ""$0.pem"" -out ""$0.pem"" && " &
                                      "openssl pkcs12 -export -in ""$0.pem"" -out ""$0"" -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1' """ & CertificatePath & """").WaitForExit()
                    End If
                    ' The TLS stream wraps the network stream, and new reader and writer objects
                    ' replace the old ones, so every later command and reply in the session is
                    ' encrypted.
                    Dim tls As New SslStream(reader.BaseStream)
                    tls.AuthenticateAsServer(New X509Certificate2(CertificatePath))
                    reader = New StreamReader(tls, reader.CurrentEncoding)
                    writer = New StreamWriter(tls, writer.Encoding) With {.NewLine = vbCrLf, .AutoFlush = True}
                    mail.Secure = True
                Case "AUTH"
                    ' AUTH LOGIN sends two fixed base64 prompts, and each client answer is one
                    ' base64 line; Login becomes "user:password".
                    writer.WriteLine("334 VXNlcm5hbWU6")
                    Dim user As String = FromBase64(reader.ReadLine())
                    writer.WriteLine("334 UGFzc3dvcmQ6")
                    mail.Login = user & ":" & FromBase64(reader.ReadLine())
                    writer.WriteLine("235 accepted")
                Case "MAIL", "RCPT"
                    ' Takes the text after the first "<" and strips a trailing ">", so "MAIL
                    ' FROM:<x>" yields "x".
                    Dim address As String = line.Substring(line.IndexOf("<") + 1).TrimEnd(">"c)
                    If verb = "MAIL" Then mail.Sender = address Else mail.Recipients.Add(address)
                    writer.WriteLine("250 OK")
                Case "DATA"
                    writer.WriteLine("354 go on")
                    Dim data As New StringBuilder()
                    line = reader.ReadLine()
                    ' Collects lines until the lone "." line, appending CRLF after each, then
                    ' parses the result as a MIME message through the same byte mapping.
                    Do Until line = "."
                        data.Append(line).Append(vbCrLf)
                        line = reader.ReadLine()
                    Loop
                    mail.Message = MimeKit.MimeMessage.Load(New MemoryStream(Encoding.GetEncoding("iso-8859-1").GetBytes(data.ToString())))
                    SyncLock Mails
                        Mails.Add(mail)
                    End SyncLock
                    writer.WriteLine("250 OK")
                Case "QUIT"
                    writer.WriteLine("221 bye")
                    Return
                Case Else
                    ' Any other verb gets a plain 250, so the client can go on.
                    writer.WriteLine("250 OK")
            End Select
        Loop
    End Sub

End Class

Public Class Pop3Responder
    Inherits MailServer

    ''' <summary>
    ''' Raw message texts. RETR and DELE use 1-based numbers, so message n is Messages(n - 1).
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public Login As String
    ''' <summary>
    ''' When set, the session ends at the first RETR without a reply, so the client sees the
    ''' connection close.
    ''' </summary>
    Public HangUpOnRetr As Boolean

    Public Sub New()
        MyBase.New(0)
    End Sub

    Protected Overrides Sub Talk(ByVal reader As StreamReader, ByVal writer As StreamWriter)
        ' DELE only marks messages during the session; they are removed at QUIT, so a session
        ' ending without QUIT keeps them all.
        Dim deleted As New List(Of String)
        Dim user As String = ""
        writer.WriteLine("+OK ready")
        Do
            ' Splits on spaces. The argument in words(1) is a string and is converted implicitly
            ' to a number in RETR and DELE.
            Dim words As String() = reader.ReadLine().Split(" "c)
            Select Case words(0)
                Case "USER"
                    user = words(1)
                    writer.WriteLine("+OK")
                Case "PASS"
                    Login = user & ":" & words(1)
                    writer.WriteLine("+OK")
                Case "STAT"
                    ' STAT reports the message count and the total of their string lengths; for
                    ' example, messages of 10 and 15 chars give "+OK 2 25".
                    writer.WriteLine("+OK " & Messages.Count & " " & Messages.Sum(Function(m) m.Length))
                Case "RETR"
                    If HangUpOnRetr Then Return
                    ' The message text follows "+OK" and is ended by a lone "." line.
                    writer.Write("+OK" & vbCrLf & Messages(words(1) - 1) & vbCrLf & "." & vbCrLf)
                Case "DELE"
                    deleted.Add(Messages(words(1) - 1))
                    writer.WriteLine("+OK")
                Case "QUIT"
                    ' Removes by content, so identical texts would all go when one of them is
                    ' deleted.
                    Messages.RemoveAll(Function(m) deleted.Contains(m))
                    writer.WriteLine("+OK bye")
                    Return
            End Select
        Loop
    End Sub

End Class
