' Stand-in mail server for the mail services: SMTP (EHLO/HELO, AUTH LOGIN/PLAIN with any credentials, MAIL, RCPT, DATA,
' RSET, NOOP, QUIT) and POP3 (USER/PASS with the mailbox address and any password, STAT, LIST, UIDL, RETR, DELE, NOOP, RSET,
' QUIT, CAPA) on 127.0.0.1. Each recipient address is a folder under the data folder, each message an .eml file in it.
' Usage: MailServer --smtp 2525 --pop3 1110 --data FOLDER
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module MailServer
    Private strDataFolder As String = "maildata"

    Sub Main(ByVal args As String())
        Dim intSmtpPort As Integer = 2525
        Dim intPop3Port As Integer = 1110
        For intArg As Integer = 0 To args.Length - 2
            Select Case args(intArg).ToLowerInvariant()
                Case "--smtp" : intSmtpPort = CInt(args(intArg + 1))
                Case "--pop3" : intPop3Port = CInt(args(intArg + 1))
                Case "--data" : strDataFolder = args(intArg + 1)
            End Select
        Next
        strDataFolder = Path.GetFullPath(strDataFolder)
        Directory.CreateDirectory(strDataFolder)
        Dim objSmtp As New TcpListener(IPAddress.Loopback, intSmtpPort)
        Dim objPop3 As New TcpListener(IPAddress.Loopback, intPop3Port)
        objSmtp.Start()
        objPop3.Start()
        Console.WriteLine("MailServer: SMTP on 127.0.0.1:" & intSmtpPort & ", POP3 on 127.0.0.1:" & intPop3Port & ", data in " & strDataFolder)
        Dim objThread As New Thread(Sub() AcceptLoop(objPop3, AddressOf Pop3Session)) With {.IsBackground = True}
        objThread.Start()
        AcceptLoop(objSmtp, AddressOf SmtpSession)
    End Sub

    Private Sub AcceptLoop(ByVal objListener As TcpListener, ByVal objSession As Action(Of Stream))
        Do
            Dim objClient As TcpClient = objListener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub()
                                             Try
                                                 Using objClient
                                                     objSession(New BufferedStream(objClient.GetStream()))
                                                 End Using
                                             Catch ex As Exception
                                                 Console.WriteLine("MailServer: session ended: " & ex.Message)
                                             End Try
                                         End Sub)
        Loop
    End Sub

    ' One line without its CRLF, or Nothing at the end of the stream.
    Private Function ReadLine(ByVal objStream As Stream) As Byte()
        Dim objLine As New MemoryStream()
        Do
            Dim intByte As Integer = objStream.ReadByte()
            If intByte < 0 Then Return If(objLine.Length = 0, Nothing, objLine.ToArray())
            If intByte = 10 Then Exit Do
            objLine.WriteByte(CByte(intByte))
        Loop
        Dim bytLine As Byte() = objLine.ToArray()
        If bytLine.Length > 0 AndAlso bytLine(bytLine.Length - 1) = 13 Then ReDim Preserve bytLine(bytLine.Length - 2)
        Return bytLine
    End Function

    Private Function ReadText(ByVal objStream As Stream) As String
        Dim bytLine As Byte() = ReadLine(objStream)
        Return If(bytLine Is Nothing, Nothing, Encoding.UTF8.GetString(bytLine))
    End Function

    Private Sub Reply(ByVal objStream As Stream, ByVal strText As String)
        Dim bytText As Byte() = Encoding.UTF8.GetBytes(strText & vbCrLf)
        objStream.Write(bytText, 0, bytText.Length)
        objStream.Flush()
    End Sub

    Private Function MailboxFolder(ByVal strAddress As String) As String
        ' RFC 5321 lets the local part before the @ be case-sensitive, but this stub lowercases
        ' the whole address. So mail to A@host and a@host lands in one folder, and a POP3 USER in
        ' any case opens it.
        Dim strName As String = strAddress.Trim().Trim("<"c, ">"c).ToLowerInvariant()
        For Each chrBad As Char In Path.GetInvalidFileNameChars()
            strName = strName.Replace(chrBad, "_"c)
        Next
        Return Path.Combine(strDataFolder, strName)
    End Function

    Private Function AngleAddress(ByVal strArg As String) As String
        Dim intStart As Integer = strArg.IndexOf("<"c)
        Dim intEnd As Integer = strArg.IndexOf(">"c)
        If intStart >= 0 AndAlso intEnd > intStart Then Return strArg.Substring(intStart + 1, intEnd - intStart - 1)
        Return strArg.Substring(strArg.IndexOf(":"c) + 1).Trim().Split(" "c)(0)
    End Function

    Private Sub SmtpSession(ByVal objStream As Stream)
        Dim strFrom As String = Nothing
        Dim lstRecipients As New List(Of String)
        Reply(objStream, "220 localhost MailServer ESMTP ready")
        Do
            Dim strLine As String = ReadText(objStream)
            If strLine Is Nothing Then Exit Sub
            Dim strVerb As String = strLine.Split(" "c)(0).ToUpperInvariant()
            Dim strArg As String = If(strLine.Length > strVerb.Length, strLine.Substring(strVerb.Length + 1).Trim(), "")
            Select Case strVerb
                Case "EHLO"
                    strFrom = Nothing : lstRecipients.Clear()
                    Reply(objStream, "250-localhost" & vbCrLf & "250-AUTH LOGIN PLAIN" & vbCrLf & "250 8BITMIME")
                Case "HELO"
                    strFrom = Nothing : lstRecipients.Clear()
                    Reply(objStream, "250 localhost")
                Case "AUTH"
                    Dim strParts As String() = strArg.Split(" "c)
                    Select Case strParts(0).ToUpperInvariant()
                        Case "PLAIN"
                            ' RFC 4954 has the server reply 501 when a client cancels an AUTH
                            ' exchange with a lone "*". This stub never looks at the lines it
                            ' reads after a 334, so a cancel gets the next prompt or 235.
                            If strParts.Length < 2 Then Reply(objStream, "334 ") : ReadText(objStream)
                            Reply(objStream, "235 Authentication successful")
                        Case "LOGIN"
                            If strParts.Length < 2 Then Reply(objStream, "334 VXNlcm5hbWU6") : ReadText(objStream)
                            Reply(objStream, "334 UGFzc3dvcmQ6") : ReadText(objStream)
                            Reply(objStream, "235 Authentication successful")
                        Case Else
                            Reply(objStream, "504 Unrecognized authentication type")
                    End Select
                Case "MAIL"
                    strFrom = AngleAddress(strArg) : lstRecipients.Clear()
                    Reply(objStream, "250 OK")
                Case "RCPT"
                    If strFrom Is Nothing Then
                        Reply(objStream, "503 MAIL first")
                    Else
                        lstRecipients.Add(AngleAddress(strArg))
                        Reply(objStream, "250 OK")
                    End If
                Case "DATA"
                    If lstRecipients.Count = 0 Then
                        Reply(objStream, "503 RCPT first")
                    Else
                        Reply(objStream, "354 End data with <CR><LF>.<CR><LF>")
                        Dim objMessage As New MemoryStream()
                        Do
                            Dim bytLine As Byte() = ReadLine(objStream)
                            If bytLine Is Nothing Then Exit Sub
                            If bytLine.Length = 1 AndAlso bytLine(0) = 46 Then Exit Do
                            Dim intSkip As Integer = If(bytLine.Length > 1 AndAlso bytLine(0) = 46, 1, 0)
                            objMessage.Write(bytLine, intSkip, bytLine.Length - intSkip)
                            objMessage.Write({13, 10}, 0, 2)
                        Loop
                        Dim strFile As String = Now.ToString("yyyyMMddHHmmssfff") & "_" & Guid.NewGuid().ToString("N") & ".eml"
                        For Each strRecipient As String In lstRecipients
                            Directory.CreateDirectory(MailboxFolder(strRecipient))
                            ' RFC 5321 requires a receiving server to insert a Received trace
                            ' header at the start of the message. This stub writes the data as the
                            ' client sent it, less only the dot-stuffing, so a message fetched
                            ' over POP3 carries no trace line from here.
                            File.WriteAllBytes(Path.Combine(MailboxFolder(strRecipient), strFile), objMessage.ToArray())
                        Next
                        Console.WriteLine("MailServer: stored " & strFile & " for " & String.Join(", ", lstRecipients))
                        strFrom = Nothing : lstRecipients.Clear()
                        Reply(objStream, "250 OK queued")
                    End If
                Case "RSET"
                    strFrom = Nothing : lstRecipients.Clear()
                    Reply(objStream, "250 OK")
                Case "NOOP"
                    Reply(objStream, "250 OK")
                Case "QUIT"
                    Reply(objStream, "221 Bye")
                    Exit Sub
                Case Else
                    Reply(objStream, "502 Command not implemented")
            End Select
        Loop
    End Sub

    Private Sub Pop3Session(ByVal objStream As Stream)
        Dim strUser As String = Nothing
        Dim strFiles As String() = Nothing
        Dim blnDeleted As Boolean() = Nothing
        Reply(objStream, "+OK MailServer POP3 ready")
        Do
            Dim strLine As String = ReadText(objStream)
            If strLine Is Nothing Then Exit Sub
            Dim strParts As String() = strLine.Split(New Char() {" "c}, 2)
            Dim strVerb As String = strParts(0).ToUpperInvariant()
            Dim strArg As String = If(strParts.Length > 1, strParts(1).Trim(), "")
            Dim intMsg As Integer = 0
            If strFiles IsNot Nothing AndAlso strArg <> "" Then
                If Not Integer.TryParse(strArg, intMsg) OrElse intMsg < 1 OrElse intMsg > strFiles.Length OrElse blnDeleted(intMsg - 1) Then
                    If strVerb = "RETR" OrElse strVerb = "DELE" OrElse strVerb = "LIST" OrElse strVerb = "UIDL" Then Reply(objStream, "-ERR no such message") : Continue Do
                End If
            End If
            If strFiles Is Nothing AndAlso Not {"USER", "PASS", "CAPA", "QUIT", "NOOP"}.Contains(strVerb) Then
                Reply(objStream, "-ERR log in first") : Continue Do
            End If
            Select Case strVerb
                Case "CAPA"
                    Reply(objStream, "+OK" & vbCrLf & "USER" & vbCrLf & "UIDL" & vbCrLf & ".")
                ' RFC 1939 allows USER and PASS only before login. Here they are accepted again
                ' afterwards, and a new PASS reloads the file list and clears every deletion mark
                ' without deleting anything.
                Case "USER"
                    strUser = strArg
                    Reply(objStream, "+OK send PASS")
                Case "PASS"
                    If strUser Is Nothing Then
                        Reply(objStream, "-ERR USER first")
                    Else
                        Dim strFolder As String = MailboxFolder(strUser)
                        ' RFC 1939 has the server take an exclusive lock on the maildrop at PASS.
                        ' This stub takes none, so two sessions may list the same files. Once one
                        ' deletes them at QUIT, a RETR or STAT in the other throws on the missing
                        ' file and that session ends with no reply.
                        strFiles = If(Directory.Exists(strFolder), Directory.GetFiles(strFolder, "*.eml").OrderBy(Function(s) s, StringComparer.Ordinal).ToArray(), New String() {})
                        ReDim blnDeleted(strFiles.Length - 1)
                        Reply(objStream, "+OK " & strFiles.Length & " messages")
                    End If
                Case "STAT"
                    Dim intCount As Integer = 0
                    Dim lngSize As Long = 0
                    For intIndex As Integer = 0 To strFiles.Length - 1
                        If Not blnDeleted(intIndex) Then intCount += 1 : lngSize += New FileInfo(strFiles(intIndex)).Length
                    Next
                    Reply(objStream, "+OK " & intCount & " " & lngSize)
                Case "LIST", "UIDL"
                    If intMsg > 0 Then
                        Reply(objStream, "+OK " & intMsg & " " & Pop3Value(strVerb, strFiles(intMsg - 1)))
                    Else
                        Dim objList As New StringBuilder("+OK" & vbCrLf)
                        For intIndex As Integer = 0 To strFiles.Length - 1
                            If Not blnDeleted(intIndex) Then objList.Append((intIndex + 1) & " " & Pop3Value(strVerb, strFiles(intIndex)) & vbCrLf)
                        Next
                        Reply(objStream, objList.Append(".").ToString())
                    End If
                Case "RETR"
                    If intMsg = 0 Then Reply(objStream, "-ERR message number required") : Continue Do
                    Dim bytMessage As Byte() = File.ReadAllBytes(strFiles(intMsg - 1))
                    Reply(objStream, "+OK " & bytMessage.Length & " octets")
                    Using objReader As New MemoryStream(bytMessage)
                        Do
                            Dim bytLine As Byte() = ReadLine(objReader)
                            If bytLine Is Nothing Then Exit Do
                            If bytLine.Length > 0 AndAlso bytLine(0) = 46 Then objStream.WriteByte(46)
                            objStream.Write(bytLine, 0, bytLine.Length)
                            objStream.Write({13, 10}, 0, 2)
                        Loop
                    End Using
                    Reply(objStream, ".")
                Case "DELE"
                    If intMsg = 0 Then Reply(objStream, "-ERR message number required") : Continue Do
                    blnDeleted(intMsg - 1) = True
                    Reply(objStream, "+OK message " & intMsg & " deleted")
                Case "RSET"
                    If blnDeleted IsNot Nothing Then Array.Clear(blnDeleted, 0, blnDeleted.Length)
                    Reply(objStream, "+OK")
                Case "NOOP"
                    Reply(objStream, "+OK")
                Case "QUIT"
                    If strFiles IsNot Nothing Then
                        For intIndex As Integer = 0 To strFiles.Length - 1
                            If blnDeleted(intIndex) AndAlso File.Exists(strFiles(intIndex)) Then File.Delete(strFiles(intIndex))
                        Next
                    End If
                    Reply(objStream, "+OK Bye")
                    Exit Sub
                Case Else
                    Reply(objStream, "-ERR command not implemented")
            End Select
        Loop
    End Sub

    ' LIST gives the size in octets, UIDL the unique id (the file name without .eml).
    Private Function Pop3Value(ByVal strVerb As String, ByVal strFile As String) As String
        Return If(strVerb = "LIST", New FileInfo(strFile).Length.ToString(), Path.GetFileNameWithoutExtension(strFile))
    End Function
End Module
