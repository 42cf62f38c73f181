Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Mail

Public Class clsSendSmtpMail

    ''' <summary>
    ''' Sends one plain-text message with SmtpClient, using settings looked up by the sender
    ''' address. It returns True only when Send completes. An empty recipient list, a blank SMTP
    ''' server or any exception, which is swallowed, gives False.
    ''' </summary>
    Public Function gfnc_blnSendMail(ByVal strFromAddress As String, _
                                     ByVal strToAddresses() As String, _
                                     ByVal strSubject As String, _
                                     ByVal strBody As String) As Boolean

        Dim blnSend As Boolean = False
        Dim intCnt As Integer
        Dim strTmp As String = ""

        If strToAddresses.Length > 0 Then
            For intCnt = 0 To strToAddresses.Length - 1
                ' Each address gets a leading comma: {"a@x"," b@y "} becomes ",a@x,b@y", and
                ' Mid(…, 2) drops the first comma to give "a@x,b@y".
                strTmp = strTmp & "," & strToAddresses(intCnt).Trim
            Next intCnt

            strTmp = Mid(strTmp, 2)
            Dim msg As New MailMessage(strFromAddress, strTmp, strSubject, strBody)

            Dim smtp As SmtpClient
            Dim ioEntMailInfo As entMailInfoD

            Try
                smtp = New SmtpClient
                ioEntMailInfo = New entMailInfoD(strFromAddress)
                If ioEntMailInfo.SmtpServer = "" Then
                    Dim objFrmMailInfo As frmMailInfo
                    objFrmMailInfo = New frmMailInfo(strFromAddress)
                End If

                If ioEntMailInfo.SmtpServer <> "" Then
                    smtp.Host = ioEntMailInfo.SmtpServer
                    smtp.Credentials = New System.Net.NetworkCredential(ioEntMailInfo.SmtpUserID, ioEntMailInfo.SmtpPassword)
                    ' SSL is turned on only when a user ID is configured.
                    smtp.EnableSsl = (ioEntMailInfo.SmtpUserID <> "")
                    smtp.Send(msg)
                    blnSend = True
                End If

            Catch ex As Exception

            Finally
                msg.Dispose()
                If smtp IsNot Nothing Then smtp.Dispose()
            End Try

        End If
        Return blnSend

    End Function

End Class
