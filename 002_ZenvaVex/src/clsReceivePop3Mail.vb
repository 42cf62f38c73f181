Option Strict Off
Option Explicit On
Imports System.Net.Sockets
Imports System.Text
Imports System.IO

''' <summary>
''' Reads every message in a POP3 mailbox over a raw TCP connection and parses each one into a
''' ReceiveMail record. It uses private helpers that send a command line and read back a single-line
''' or multi-line reply.
''' </summary>
Public Class clsReceivePop3Mail

    ''' <summary>
    ''' One parsed message. ToAddresses and CcAddresses stay Nothing when no matching To or Cc
    ''' header line closes its list, and Body stays Nothing when no body lines were collected.
    ''' </summary>
    Public Structure ReceiveMail
        Public FromAddress As String
        Public ToAddresses() As String
        Public CcAddresses() As String
        Public SendDateTime As DateTime
        Public Subject As String
        Public Body As String
    End Structure

    ''' <summary>
    ''' Logs in with settings looked up by strFromAddress and fetches each message with RETR in
    ''' mailbox order. It copies every raw message to a text file under c:\temp, and when blnDelete
    ''' is set it issues DELE after each message. It returns Nothing when no POP3 server is
    ''' configured or when slot 0 never received a From address. Exceptions are rethrown after the
    ''' stream, writer and socket are closed.
    ''' </summary>
    Public Function gfnc_strReceiveMails(ByVal strFromAddress As String, _
                                         ByVal blnDelete As Boolean) As ReceiveMail()

        Dim intMailCnt As Integer

        Dim intIndex1 As Integer
        Dim intIndex2 As Integer

        Dim intToAddressCnt As Integer
        Dim intCcAddressCnt As Integer
        Dim intMailIndex As Integer

        Dim objTcp As TcpClient
        Dim objStream As NetworkStream

        Dim strResult As String = ""
        Dim strLines() As String
        Dim strTmps() As String

        Dim strTmp As String

        Dim blnToAddresses As Boolean
        Dim blnCcAddresses As Boolean

        Dim strToAddress() As String

        Dim alyMails() As ReceiveMail
        Dim objWriter As StreamWriter

        Dim objEntMailInfo As entMailInfoD
        ' True means the settings still have no POP3 server after the form step, and the whole
        ' session is skipped.
        Dim blnMailInfo As Boolean

        ' -9 means no Content-Transfer-Encoding line has been seen yet in the current message.
        ' Once it is set to 0 it counts the lines that follow, and body collection starts at 1.
        Dim intEncode As Integer

        objStream = Nothing

        objEntMailInfo = New entMailInfoD(strFromAddress)
        blnMailInfo = False

        strLines = Nothing
        strToAddress = Nothing
        strTmps = Nothing
        strTmp = ""
        intToAddressCnt = 0
        blnToAddresses = False
        intCcAddressCnt = 0
        blnCcAddresses = False
        intEncode = -9
        intMailIndex = 0

        ' When the server is blank a frmMailInfo is created for the sender, then the same settings
        ' object is checked again; if it is still blank, no connection is attempted.
        If objEntMailInfo.Pop3Server = "" Then
            Dim objFrmMailInfo As frmMailInfo
            objFrmMailInfo = New frmMailInfo(strFromAddress)
            If objEntMailInfo.Pop3Server = "" Then
                blnMailInfo = True
            End If
        End If

        If Not blnMailInfo Then

            objTcp = New TcpClient()
            ' Ten-second timeouts make a stalled server raise an exception from Read or Write
            ' instead of blocking forever.
            objTcp.ReceiveTimeout = 10000
            objTcp.SendTimeout = 10000

            Try
                objTcp.Connect(objEntMailInfo.Pop3Server, objEntMailInfo.Pop3Port)

                objStream = objTcp.GetStream()
                ' The greeting must be consumed first so that each later ReceiveData call reads
                ' the reply to its own command. ReceiveData throws on "-ERR", so a rejected USER
                ' or PASS ends the session through Finally.
                strResult = ReceiveData(objStream)

                SendData(objStream, "USER " + objEntMailInfo.Pop3UserID + vbCrLf)
                strResult = ReceiveData(objStream)

                SendData(objStream, "PASS " + objEntMailInfo.Pop3Password + vbCrLf)
                strResult = ReceiveData(objStream)

                SendData(objStream, "STAT" & vbCrLf)
                strResult = ReceiveData(objStream)
                ' STAT answers "+OK count size"; the second space-separated token is the message
                ' count, so "+OK 3 1200" gives 3.
                intMailCnt = Int32.Parse(strResult.Split(" "c)(1))

                ' The array starts with one slot.
                ReDim alyMails(intMailIndex)

                For intIndex1 = 0 To intMailCnt - 1
                    ' A new slot is added only after the current one got a From address, so a
                    ' message without a parsable From header is overwritten by the next message.
                    If alyMails(intMailIndex).FromAddress <> "" Then
                        intMailIndex = intMailIndex + 1
                        ReDim Preserve alyMails(intMailIndex)
                    End If

                    ' POP3 numbers messages from 1, so loop index 0 retrieves message 1.
                    SendData(objStream, "RETR " & (intIndex1 + 1).ToString() & vbCrLf)
                    ' True makes ReceiveData wait for the terminating CRLF "." CRLF of the
                    ' multi-line reply.
                    strResult = ReceiveData(objStream, True)

                    ' Skips the "+OK" status line, so only the message text is split into lines.
                    strLines = strResult.Substring(strResult.IndexOf(vbCrLf) + 2).Split(vbCrLf)

                    ' Resets the per-message parsing state so a half-read address list or encoding
                    ' counter cannot carry over from the previous message.
                    intToAddressCnt = 0
                    intCcAddressCnt = 0
                    strToAddress = Nothing
                    intEncode = -9

                    Directory.CreateDirectory("c:\temp\")
                    ' The name is a timestamp to the second plus the 1-based message number, which
                    ' keeps messages fetched in the same second apart. False overwrites an
                    ' existing file, and the content is written in shift_jis.
                    objWriter = New System.IO.StreamWriter("c:\temp\" & _
                                                           Format(Now, "yyyyMMdd_HHmmss") & _
                                                           "_" & (intIndex1 + 1).ToString() & ".txt", False, Encoding.GetEncoding("shift_jis"))
                    For intIndex2 = 0 To strLines.Length - 1

                        ' The counter advances before the Select. The Content-Transfer-Encoding
                        ' line therefore leaves it at 0, and the next line sees 1 and becomes the
                        ' first body line.
                        If intEncode >= 0 Then
                            intEncode = intEncode + 1
                        End If

                        ' Only the first matching Case runs, so a line taken as a header is never
                        ' appended to the body.
                        Select Case True
                            ' The flag keeps a multi-line To header going. "To: A <a@x>," yields
                            ' "a@x" (the text between "<" and the next ">") and ends with ",", so
                            ' the next line is read into slot 1 of the same list.
                            Case strLines(intIndex2).Trim Like "To: *<*", _
                              blnToAddresses = True
                                strTmp = strLines(intIndex2).Trim
                                strTmp = Mid(strTmp, InStr(strTmp, "<") + 1)
                                strTmp = Mid(strTmp, 1, InStr(strTmp, ">") - 1)

                                ReDim Preserve strToAddress(intToAddressCnt)
                                strToAddress(intToAddressCnt) = strTmp

                                If Mid(strLines(intIndex2).Trim, _
                                   strLines(intIndex2).Trim.Length, _
                                   1) = "," Then
                                    intToAddressCnt = intToAddressCnt + 1
                                    blnToAddresses = True
                                Else
                                    ' A line without a trailing comma closes the list, hands the
                                    ' array to the record and clears the buffer.
                                    intToAddressCnt = 0
                                    blnToAddresses = False
                                    alyMails(intMailIndex).ToAddresses = strToAddress
                                    strToAddress = Nothing
                                End If

                            Case strLines(intIndex2).Trim Like "From: *<*"
                                strTmp = strLines(intIndex2).Trim
                                strTmp = Mid(strTmp, InStr(strTmp, "<") + 1)
                                strTmp = Mid(strTmp, 1, InStr(strTmp, ">") - 1)
                                alyMails(intMailIndex).FromAddress = strTmp

                            ' Cc parsing reuses the strToAddress buffer with its own counter,
                            ' following the same comma-continuation rule as To.
                            Case strLines(intIndex2).Trim Like "Cc: *<*", _
                                 blnCcAddresses = True
                                strTmp = strLines(intIndex2).Trim
                                strTmp = Mid(strTmp, InStr(strTmp, "<") + 1)
                                strTmp = Mid(strTmp, 1, InStr(strTmp, ">") - 1)

                                ReDim Preserve strToAddress(intCcAddressCnt)
                                strToAddress(intCcAddressCnt) = strTmp

                                If Mid(strLines(intIndex2).Trim, _
                                   strLines(intIndex2).Trim.Length, _
                                   1) = "," Then
                                    intCcAddressCnt = intCcAddressCnt + 1
                                    blnCcAddresses = True
                                Else
                                    intCcAddressCnt = 0
                                    blnCcAddresses = False
                                    alyMails(intMailIndex).CcAddresses = strToAddress
                                    strToAddress = Nothing
                                End If

                            ' Any line containing "Date: " matches. The text after the first comma
                            ' is kept and the last space-separated token (the zone offset) is
                            ' dropped, leaving "day Mon year hh:mm:ss" for mfnc_datSendDateTime.
                            Case InStr(strLines(intIndex2), "Date: ") > 0
                                strTmp = strLines(intIndex2).Trim
                                strTmp = Mid(strTmp, InStr(strTmp, ",") + 1)
                                strTmp = Mid(strTmp, 1, InStrRev(strTmp, " ") - 1)
                                alyMails(intMailIndex).SendDateTime = mfnc_datSendDateTime(strTmp)

                            ' A subject without "=?" is the text after the first colon. For an
                            ' encoded word "=?charset?B?data?=", splitting on "?" puts the Base64
                            ' payload at index 3, and that payload is decoded with code page
                            ' 50221.
                            Case InStr(strLines(intIndex2), "Subject: ") > 0
                                strTmp = strLines(intIndex2).Trim
                                strTmps = strTmp.Split("?")
                                If InStr(strTmp, "=?") = 0 Then
                                    strTmps = strTmp.Split(New Char() {":"c}, 2)
                                    alyMails(intMailIndex).Subject = strTmps(1).Trim
                                Else
                                    Dim bytStringReceive() As Byte = Convert.FromBase64String(strTmps(3))
                                    Dim objEncoding As Encoding = Encoding.GetEncoding(50221)
                                    alyMails(intMailIndex).Subject = objEncoding.GetString(bytStringReceive)

                                End If

                            ' From the next line on, every line that matches no earlier Case is
                            ' appended to Body.
                            Case InStr(strLines(intIndex2), "Content-Transfer-Encoding: ") > 0
                                intEncode = 0

                            Case intEncode > 0
                                ' Body lines are trimmed and joined with CRLF; no transfer
                                ' decoding is applied.
                                alyMails(intMailIndex).Body = alyMails(intMailIndex).Body & _
                                                              strLines(intIndex2).Trim & _
                                                              vbCrLf
                        End Select

                        ' Every line, header or body, is also written to the message's file.
                        objWriter.WriteLine(strLines(intIndex2))

                    Next intIndex2

                    objWriter.Close()

                    ' Under POP3, DELE only marks the message; the server removes it when QUIT
                    ' ends the session.
                    If blnDelete Then
                        SendData(objStream, "DELE " & (intIndex1 + 1).ToString() & vbCrLf)
                        strResult = ReceiveData(objStream)
                    End If

                Next intIndex1

                SendData(objStream, "QUIT" & vbCrLf)
                strResult = ReceiveData(objStream)

            Catch
                Throw
            Finally
                ' Closing in Finally releases the stream, the current file writer and the socket
                ' on both success and exception.
                If objStream IsNot Nothing Then
                    objStream.Close()
                End If
                If objWriter IsNot Nothing Then objWriter.Close()

                objTcp.Close()
            End Try

        End If

        ' Only slot 0 is checked to decide whether any message was parsed.
        If alyMails Is Nothing OrElse alyMails(0).FromAddress = "" Then
            alyMails = Nothing
        End If

        Return alyMails

    End Function

    ''' <summary>
    ''' Expects the tokens "dd Mon yyyy hh:mm:ss". It maps the case-sensitive English month
    ''' abbreviation to 1-12, builds the date with DateSerial and adds the hours, minutes and
    ''' seconds read by TimeValue from the fourth token. The result carries no time-zone adjustment.
    ''' </summary>
    Private Function mfnc_datSendDateTime(ByVal strValue As String) As DateTime

        Dim strTmps() As String = Nothing
        Dim intMonth As Integer
        Dim datSendDateTime As DateTime
        strTmps = strValue.Trim.Split(" ")
        Select Case strTmps(1)
            Case "Jan"
                intMonth = 1
            Case "Feb"
                intMonth = 2
            Case "Mar"
                intMonth = 3
            Case "Apr"
                intMonth = 4
            Case "May"
                intMonth = 5
            Case "Jun"
                intMonth = 6
            Case "Jul"
                intMonth = 7
            Case "Aug"
                intMonth = 8
            Case "Sep"
                intMonth = 9
            Case "Oct"
                intMonth = 10
            Case "Nov"
                intMonth = 11
            Case "Dec"
                intMonth = 12
        End Select

        datSendDateTime = DateSerial(CInt(strTmps(2)), _
                                     intMonth, _
                                     CInt(strTmps(0)))
        datSendDateTime = DateAdd(DateInterval.Hour, _
                                  Hour(TimeValue(strTmps(3))), _
                                  datSendDateTime)
        datSendDateTime = DateAdd(DateInterval.Minute, _
                                  Minute(TimeValue(strTmps(3))), _
                                  datSendDateTime)
        datSendDateTime = DateAdd(DateInterval.Second, _
                                  Second(TimeValue(strTmps(3))), _
                                  datSendDateTime)
        Return datSendDateTime

    End Function

    '-------------------------------------------------------------------------
    ' TCPæàóù
    '-------------------------------------------------------------------------
    Private Shared Function ReceiveData(ByVal stream As NetworkStream, _
                                        ByVal multiLines As Boolean, _
                                        ByVal bufferSize As Integer, _
                                        ByVal enc As Encoding) _
                                            As String
        ' Chunks are collected in a MemoryStream, and the whole buffer is decoded again on each
        ' pass, so a multibyte character split across two reads still decodes correctly.
        Dim readBuffer() As Byte = New Byte(bufferSize - 1) {}
        Dim readSize As Integer
        Dim msg As String = ""

        Dim ms As MemoryStream = New MemoryStream()
        Do
            readSize = stream.Read(readBuffer, 0, readBuffer.Length)
            ' A read of zero bytes means the server closed the connection.
            If readSize = 0 Then
                Throw New ApplicationException("Connection closed")
            End If
            'åªç›ÇÃÉoÉbÉtÉ@ÇÃÇ»Ç©Ç…
            ms.Write(readBuffer, 0, readSize)
            msg = enc.GetString(ms.ToArray)

            ' The loop ends only when nothing more is buffered and the text is complete. A
            ' single-line reply, or any "-ERR" reply, ends with CRLF; a multi-line reply ends with
            ' CRLF "." CRLF.
            If Not stream.DataAvailable Then
                If (Not multiLines OrElse _
                    msg.StartsWith("-ERR")) AndAlso _
                   msg.EndsWith(vbCrLf) Then
                    Exit Do
                End If
                If multiLines AndAlso _
                   msg.EndsWith(vbCrLf & "." & vbCrLf) Then
                    Exit Do
                End If
            End If
        Loop
        ms.Close()

        ' An error reply becomes an exception, so callers can treat any returned text as a success
        ' reply.
        If msg.StartsWith("-ERR") Then
            Throw New ApplicationException("Received Error")
        End If

        ' Each reply is echoed to the console with an "S: " prefix.
        Console.Write("S: " + msg)
        Return msg
    End Function

    Private Shared Function ReceiveData(ByVal stream As NetworkStream, _
                                        ByVal multiLines As Boolean, _
                                        ByVal bufferSize As Integer) As String
        ' Defaults the decoding to code page 50220.
        Return ReceiveData(stream, multiLines, bufferSize, _
                           Encoding.GetEncoding(50220))
    End Function

    Private Shared Function ReceiveData(ByVal stream As NetworkStream, _
                                        ByVal multiLines As Boolean) As String
        ' Defaults to 256-byte reads.
        Return ReceiveData(stream, multiLines, 256)
    End Function

    Private Shared Function ReceiveData(ByVal stream As NetworkStream) As String
        ' Defaults to a single-line reply.
        Return ReceiveData(stream, False)
    End Function

    Private Shared Sub SendData(ByVal stream As NetworkStream, _
                                ByVal msg As String, _
                                ByVal enc As Encoding)
        ' Writes the encoded command and echoes it with a "C: " prefix, replacing a PASS line with
        ' "PASS ****" so the password is not printed.
        Dim sendBytes() As Byte = enc.GetBytes(msg)
        stream.Write(sendBytes, 0, sendBytes.Length)
        Console.Write("C: " + If(msg.StartsWith("PASS "), "PASS ****" & vbCrLf, msg))
    End Sub

    Private Shared Sub SendData(ByVal stream As NetworkStream, _
                                ByVal msg As String)
        ' POP3 commands are sent as ASCII.
        SendData(stream, msg, Encoding.ASCII)
    End Sub

End Class
