' Polls one or more POP3 mailboxes on each timer tick and hands every downloaded message to the
' mail-processing routine. The timer handler skips overlapping ticks and stops the service if an
' earlier run flagged a critical error. It then either walks the account rows from
' Get_POP3Accounts, loading each into the shared connection fields, or uses those fields as they
' already stand. Process_Email reloads the lookup data sets and then loops: connect, take message
' 1, save it to a temporary file, parse and process it, delete it on the server and disconnect.
' Download failures are counted in a shared field across ticks, and reaching the limit sets the
' critical-error flag that the next tick acts on.
Imports System.ServiceProcess
Imports Quiksoft.EasyMail.SSL
Imports System.IO
Imports Quiksoft.EasyMail.POP3
Imports Quiksoft.EasyMail.Parse
Imports System.Runtime.InteropServices
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Logging

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Variable Declarations "

#End Region

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed

        ' System.Timers.Timer raises Elapsed on a thread-pool thread by default, so the culture is
        ' applied again on every tick rather than once at startup.
        ChangeCulture(strCulture)

        Try
            ' Elapsed can fire again while an earlier tick is still downloading, so this flag
            ' makes the later tick do nothing. It is cleared only at the end of a normal run, so
            ' the early exit below and the exception path leave it set and later ticks skip all
            ' work.
            If blnProcessing = False Then
                blnProcessing = True

                ' The flag is set by Process_Email when download retries run out, so shutdown
                ' happens on the tick after the last failed download, not inside it.
                If blnCriticalError = True Then
                    WriteToLogFile(strDebugLogFileName, Now() & ">> The service will shutdown as a result of the following error / condition:")
                    WriteToLogFile(strDebugLogFileName, Now() & ">> " & strCriticalError)
                    Shutdown()
                    Exit Sub
                End If

                ' Resetting the shared queue ID before either branch means the single-account path
                ' always passes 0, and each account row below sets its own value.
                intPOP3QueueID = 0

                WriteToLogFile(strDebugLogFileName, Now() & ">> Checking size of log file")
                Check_LogFile(strDebugLogFileName, intMaxFileSize)

                WriteToLogFile(strDebugLogFileName, Now() & ">> About to start processing")

                If intMultiPOP3 = 1 Then

                    WriteToLogFile(strDebugLogFileName, Now() & ">> Multiple POP3 Account Processing Enabled")
                    ' The data set is cleared and then replaced with a fresh one, so account rows
                    ' added or removed in the store take effect on the next tick.
                    objPOP3AccountsDataSet.Clear()
                    objPOP3AccountsDataSet = Get_POP3Accounts()

                    Dim intCount As Integer = 0

                    For intCount = 0 To objPOP3AccountsDataSet.Tables(0).Rows.Count - 1
                        ' Each null column falls back to a default: empty strings, port 0 (which
                        ' Process_Email turns into 110) and SSL off.
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Server")) = False Then
                            strPOP3Server = CStr(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Server"))
                        Else
                            strPOP3Server = ""
                        End If
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Profile")) = False Then
                            strPOP3Profile = CStr(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Profile"))
                        Else
                            strPOP3Profile = ""
                        End If
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Password")) = False Then
                            strPOP3Password = CStr(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Password"))
                        Else
                            strPOP3Password = ""
                        End If
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Port")) = False Then
                            intPOP3Port = CInt(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3Port"))
                        Else
                            intPOP3Port = 0
                        End If
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3SSL")) = False Then
                            blnPOP3SSL = CBool(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3SSL"))
                        Else
                            blnPOP3SSL = False
                        End If
                        If IsDBNull(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3QueueID")) = False Then
                            intPOP3QueueID = CInt(objPOP3AccountsDataSet.Tables(0).Rows(intCount)("POP3QueueID"))
                            ' Nothing is 0 for an Integer, so any queue ID below 1, such as -1, is
                            ' sent on as 0, the same as a null column.
                            If intPOP3QueueID < 1 Then intPOP3QueueID = Nothing
                        Else
                            intPOP3QueueID = Nothing
                        End If

                        WriteToLogFile(strDebugLogFileName, Now() & ">> About to process mail for POP3 Profile: " & strPOP3Profile)

                        ' Accounts are processed one after another in row order. Process_Email
                        ' catches its own logon and download errors, so a failing account does not
                        ' stop the later ones.
                        Process_Email(strPOP3Server, strPOP3Profile, strPOP3Password, intPOP3Port, blnPOP3SSL, intPOP3QueueID, strTempFolder, strErrorEmail)


                    Next intCount
                Else
                    ' Single-account mode uses the shared connection fields unchanged, so they
                    ' must be set before the first tick.
                    Process_Email(strPOP3Server, strPOP3Profile, strPOP3Password, intPOP3Port, blnPOP3SSL, intPOP3QueueID, strTempFolder, strErrorEmail)
                End If

                blnProcessing = False

            End If

        Catch ex As Exception
            ' The timer is disabled first so no further tick runs while the service is being
            ' stopped.
            Timer1.Enabled = False
            WriteToLogFile(strDebugLogFileName, Now() & ">> Service Stopping - Unhandled Critical Error")
            WriteToLogFile(strDebugLogFileName, Now() & ">> " & ex.Source & " - " & ex.Message & vbNewLine & ex.StackTrace)
            Shutdown()
        End Try

    End Sub

    ''' <summary>
    ''' Finds its own service among all services on the local computer and asks the controller to
    ''' stop it. It is called from the timer on a flagged critical error or an escaped exception.
    ''' </summary>
    Public Sub Shutdown()
        ' Shuts down the service.

        Try
            Dim ctlServices() As ServiceController
            Dim intCount As Integer = 0
            ctlServices = ServiceController.GetServices
            For intCount = 0 To ctlServices.Length - 1
                ' Any service whose display name matches this service's name, ignoring case, is
                ' stopped. Errors are logged; a failed stop still leaves the service running with
                ' its timer disabled.
                If ctlServices(intCount).DisplayName.ToUpper = ServiceName.ToUpper Then
                    ctlServices(intCount).Stop()
                End If
            Next
            ctlServices = Nothing
        Catch ex As Exception
            WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to stop the service: " & ex.Source & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The parameters are copied to locals, and the lookup data sets are reloaded for each call, so
    ''' in multi-account mode they are fetched once per account per tick.
    ''' </summary>
    Public Sub Process_Email(ByVal strPOP3Server As String, ByVal strPOP3Profile As String, ByVal strPOP3Password As String, _
                             ByVal intPOP3Port As Integer, ByVal blnPOP3SSL As Boolean, ByVal intPOP3QueueID As Integer, _
                             ByVal strTempFolder As String, ByVal strErrorEmail As String)

        Dim objPOP As POP3 = New POP3()
        Dim objSSL As SSL = New SSL()

        Dim intEmailCount As Integer = 0
        Dim intQueueCount As Integer = 0
        Dim intFriendlyAddressPos As Integer = 0

        Dim blnContinueProcessing As Boolean = False
        Dim blnConnected As Boolean = False
        Dim blnPOP3Error As Boolean = False
        Dim blnProcessEmail As Boolean = False
        Dim blnDownloadedSuccessfully As Boolean = False
        Dim blnSameEmail As Boolean = False

        Dim strMessageID As String = String.Empty
        Dim strMessageID_Prev As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim strPOP3Server_Local As String = String.Empty
        Dim strPOP3Profile_Local As String = String.Empty
        Dim strPOP3Password_Local As String = String.Empty
        strPOP3Server_Local = String.Empty
        strPOP3Profile_Local = String.Empty
        strPOP3Password_Local = String.Empty
        Dim intPOP3Port_Local As Integer = 0
        Dim strEmailSubject As String = String.Empty
        Dim strTempFolderLocal As String = String.Empty
        Dim strErrorEmail_Local As String = String.Empty
        strTempFolderLocal = String.Empty
        strErrorEmail_Local = String.Empty
        Dim strEmailSubjectPrefix As String = String.Empty

        strPOP3Server_Local = strPOP3Server
        strPOP3Profile_Local = strPOP3Profile
        strPOP3Password_Local = strPOP3Password
        intPOP3Port_Local = intPOP3Port
        strTempFolderLocal = strTempFolder
        strErrorEmail_Local = strErrorEmail
        blnConnected = False
        blnContinueProcessing = True

        ' A port of 0, which Nothing means for an Integer, falls back to the standard POP3 port
        ' 110.
        If intPOP3Port_Local = Nothing Then
            intPOP3Port_Local = 110
        End If

        objQDataSet.Clear()
        objGroupDataSet.Clear()
        objRBDataSet.Clear()
        objCTDataSet.Clear()

        objQDataSet = Get_SystemQueues()
        objGroupDataSet = Get_SkillGroup()
        objRBDataSet = Get_ReceivedBy()
        objCTDataSet = Get_CallType()

        ' This reads the table by the name "SysQueues", so Get_SystemQueues must return a table
        ' with that name or this line throws.
        intQueueCount = objQDataSet.Tables("SysQueues").Rows.Count

        WriteToLogFile(strDebugLogFileName, Now() & ">> There are " & intQueueCount.ToString & " system queues available")

        blnPOP3Error = False

        ' this flag triggers the loop to bring down another message
        Dim furtherEmails As Boolean = True
        ' Each pass opens a fresh session, handles only message 1, deletes it and disconnects. In
        ' POP3 a deleted message is removed only when the session ends, so reconnecting lets the
        ' next message move up to number 1. The loop ends only when a pass sets furtherEmails to
        ' False: on a logon failure, when no messages are left, when a download fails or when
        ' message 1 is the one already seen.
        Do While furtherEmails
            ' Attempt to log on to the POP3 server that we've been instructed
            ' to download from.  Note that POP normally listens on port 110.
            WriteToLogFile(strDebugLogFileName, Now() & ">> Logging on to POP3 Server " & strPOP3Profile_Local & ", Port " & intPOP3Port_Local.ToString)
            Try
                ' The timeout comes from a shared setting and is set again before each connect,
                ' because every pass opens a new session.
                objPOP.TimeOut = intPOP3Timeout
                If blnPOP3SSL = False Then
                    objPOP.Connect(strPOP3Server_Local, intPOP3Port_Local)
                Else
                    ' For SSL accounts the SSL object's interface is handed to Connect, and the
                    ' same SSL object is reused on every pass.
                    objPOP.Connect(strPOP3Server_Local, intPOP3Port_Local, objSSL.GetInterface)
                End If

                WriteToLogFile(strDebugLogFileName, Now() & ">> POP3 server connected successfully")
                objPOP.Login(strPOP3Profile_Local, strPOP3Password_Local, AuthMode.Automatic)
                WriteToLogFile(strDebugLogFileName, Now() & ">> POP3 server logged on successfully")

            Catch ex As Exception
                blnPOP3Error = True
                furtherEmails = False
                WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to logon to POP3 server: " & ex.Source & " - " & ex.Message)

            End Try

            If blnPOP3Error = False Then
                intEmailCount = 0
                Try
                    intEmailCount = objPOP.GetMessageCount
                    ' An empty mailbox ends the loop after this pass's disconnect, and nothing
                    ' more happens in the pass.
                    If intEmailCount < 1 Then furtherEmails = False
                    WriteToLogFile(strDebugLogFileName, Now() & ">> " & intEmailCount.ToString & " email(s) from server waiting to be processed")
                Catch ex As Exception
                    WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to determine number of emails: " & ex.Source & " - " & ex.Message)
                    blnPOP3Error = True
                    furtherEmails = False
                End Try

            Else
                WriteToLogFile(strDebugLogFileName, Now() & ">> Sleeping...")
            End If

            If blnPOP3Error = False And furtherEmails = True Then
                WriteToLogFile(strDebugLogFileName, Now() & ">> Process available mail messages")

                blnProcessEmail = True

                ' Only message 1 is looked at. If the last pass could not delete it, the same ID
                ' comes back, and the check below ends the loop so the message is not processed
                ' again and again in one call.
                strMessageID = objPOP.GetMessageID(1)
                If strMessageID_Prev = strMessageID Then
                    blnProcessEmail = False
                    furtherEmails = False
                    WriteToLogFile(strDebugLogFileName, Now() & ">> Detected previous message id: " & strMessageID_Prev)
                Else
                    WriteToLogFile(strDebugLogFileName, Now() & ">> Detected new message id: " & strMessageID)
                    strMessageID_Prev = strMessageID
                End If

                If blnProcessEmail = True Then
                    blnDownloadedSuccessfully = True
                    WriteToLogFile(strDebugLogFileName, Now() & ">> Start processing mail " & strMessageID)

                    ' Download email from POP3 server.
                    ' This can be considered an FTP download.  You are downloading email from 
                    ' the POP3 server to your local PC.  If any part of this process fails
                    ' there's no joy and no apparent way of fixing it.  So there's a Try..Catch
                    ' block here to capture such failures.
                    Dim objStream As FileStream = Nothing

                    Dim objMessage As EmailMessage
                    Try
                        WriteToLogFile(strDebugLogFileName, Now() & ">> Downloading email")
                        ' The file name is built from the server's message ID and passed through
                        ' Correct_Filename before use. The folder is joined without a separator,
                        ' so the temp folder value needs a trailing one.
                        strFileName = Correct_Filename("message_" & strMessageID & ".eml")
                        objStream = New FileStream(strTempFolderLocal & strFileName, FileMode.Create, FileAccess.ReadWrite)
                        objPOP.DownloadMessage(1, objStream)

                        ' After the download the stream stands at its end, so it is rewound before
                        ' the parser reads the message from the start.
                        objStream.Position = 0

                        objMessage = New EmailMessage(objStream)
                    Catch ex As Exception

                        blnDownloadedSuccessfully = False
                        ' The stream is closed so the file handle is released. The download
                        ' counter below lives across ticks, and each failure ends this call's
                        ' loop.
                        If objStream IsNot Nothing Then objStream.Close()
                        furtherEmails = False
                        WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to download message " & strMessageID)
                        WriteToLogFile(strDebugLogFileName, Now() & ">> " & ex.Source & " - " & ex.Message)
                        intDownloadRetries += 1
                        WriteToLogFile(strDebugLogFileName, Now() & ">> Download Attempt No. " & intDownloadRetries.ToString)
                        ' Example: with a limit of 3, failures on three ticks in a row take the
                        ' counter to 1, 2 and 3. The third sets the critical flag, and the fourth
                        ' tick shuts the service down. Any successful download resets the counter
                        ' to 0.
                        If intDownloadRetries >= intMaxDownloadRetries Then
                            blnCriticalError = True
                            strCriticalError = "Reached maximum number of message download retries - Service Will Be Stopped"
                        End If
                    End Try

                    If blnDownloadedSuccessfully = True Then
                        intDownloadRetries = 0

                        WriteToLogFile(strDebugLogFileName, Now() & ">> Message " & strMessageID & " has been downloaded. Checking fields")


                        strEmailSubject = objMessage.Subject
                        ' A missing subject becomes an empty string, and tabs are removed before
                        ' the subject is logged and passed on.
                        If strEmailSubject Is Nothing Then strEmailSubject = ""
                        strEmailSubject = Replace(strEmailSubject, vbTab, "")
                        WriteToLogFile(strDebugLogFileName, Now() & ">> Mail Subject: " & strEmailSubject)

                        ' check for undeliverable mail with the call tag:
                        blnSameEmail = False
                        strEmailSubjectPrefix = ""
                        Try
                            ' "Undeliverable:" is exactly 14 characters, so this takes the first
                            ' 14 and trims them. A subject such as "Undeliverable: Re: query"
                            ' gives that prefix. A subject shorter than 14 characters leaves the
                            ' prefix empty and goes down the standard path.
                            If strEmailSubject.Length >= 14 Then
                                strEmailSubjectPrefix = Trim(Mid(strEmailSubject, 1, 14))
                            End If
                        Catch ex As Exception
                            WriteToLogFile(strDebugLogFileName, Now() & ">> Error when determining length of subject: " & ex.Source & " - " & ex.Message)
                            strEmailSubject = "belroLor - Invalid Subject Field"
                        End Try

                        Try
                        If strEmailSubjectPrefix = "Undeliverable:" Then
                            blnSameEmail = True
                            ' InStr is 1-based and returns 0 when the call tag prefix is not
                            ' found, so the test below, against Nothing (0), sends only bounces
                            ' that carry a call tag to processing, with the same-email flag set.
                            intFriendlyAddressPos = InStr(strEmailSubject, oGlobalSettings.CallTagPrefix)
                            If intFriendlyAddressPos = 0 Then
                                intFriendlyAddressPos = InStr(strEmailSubject, oGlobalSettings.CallTagPrefix)
                            End If

                            If intFriendlyAddressPos <> Nothing Then
                                Process_StandardMail(objMessage, strTempFolderLocal, strEmailSubject, blnSameEmail)
                            Else
                                ' Bounces without a call tag are only logged, but they still reach
                                ' the delete step below, so they are removed from the server like
                                ' processed mail.
                                WriteToLogFile(strDebugLogFileName, Now() & ">> This is junk mail and does not need processing!")
                            End If

                        Else
                            Process_StandardMail(objMessage, strTempFolderLocal, strEmailSubject, blnSameEmail)
                        End If

                        ' Now we try to delete the message.
                        WriteToLogFile(strDebugLogFileName, Now() & ">> About to delete the email from the POP3 server")
                        Try
                            ' The deletion takes effect only when the session ends at Disconnect,
                            ' which is why each pass reconnects before it looks at message 1
                            ' again.
                            objPOP.DeleteMessage(1)
                            WriteToLogFile(strDebugLogFileName, Now() & ">> Current email has been processed and deleted from the POP3 server")

                        Catch ex As Exception
                            WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to delete the email from the POP3 server: " & ex.Source & " - " & ex.Message)

                        End Try

                        Finally
                        ' The stream must be closed before the temporary file is deleted below,
                        ' because an open handle would block the delete.
                        objStream.Close()
                        End Try

                        ' now delete the message on temporary file.
                        Try
                            ' The delete is repeated for as long as the file still exists. Any
                            ' error is swallowed, so a file that cannot be deleted does not stop
                            ' the mail loop.
                            Do While File.Exists(strTempFolderLocal & strFileName)
                                WriteToLogFile(strDebugLogFileName, Now() & ">> File " & strTempFolder & strFileName & " still exists")
                                File.Delete(strTempFolderLocal & strFileName)
                            Loop
                            WriteToLogFile(strDebugLogFileName, Now() & ">> Temporary file has been deleted")
                        Catch ex As Exception

                        End Try

                    End If      ' end of blnDownloadedSuccessfully
                End If      ' end of blnProcessEmail

            End If      ' end of blnPOP3Error

            Try
                ' Disconnect runs on every pass, even after a failed logon, and its errors are
                ' only logged. A message marked for deletion is removed from the server at this
                ' point.
                objPOP.Disconnect()
                WriteToLogFile(strDebugLogFileName, Now() & ">> Disconnect from the POP3 server")
            Catch ex As Exception
                WriteToLogFile(strDebugLogFileName, Now() & ">> Error disconnecting from POP3 server: " & ex.Source & " - " & ex.Message)
            End Try
        Loop

        objSSL = Nothing
        objPOP = Nothing

        ' This runs once, after the loop has ended for this account, whether or not any message
        ' was processed.
        UpdateDTStamp(1)

    End Sub

End Class
