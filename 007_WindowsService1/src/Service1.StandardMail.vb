Imports AlreRen.belroLor.Library

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Process Standard Email Messages "

    ''' <summary>
    ''' Turns one parsed email that is not a call-action message into either a new call or an update
    ''' to an existing one. Recipients and body parts are first flattened into strings. The subject
    ''' then decides the path. No usable call tag, an archived call or a redirect tag leads to
    ''' new-call logging: call XML first, then custom routing rules, then address-to-queue mapping.
    ''' A live call tag leads to audit-log updates and a possible status or due-date change.
    ''' blnUndeliverable only affects the send type on the existing-call path.
    ''' </summary>
    Private Sub Process_StandardMail(ByVal objMail As Quiksoft.EasyMail.Parse.EmailMessage, ByVal strTempAttFolder As String, ByVal strSubject As String, ByVal blnUndeliverable As Boolean)

        'OBJECT:        Service1
        'PURPOSE:       Process email message that is not a Call Action

        Dim blnNewCall As Boolean
        Dim blnExistingActionCall As Boolean
        Dim intCallID As Integer
        Dim intActionID As Integer
        Dim intStartDetailID As Integer
        Dim intLogID As Integer
        Dim intQueueID As Integer
        Dim intGroupID As Integer
        Dim intUserID As Integer
        Dim intCallKey1 As Integer
        Dim intCallKey2 As Integer
        Dim intCallKey3 As Integer
        Dim intPriorityID As Integer
        Dim intTimeShift As Integer
        Dim intActionCount As Integer
        Dim intTypeID As Integer
        Dim intSendType As Integer
        Dim intCount As Integer
        Dim blnSendEmail As Boolean
        Dim blnOpenConfirmation As Boolean
        Dim intQDSIndexValue As Integer
        Dim intDefaultQDSIndexValue As Integer
        Dim strTo As String
        Dim strCc As String
        Dim strBcc As String
        Dim strReqEmail As String
        Dim strReqName As String
        Dim strReqCo As String
        Dim strQueueAddress As String
        Dim strMailTo As String
        Dim strPriAddress As String
        Dim strLogText As String
        Dim strCustomRouteName As String
        Dim intCallTypeID As Integer
        Dim intQueueIDFromRoute As Integer
        Dim intGroupIDFromRoute As Integer
        Dim intUserIDFromRoute As Integer
        Dim intKey1FromRoute As Integer
        Dim intKey2FromRoute As Integer
        Dim intKey3FromRoute As Integer
        Dim intCallTypeIDFromRoute As Integer
        Dim intPriorityIDFromRoute As Integer
        Dim intAttIndex As Integer
        Dim intBodyIndex As Integer
        Dim blnRedirectCall As Boolean
        Dim intRedirQDSIndexValue As Integer
        Dim intCallStatusID As Integer
        Dim dtPreviousDueDate As DateTime
        Dim blnSetQueueToChkCustomRule As Boolean
        Dim intPOP3QDSIndexValue As Integer
        Dim blnVIS As Boolean

        Dim oBodyParts As Quiksoft.EasyMail.Parse.BodyPartCollection

        Dim strTempX As String
        Dim intNumberOfItemsX As Integer

        Dim strBCopyTo As String
        Dim strBPlainText As String
        Dim strBHtmlCC As String
        Dim strBTextCC As String
        Dim strBEnrichedCC As String
        Dim strBRTFCC As String
        Dim strBXMLCC As String
        Dim strBUnknownCC As String
        Dim strBErrCC As String

        ' strDueDate is a DateTime despite its prefix. It keeps the default date unless one of the
        ' paths below computes a due date.
        Dim strDueDate As DateTime

        'Initialise Variables
        blnNewCall = False
        blnExistingActionCall = False
        strQueueAddress = String.Empty
        strPriAddress = String.Empty
        strReqEmail = String.Empty
        strReqName = String.Empty
        strReqCo = String.Empty
        strBCopyTo = String.Empty
        strTo = String.Empty
        strCc = String.Empty
        strBcc = String.Empty
        strLogText = String.Empty
        intActionCount = 0
        intCallID = 0
        intStartDetailID = 0
        intActionID = 0
        intQueueID = 0
        intGroupID = 0
        intUserID = 0
        intCallKey1 = 0
        intCallKey2 = 0
        intCallKey3 = 0
        intCallTypeID = 0
        intPriorityID = 0
        intTimeShift = 0
        intTypeID = 0
        intLogID = 0
        blnVIS = False
        blnOpenConfirmation = False
        blnSetQueueToChkCustomRule = False
        intQDSIndexValue = 0
        intNumberOfItemsX = 0
        intDefaultQDSIndexValue = 0
        intSendType = 0
        intCallStatusID = 0
        strMailTo = String.Empty
        strCustomRouteName = String.Empty
        intQueueIDFromRoute = 0
        intGroupIDFromRoute = 0
        intUserIDFromRoute = 0
        intKey1FromRoute = 0
        intKey2FromRoute = 0
        intKey3FromRoute = 0
        intCallTypeIDFromRoute = 0
        intPriorityIDFromRoute = 0
        blnSendEmail = False
        intAttIndex = 0
        intCount = 0
        intBodyIndex = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Starting to process Standard Mail")

        'Clear the Call Action Object
        oCallActionDetails1.Clear()
        ' Both action-detail objects are not locals and are reused across messages. Clearing them
        ' first means the action-update branch below only sees details loaded for this message.
        oCallActionDetails2.Clear()

        'Multiple To then run this
        strTo = ""
        intNumberOfItemsX = objMail.To.Count

        'Get all addresee's
        If intNumberOfItemsX <> 0 Then
            For intAttIndex = 0 To intNumberOfItemsX - 1 Step 1
                If intAttIndex = 0 Then
                    strTo = strTo & objMail.To(intAttIndex).EmailAddress
                Else
                    strTo = strTo & "; " & objMail.To(intAttIndex).EmailAddress
                End If
            Next
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message is To:" & strTo)
        Else
            strTo = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message has no To Address")
        End If

        'Multiple Cc then run this
        strCc = ""
        ' The count is turned into a string and back into an Integer, so the value is simply the
        ' number of Cc recipients. They are joined the same way as To.
        intNumberOfItemsX = CType(objMail.CC.Count.ToString, Integer)
        'Get all addresee's
        If intNumberOfItemsX <> 0 Then
            For intAttIndex = 0 To intNumberOfItemsX - 1 Step 1
                If intAttIndex = 0 Then
                    strCc = strCc & objMail.CC(intAttIndex).EmailAddress
                Else
                    strCc = strCc & "; " & objMail.CC(intAttIndex).EmailAddress
                End If
            Next
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message Cc Recipients:" & strCc)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message has no Cc Recipients")
        End If

        'Multiple Bcc then run this
        strBcc = ""
        ' Bcc recipients are joined in the same "; " form and only appear when the parsed message
        ' carries them.
        intNumberOfItemsX = CType(objMail.BCC.Count.ToString, Integer)
        'Get all addresee's
        If intNumberOfItemsX <> 0 Then
            For intAttIndex = 0 To intNumberOfItemsX - 1 Step 1
                If intAttIndex = 0 Then
                    strBcc = strBcc & objMail.BCC(intAttIndex).EmailAddress
                Else
                    strBcc = strBcc & "; " & objMail.BCC(intAttIndex).EmailAddress
                End If
            Next
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message Bcc Recipients:" & strBcc)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message has no Bcc Recipients")
        End If

        'Check Body Parts - All body parts to get fixed up and combined into here
        oBodyParts = objMail.BodyParts
        strBCopyTo = ""
        strBPlainText = ""
        strBHtmlCC = ""
        strBTextCC = ""
        strBEnrichedCC = ""
        strBRTFCC = ""
        strBXMLCC = ""
        strBUnknownCC = ""
        strBErrCC = ""
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message has " & oBodyParts.Count.ToString & " body parts")
        ' Each part is classified by its format, but its text is fetched again through GetBodyPart
        ' for that format. Each case assigns rather than appends, so at most one string per format
        ' survives, however many parts share that format.
        For intBodyIndex = 0 To (oBodyParts.Count - 1) Step 1
            Select Case oBodyParts(intBodyIndex).Format
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.HTML
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">>>> Message part " & (intBodyIndex + 1).ToString & " is HTML")
                    strBHtmlCC = objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.HTML).BodyText
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.TextASCII
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">>>> Message part " & (intBodyIndex + 1).ToString & " is TEXT - Converting to HTML")
                    ' Plain text is passed through Utils.ConvertToSpecialChars, and only carriage
                    ' returns become "<br>", so a CR LF line ending turns into "<br>" followed by
                    ' a bare LF. The untouched text is kept in strBPlainText for the call XML
                    ' check.
                    strBTextCC = Replace(Utils.ConvertToSpecialChars(objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.TextASCII).BodyText), vbCr, "<br>")
                    strBPlainText = objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.TextASCII).BodyText
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.Enriched
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">>>> Message part " & (intBodyIndex + 1).ToString & " is ENRICHED")
                    ' Enriched, RTF, XML and unknown parts are kept behind a bold notice so their
                    ' content is not lost. All of them are appended after the chosen main body.
                    strBEnrichedCC = "<br><b>Enriched Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.Enriched).BodyText
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.RTF
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">>>> Message part " & (intBodyIndex + 1).ToString & " is RTF")
                    strBRTFCC = "<br><b>RTF Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.RTF).BodyText
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.XML
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">>>> Message part " & (intBodyIndex + 1).ToString & " is XML")
                    strBXMLCC = "<br><b>XML Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.XML).BodyText
                Case Quiksoft.EasyMail.Parse.BodyPartFormat.Unknown
                    strBUnknownCC = "<br><b>Unknown Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.Unknown).BodyText
                Case Else
                    ' A format outside the listed cases adds only the notice, with no body text.
                    strBErrCC = "<br><b>Error Determining Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>"
            End Select
        Next

        'Workout the mail body text
        Select Case intProcessMailBody
            ' intProcessMailBody picks the main body. A value of 1 keeps HTML only and 2 keeps
            ' text only. A value of 3 prefers HTML when both exist and otherwise takes whichever
            ' is non-empty. A value of 0, or any other value, gives HTML followed by text. Example
            ' with HTML "" and text "hi<br>": modes 0, 2 and 3 give "hi<br>", while mode 1 gives
            ' "".
            Case 0
                strBCopyTo = strBHtmlCC & strBTextCC
            Case 1
                strBCopyTo = strBHtmlCC
            Case 2
                strBCopyTo = strBTextCC
            Case 3
                If strBHtmlCC <> "" And strBTextCC <> "" Then
                    strBCopyTo = strBHtmlCC
                Else
                    If strBHtmlCC <> "" Then
                        strBCopyTo = strBHtmlCC
                    End If
                    If strBTextCC <> "" Then
                        strBCopyTo = strBTextCC
                    End If
                End If
            Case Else
                strBCopyTo = strBHtmlCC & strBTextCC
        End Select

        'Add all none standard body types after call body
        strBCopyTo = strBCopyTo & strBEnrichedCC & strBRTFCC & strBXMLCC & strBUnknownCC & strBErrCC

        'Determine the Sender of the email
        'The email address used is the address available from the mail object for the sender.
        Try
            ' A message with no From entry throws on index 0. The catch turns that into an empty
            ' requestor address instead of ending the method.
            strReqEmail = objMail.From(0).EmailAddress
        Catch objErr As Exception
            strReqEmail = ""
        End Try

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Email From: " & strReqEmail)

        'Lets check to make sure that we do not have any invalid requestor email addresses.
        If Len(strReqEmail) > 100 Then
            ' The requestor address is cut to its first 100 characters, the same limit later
            ' applied to the requestor name before a new call is logged.
            strReqEmail = Mid(strReqEmail, 1, 100)
        End If
        'Try To Get The Requestors Name
        Try
            ' A missing display name falls back to the address. Otherwise ProcessReqName receives
            ' both the name and strReqCo, which is set to empty just before the call.
            strReqName = objMail.From(0).Name
            strReqCo = ""

            If strReqName = "" Then
                strReqName = strReqEmail
            Else
                'Process Requestors Name
                ProcessReqName(strReqName, strReqCo)
            End If

        Catch objErr2 As Exception
            ' If reading the sender name throws, the name becomes empty while strReqEmail keeps
            ' the value set by the earlier block.
            strReqName = ""
        End Try

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determining if we are dealing with a new or existing call")

        'Determine if the mail contains a call tag.
        'This means that the call already exists or the ticket number has been added to the subject line.
        'The only reason this would occur is if we are dealing with a new call.
        'So, set the new call flag.
        blnNewCall = True

        'Reset existing action call flag
        blnExistingActionCall = False

        'Assume existing call and try and confirm this
        intCallID = Check_Subject(strSubject)
        ' Both tags are read before any lookup. This method treats 0 from Check_Subject as "no
        ' call tag" and -99 from Check_SubjectForCallAction as "no action tag".
        intActionID = Check_SubjectForCallAction(strSubject)

        'If a call id is returned
        If Not intCallID = 0 Then
            ' The call tag exists in the subject line.
            ' Now, we have to verify that the call exists in the system.
            ' If the call exists, maintain and set the call id
            oCallDetails.CallID = intCallID
            ' A tag alone is not enough: the call must also load through oCallDetails, otherwise
            ' the message stays a new call. The status, queue, priority and due date loaded here
            ' are reused later on the existing-call path.
            If oCallDetails.GetCallDetails Then
                ' The call exists in the system, set the new call flag to false
                blnNewCall = False
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Already Exists")

                'Check to see if the call is archived here
                'As we are dealing with standard mail and not call actions here when the call is archived we need to deal with this in terms of creating a new call.
                If oCallDetails.CallStatusID = 9 Then 'Archived calls are not available to the user. We are required to create a new call.
                    ' Status 9 (archived) is sent down the new-call path. The tag prefix is
                    ' renamed in every occurrence, ignoring case. For example, with prefix "REF"
                    ' the subject "Re: REF123" becomes "Re: REF Archived123" on the new call.
                    blnNewCall = True
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Has Been Archived. Will Log As New Call")

                    'Edit the email subject line so that
                    'the call tag prefix has
                    '" Archived" added to the end of it.
                    strSubject = Replace(strSubject, oGlobalSettings.CallTagPrefix, oGlobalSettings.CallTagPrefix & " Archived", 1, -1, CompareMethod.Text)
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Subject Modified: " & strSubject)
                Else

                    If Not intActionID = -99 Then
                        ' The action is loaded into oCallActionDetails2 and accepted only when it
                        ' belongs to the tagged call. A tag naming another call's action leaves
                        ' the message as an ordinary email update.
                        oCallActionDetails2.CallActionID = intActionID
                        If oCallActionDetails2.GetCallActionDetails Then
                            If oCallActionDetails2.CallID = intCallID Then

                                blnExistingActionCall = True

                                ' The same action is loaded again into oCallActionDetails1. The
                                ' call-action XML later edits this copy while oCallActionDetails2
                                ' keeps the pre-edit values for audit comparison. If this second
                                ' load fails, the message falls back to an ordinary email update.
                                oCallActionDetails1.CallActionID = intActionID
                                If Not oCallActionDetails1.GetCallActionDetails Then
                                    blnExistingActionCall = False
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load second set of Call Action Details to support Audit Log creation.")
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        End If

        ' The redirect flag and both row indexes are reset for each message because the later
        ' steps only set them when something is found. Here -1 means "no row found".
        blnRedirectCall = False
        intRedirQDSIndexValue = -1
        intPOP3QDSIndexValue = -1

        ' A redirect needs three things: no action tag, a configured redirect queue (any value but
        ' -1) and the redirect tag in the subject. It forces the new-call path even when the
        ' tagged call exists and is open.
        If intActionID = -99 Then
            If Not intRedirectQueue = -1 Then
                If Check_SubjectForRedirectTag(strSubject, strRedirectTag) Then
                    blnNewCall = True
                    blnRedirectCall = True
                End If
            End If
        End If

        ' blnNewCall is True when there was no call tag, the tagged call failed to load, the call
        ' is archived, or a redirect tag was found.
        If blnNewCall = True Then
            ' Loop through the requestors in the To, Cc, and Bcc fields checking 
            ' the requestor's email address against the queue email address.
            ' When an exact match is found, return the queue id.
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message is a new call")
            blnVIS = False
            ' The new call number is taken before anything is logged because XML logging, embedded
            ' objects, attachments and the confirmation all use it.
            intCallID = New_CallID()
            Dim objCallDetail As New AlreRen.belroLor.Library.CallDetails
            Dim blnCallXMLOK As Boolean = False

            If blnCheckEmailXML = True Then
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking message body for call XML")
                ' Call XML in the body can describe the whole call. Its queue must match a QueueID
                ' row in SysQueues, and that row supplies the row index, time shift and
                ' open-confirmation flag. An unmatched queue drops back to ordinary email logging.
                If Process_CallXML(strBCopyTo, strBPlainText, objCallDetail) Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call XML detected")
                    objCallDetail.CallID = intCallID
                    For intCount = 0 To objQDataSet.Tables("SysQueues").Rows.Count - 1
                        If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID")) Then
                            If CType(objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"), Integer) = objCallDetail.QueueID Then
                                blnCallXMLOK = True
                                intQDSIndexValue = intCount
                                If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intCount).Item("TimeShift")) Then
                                    intTimeShift = CType(objQDataSet.Tables("SysQueues").Rows(intCount).Item("TimeShift"), Integer)
                                Else
                                    intTimeShift = 0
                                End If
                                blnOpenConfirmation = False
                                If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intCount).Item("OpenConfirmationOnAutoLog")) Then
                                    blnOpenConfirmation = CType(objQDataSet.Tables("SysQueues").Rows(intCount).Item("OpenConfirmationOnAutoLog"), Boolean)
                                End If
                                Exit For
                            End If
                        End If
                    Next
                    If blnCallXMLOK = True Then
                        ' A DueDate equal to the default Date (year 1, midnight) means the XML
                        ' gave none. In that case one is computed from the XML queue and priority,
                        ' the row's time shift and the current time.
                        If objCallDetail.DueDate = New Date(1, 1, 1, 0, 0, 0, 0) Then
                            strDueDate = Get_DueDate(objCallDetail.QueueID, objCallDetail.PriorityID, intTimeShift, Now)
                            objCallDetail.DueDate = strDueDate
                        End If
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call XML contains invalid queue - call will be logged as email")
                    End If
                    If blnCallXMLOK Then
                        ' The True argument and objCallDetail hand the XML-built call to
                        ' Log_NewCall; the local queue, group, user and priority values are still
                        ' zero here. A result of -99 is treated as failure, and the message is
                        ' then logged as plain email.
                        intLogID = Log_NewCall(intCallID, intStartDetailID, intSiteID, intQueueID, intGroupID, intUserID, intCallKey1, intCallKey2, intCallKey3, intCallTypeID, intPriorityID, strDueDate, strReqEmail, strTo, strCc, strBcc, strSubject, strBCopyTo, strReqName, strReqCo, blnOpenConfirmation, intActionCount, True, objCallDetail)
                        If intLogID = -99 Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to log new call based on XML - call will be logged as email")
                            blnCallXMLOK = False
                        Else
                            blnVIS = True
                        End If
                    End If
                End If
            End If

            ' Reached when XML checking is off, no call XML was found, its queue was unknown, or
            ' logging it failed.
            If blnCallXMLOK = False Then

                'Prcess custom routing rules
                If blnApplyCustomRoutingRules Then
                    strMailTo = ""
                    ' strMailTo rebuilds the To list in the same "; " form as strTo, and this
                    ' string is what the routing rules are checked against.
                    For intCount = 0 To objMail.To.Count - 1 Step 1
                        If strMailTo <> "" Then
                            strMailTo = strMailTo & "; " & objMail.To(intCount).EmailAddress
                        Else
                            strMailTo = objMail.To(intCount).EmailAddress
                        End If
                    Next
                    blnSetQueueToChkCustomRule = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Routing Rules Processing:")
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message From: " & strReqEmail)
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message To: " & strMailTo)
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message Subject: " & strSubject)
                    ' On success, the code below relies on strCustomRouteName, the FromRoute
                    ' variables and blnSendEmail holding the matched route's values. The route's
                    ' queue must still exist in SysQueues. If it does not,
                    ' blnSetQueueToChkCustomRule stays False and normal queue mapping runs
                    ' instead.
                    If ApplyCustomRoutingRules(strReqEmail, strMailTo, strSubject, strCustomRouteName, intQueueIDFromRoute, intGroupIDFromRoute, intUserIDFromRoute, intKey1FromRoute, intKey2FromRoute, intKey3FromRoute, intCallTypeIDFromRoute, intPriorityIDFromRoute, blnSendEmail) Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Custom Call Route, " & strCustomRouteName & ", has passed all checks")
                        blnSetQueueToChkCustomRule = False
                        For intCount = 0 To objQDataSet.Tables("SysQueues").Rows.Count - 1
                            If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID")) Then
                                If CType(objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"), Integer) = intQueueIDFromRoute Then
                                    blnSetQueueToChkCustomRule = True
                                    intQDSIndexValue = intCount
                                    Exit For
                                End If
                            End If
                        Next
                        If blnSetQueueToChkCustomRule = False Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Custom Call Route defines invalid Queue - Call will be logged as normal.")
                        End If
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> No Rules Apply")
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Routing Rules Disabled")
                End If
                'Finished with applying custom routing rule

                If blnSetQueueToChkCustomRule = False Then
                    ' This loop has no Exit For, so one pass records the default, redirect and
                    ' POP3 mailbox queue rows. If a QueueID appears in more than one row, the last
                    ' such row wins.
                    intDefaultQDSIndexValue = -1
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determining The Default Queue DataSet Index Value And The Redirect Queue DataSet Index Value")
                    'Get default queue and redirect queue index values from dataset
                    For intCount = 0 To objQDataSet.Tables("SysQueues").Rows.Count - 1
                        If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID")) Then
                            If objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID") = intDefaultQueueID Then
                                intDefaultQDSIndexValue = intCount
                            End If
                            If objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID") = intRedirectQueue Then
                                intRedirQDSIndexValue = intCount
                            End If
                            If objQDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID") = intPOP3QueueID Then
                                intPOP3QDSIndexValue = intCount
                            End If
                        End If
                    Next
                    ' Recipients are searched in order: To, then Cc, then Bcc. The first address
                    ' that maps to a queue row stops the search, so a To match always beats a Cc
                    ' or Bcc match, and -1 means nothing matched.
                    intQDSIndexValue = -1

                    'Get first queue match from To,Cc and BCC addresses
                    For intCount = 0 To (objMail.To.Count - 1) Step 1
                        strQueueAddress = objMail.To.Item(intCount).EmailAddress
                        intQDSIndexValue = Get_QueueIDByAddress(objQDataSet, strQueueAddress)
                        If intQDSIndexValue <> -1 Then
                            Exit For
                        End If
                    Next

                    If intQDSIndexValue = -1 Then
                        For intCount = 0 To (objMail.CC.Count - 1) Step 1
                            strQueueAddress = objMail.CC.Item(intCount).EmailAddress
                            intQDSIndexValue = Get_QueueIDByAddress(objQDataSet, strQueueAddress)
                            If intQDSIndexValue <> -1 Then
                                Exit For
                            End If
                        Next
                    End If

                    If intQDSIndexValue = -1 Then
                        For intCount = 0 To (objMail.BCC.Count - 1) Step 1
                            strQueueAddress = objMail.BCC.Item(intCount).EmailAddress
                            intQDSIndexValue = Get_QueueIDByAddress(objQDataSet, strQueueAddress)
                            If intQDSIndexValue <> -1 Then
                                Exit For
                            End If
                        Next
                    End If

                    If Not intQDSIndexValue = -1 Then
                        ' strQueueAddress still holds the address that matched. If that address
                        ' maps to more than one queue, the choice is ambiguous, so the index is
                        ' cleared and the default queue is tried later.
                        If Get_CountQueueIDByAddress(objQDataSet, strQueueAddress) > 1 Then
                            intQDSIndexValue = -1
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> The Call destination address can be mapped to more than one queue. The Call will be logged with the default Queue.")
                        End If
                    End If

                    ' Overrides run in this order after matching. First, intApplyDefaultQueue = 1
                    ' clears any match. Next, a redirect with a found redirect row replaces it.
                    ' Otherwise, when neither applies, a configured POP3 mailbox queue replaces
                    ' it. Only if the index is still -1 afterwards is the default queue tried.
                    If intApplyDefaultQueue = 1 Then
                        intQDSIndexValue = -1
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> New Calls Will Be Mapped To Default Queue.")
                    End If

                    'If this is a redirection then map to the redirect queue
                    'else map to the default queue of the POP3 mailbox
                    If blnRedirectCall = True And Not intRedirQDSIndexValue = -1 Then
                        intQDSIndexValue = intRedirQDSIndexValue
                        ' Check_Subject runs before the subject is overwritten, so the new call
                        ' records the redirected call's number as its start detail. The subject is
                        ' then replaced with a fixed text.
                        intStartDetailID = Check_Subject(strSubject)
                        strSubject = "Redirect Call"
                    End If

                    ' The POP3 override needs intPOP3QueueID to be non-zero and its row to have
                    ' been found. It replaces any address match, so new calls from that mailbox go
                    ' to its queue whatever the recipients.
                    If Not intApplyDefaultQueue = 1 And blnRedirectCall = False Then
                        If intPOP3QueueID <> 0 Then
                            If intPOP3QDSIndexValue >= 0 Then
                                intQDSIndexValue = intPOP3QDSIndexValue
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Multi POP3 Enabled. New Calls Will Be Mapped To The Default Queue Of The POP3 Mailbox.")
                            End If
                        End If
                    End If

                    'Determine How To Log The Call
                    If intQDSIndexValue = -1 Then
                        'We didn't find a matching queue, so assign the call to default queue if we can
                        'If the default queue is not set, the call stays unassigned.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Unable To Map Email To Queue. Log The Call With The Default Queue If The Queue Is Enabled.")
                        If Not intDefaultQDSIndexValue = -1 Then
                            ' The default queue is used only when its QueueStatus is True.
                            ' Otherwise blnVIS stays False and no call is logged for this message.
                            If objQDataSet.Tables("SysQueues").Rows(intDefaultQDSIndexValue)("QueueStatus") = True Then
                                intQDSIndexValue = intDefaultQDSIndexValue
                                blnVIS = True
                            End If
                        End If
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> " & "Mapped Email To Queue - " & objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("QueueName"))
                        ' A matched but disabled queue does not fall back to the default queue.
                        ' The index is kept, but blnVIS stays False, so nothing is logged.
                        If objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("QueueStatus") = True Then
                            blnVIS = True
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue is enabled.")
                        End If
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call will be logged based on Custom Routing Rule, " & strCustomRouteName)
                    ' A call that passed a custom route is logged without checking its queue's
                    ' QueueStatus.
                    blnVIS = True
                End If

                'Matching queue found and enabled then
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine if an open confirmation email is to be sent to the requestor(s)")
                ' Open confirmation starts as off and is read from the chosen queue row only when
                ' a row was chosen. A null column leaves it off.
                blnOpenConfirmation = False
                ' With no queue found (-1) the call is not logged, and there is no queue row to read.
                If intQDSIndexValue <> -1 AndAlso Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("OpenConfirmationOnAutoLog")) Then
                    blnOpenConfirmation = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("OpenConfirmationOnAutoLog"), Boolean)
                End If
                ' For a routed call, the route's send-email flag replaces the queue's
                ' OpenConfirmationOnAutoLog setting.
                If blnSetQueueToChkCustomRule = True Then
                    blnOpenConfirmation = blnSendEmail
                End If
                If blnVIS = True Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Set the Queue ID and Priority ID")
                    ' Keys and call type are zeroed for queue-based logging; only a custom route
                    ' supplies non-zero values for them.
                    intCallKey1 = 0
                    intCallKey2 = 0
                    intCallKey3 = 0
                    intCallTypeID = 0
                    If blnSetQueueToChkCustomRule = False Then
                        ' On the queue path, the queue, starting priority, default group and
                        ' default user all come from the chosen row. A null group or user is
                        ' stored as 0.
                        intQueueID = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("QueueID"), Integer)
                        intPriorityID = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("PriorityStart"), Integer)
                        If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("DefaultGroupID")) Then
                            intGroupID = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("DefaultGroupID"), Integer)
                        Else
                            intGroupID = 0
                        End If
                        If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("DefaultUserID")) Then
                            intUserID = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("DefaultUserID"), Integer)
                        Else
                            intUserID = 0
                        End If
                    Else
                        intQueueID = intQueueIDFromRoute
                        intGroupID = intGroupIDFromRoute
                        intUserID = intUserIDFromRoute
                        intCallKey1 = intKey1FromRoute
                        intCallKey2 = intKey2FromRoute
                        intCallKey3 = intKey3FromRoute
                        intCallTypeID = intCallTypeIDFromRoute
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Custom Route Data: QueueID(" & intQueueID.ToString & "); GroupID(" & intGroupID.ToString & "); UserID(" & intUserID.ToString & "); Key1(" & intCallKey1.ToString & "); Key2(" & intCallKey2.ToString & "); Key3(" & intCallKey3.ToString & "); PriorityID(" & intPriorityID.ToString & "); CallTypeID(" & intCallTypeID.ToString & ")")
                        ' Route priorities outside 1 to 10 fall back to the queue's PriorityStart,
                        ' so 0 and 11 both use the queue default while 4 is kept. The route data
                        ' line logged above prints priority 0, because the priority is chosen
                        ' after it.
                        If intPriorityIDFromRoute <= 0 Or intPriorityIDFromRoute > 10 Then
                            intPriorityID = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("PriorityStart"), Integer)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Custom Call Route defines invalid or default Priority. Default Priority, " & intPriorityID.ToString & " will be applied.")
                        Else
                            intPriorityID = intPriorityIDFromRoute
                        End If
                    End If

                    ' The time shift comes from the chosen row, whether that row was chosen by a
                    ' route or by queue mapping. The due date is counted from the current time
                    ' using that shift.
                    If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("TimeShift")) Then
                        intTimeShift = CType(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("TimeShift"), Integer)
                    Else
                        intTimeShift = 0
                    End If
                    strDueDate = Get_DueDate(intQueueID, intPriorityID, intTimeShift, Now)

                    If Len(strReqName) > 100 Then
                        strReqName = Mid(strReqName, 1, 100)
                    End If

                    ' When embedded objects are enabled and Process_EmbeddedObjects returns text,
                    ' that text replaces the whole body built from the body parts.
                    If blnEmailEmbeddedObjects = True Then
                        'Process any embedded email objects - replace them with the correct images for display purposes.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking for embedded email objects")
                        strTempX = ""
                        strTempX = Process_EmbeddedObjects(intSiteID, intCallID, objMail)
                        If Not strTempX = "" Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Embedded email objects detected")
                            strBCopyTo = strTempX
                        End If
                    End If

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Log the call - Determine The Action Count")
                    ' This path passes an action count of 2 to Log_NewCall, while the XML path
                    ' passes intActionCount unchanged at 0.
                    intActionCount = 2
                    ' Unlike the XML call, this call passes False and the locally chosen queue,
                    ' group, user, keys and priority. The returned log id is what the attachments
                    ' are linked to below.
                    intLogID = Log_NewCall(intCallID, intStartDetailID, intSiteID, intQueueID, intGroupID, intUserID, intCallKey1, intCallKey2, intCallKey3, intCallTypeID, intPriorityID, strDueDate, strReqEmail, strTo, strCc, strBcc, strSubject, strBCopyTo, strReqName, strReqCo, blnOpenConfirmation, intActionCount, False, objCallDetail)

                End If
            End If

            ' blnVIS is set only on the paths that go on to call Log_NewCall. For an XML call, the
            ' site and queue come from the call details. intSiteID is not a local, so that
            ' assignment stays in effect after this message.
            If blnVIS = True Then
                If blnCallXMLOK = True Then
                    intSiteID = objCallDetail.SiteID
                    intQueueID = objCallDetail.QueueID
                End If
                'Process the attachments here
                Process_Attachments(objMail, intSiteID, intCallID, intLogID, strTempAttFolder)

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine the open confirmation template for the queue, provide the requestor with email confirmation")
                ' The open-confirmation template is chosen by queue, so intQueueID must already
                ' hold the logged call's queue at this point.
                oOpenConfirmation.QueueID = intQueueID
                oOpenConfirmation.SetOpenConfirmation()

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine the primary email address for the queue")
                ' On both the XML and mapping paths, intQDSIndexValue points at the logged queue's
                ' row, so the primary address is read from the correct row. A null value becomes
                ' an empty string.
                If Not IsDBNull(objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("PrimaryAddress")) Then
                    strPriAddress = objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("PrimaryAddress")
                Else
                    strPriAddress = ""
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Append the ticket number to the message")

                ' The subject gets the call tag appended. For example, template subject "Logged",
                ' prefix "[#", suffix "]" and call 42 give "Logged [#42]". An empty template
                ' subject leaves the subject empty, and the body is replaced by the template
                ' message.
                If Not oOpenConfirmation.Subject = "" Then
                    strSubject = oOpenConfirmation.Subject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strSubject = ""
                End If
                strBCopyTo = oOpenConfirmation.Message

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Append the queue signature to the message body")

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Parse the subject and body replacing tags with call properties")
                ' Tags in the subject and body are replaced with call properties only if the new
                ' call's details load. Otherwise the template text is stored as it is.
                If oMailUtil.GetCallDetails(intCallID) Then
                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                    strBCopyTo = oMailUtil.ParseMailText(strBCopyTo, intRegionID)
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Update the audit log - Open confirmation")
                ' Audit type 21 records the confirmation. The send type is 1 only when open
                ' confirmation is on and, for an XML call, OpenNotificationOnLog is also True; in
                ' every other case it is 0.
                intTypeID = 21
                strLogText = oGlobalSettings.SysLabels("SysLabel1") & " open confirmation"
                If blnOpenConfirmation = True Then
                    intSendType = 1
                    'Only reset intSendType when objCallDetail.OpenNotificationOnLog is false, thereby respecting the queue opennotificationon log setting when this is false. 
                    If blnCallXMLOK = True Then
                        If objCallDetail.OpenNotificationOnLog = False Then
                            intSendType = 0
                        End If
                    End If
                Else
                    intSendType = 0
                End If
                'Set new call notify as true here.
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intTypeID, 1, strLogText, "", "", "", "", strSubject, strBCopyTo, "", 0, 0, intSendType, 1)
            End If

            objCallDetail = Nothing
        Else

            ' On the existing-call path, an undeliverable message gets send type 0 and any other
            ' message gets 1. Both update audit entries below pass this value on.
            If blnUndeliverable = True Then
                intSendType = 0
            Else
                intSendType = 1
            End If
            ' This is the plain update path, taken whenever no action tag was both valid for this
            ' call and loaded twice.
            If blnExistingActionCall = False Then
                'Message is applied to an existing call, so change the ticket number to the existing ticket number
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Existing Call: " & intCallID.ToString)

                'Strips out any null characters
                strBCopyTo = Utils.RemoveNulls(strBCopyTo)

                If blnEmailEmbeddedObjects = True Then
                    'Process any embedded email objects - replace them with the correct images for display purposes.
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking for embedded email objects")
                    strTempX = ""
                    strTempX = Process_EmbeddedObjects(intSiteID, intCallID, objMail)
                    If Not strTempX = "" Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Embedded email objects detected")
                        strBCopyTo = strTempX
                    End If
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Update the audit log - Email update from requestor")
                intTypeID = 19
                strLogText = "Email update"
                ' Audit type 19 stores the sender, recipients, subject and cleaned body. Its
                ' returned log id links the attachments processed next.
                intLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intTypeID, 1, strLogText, strReqEmail, strTo, strCc, strBcc, strSubject, strBCopyTo, "", 0, 0, intSendType, 1)
                Process_Attachments(objMail, intSiteID, intCallID, intLogID, strTempAttFolder)

                ' The status comes from the call loaded during tag checking. Closed (3) reopens
                ' only when blnReOpenClosed is set. Any status above 3 always reopens, and
                ' anything below 3 is left as it is.
                intCallStatusID = oCallDetails.CallStatusID

                'Determine The Call Status Change
                blnVIS = False
                If intCallStatusID = 3 Then 'Closed
                    If blnReOpenClosed = True Then 'Set by Global Settings
                        blnVIS = True
                    End If
                ElseIf intCallStatusID > 3 Then 'Means Status ID is 4 (Resolved) 5 (Stalled) or 6 (Awaiting End User Response)
                    blnVIS = True
                End If

                ' For a stalled call, ReCalcDueDateFromStalledDate supplies a new due date;
                ' Nothing means no change. A returned date is saved and recorded as audit type 5.
                If intCallStatusID = 5 Then 'Stalled
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Status of Call is currently Stalled - About to recalculate Due Date")
                    'Determine if this call needs to have the Due Date recalculated.
                    'Yes = Recalc Due Date and update Call and Audit Log with this change.
                    dtPreviousDueDate = ReCalcDueDateFromStalledDate(intCallID, oCallDetails.DueDate)
                    If Not dtPreviousDueDate = Nothing Then
                        UpdateCallDueDate(intCallID, intSiteID, dtPreviousDueDate)
                        strLogText = "Due Date updated from " & oCallDetails.DueDate.ToString & " to " & dtPreviousDueDate.ToString
                        'Create audit log entry to indicate that the due date has been changed on Call retrieval.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Update the audit log for Stalled Call - Due Date Change")
                        oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 5, 1, strLogText, "", "", "", "", "", "", "", 0, 0, 1, 1)
                    End If
                ElseIf blnUpdateDueDateOnEmailUpdate = True And Not intCallStatusID = 3 Then
                    'Only update the due date when the global setting to do so is enabled
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking for Due Date Change due to Global Setting - UpdateDueDateOnEmailUpdate")
                    ' Other non-closed calls get a due date recomputed from now when
                    ' blnUpdateDueDateOnEmailUpdate is on. The time shift passed is 0, not the
                    ' queue's TimeShift. The date is saved, and a type 5 audit entry written, only
                    ' if it differs from the current due date.
                    strDueDate = Get_DueDate(oCallDetails.QueueID, oCallDetails.PriorityID, 0, Now)
                    If oCallDetails.DueDate <> strDueDate Then
                        strLogText = "The Due Date has been updated from " & oCallDetails.DueDate.ToString & " to " & strDueDate.ToString & " due to Email Update Received"
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Update Call Due Date")
                        UpdateCallDueDate(intCallID, intSiteID, strDueDate)
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Update the audit log - Due Date Change")
                        oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 5, 1, strLogText, "", "", "", "", "", "", "", 0, 0, 1, 1)
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Updated the audit log - Due Date Change")
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Existing Call - Email Update did not trigger Due Date Change")
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Not Checking for Due Date Change due to Global Setting - UpdateDueDateOnEmailUpdate")
                End If

                ' Reopening sets status 7 and writes a type 17 audit entry. The entry's text
                ' begins with the status name loaded with the call.
                If blnVIS = True Then
                    'If the status changes then update the audit log
                    Update_CallStatus(intCallID, intSiteID, 7) 'Re-Opened
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Updated the Call Status to Re-Opened")
                    strLogText = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & oCallDetails.CallStatus & " to " & Get_CallStatus(2) & " Due to Email Update Received"
                    intTypeID = 17
                    intLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intTypeID, 1, strLogText, "", "", "", "", "", "", "", 0, 0, 1, 1)
                End If
            Else
                'Message is applied to an existing call, and is a call action email so change the ticket number to
                'the existing ticket number and audit log
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> " & "Call Action Update for existing call: " & "Ticket # " & intCallID.ToString & " Action # " & intActionID.ToString & " in Queue " & objQDataSet.Tables("SysQueues").Rows(intQDSIndexValue)("QueueName"))

                'Strips out any null characters
                strBCopyTo = Utils.RemoveNulls(strBCopyTo)

                ' The action update uses audit type 76 and passes intActionID, so the entry
                ' belongs to the action as well as the call.
                intTypeID = 76
                strLogText = "Action Email Update"
                intLogID = oActionDetails.Update_AuditLog(intCallID, intActionID, intSiteID, intTypeID, 1, strLogText, strReqEmail, strTo, strCc, strBcc, strSubject, strBCopyTo, "", 0, 0, intSendType, 1)

                'Process any call xml as part of the email.
                If Process_CallActionXML(strBCopyTo, oCallActionDetails1) Then
                    ' When call-action XML in the body has edited oCallActionDetails1, the changes
                    ' are saved. GenerateAuditLogs then compares oCallActionDetails2, the copy
                    ' loaded before the edit, with the edited copy.
                    If oCallActionDetails1.SetCallActionDetails Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Updated Call Action Details")
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to update Call Action Details")
                    End If
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Action Email Update Resulted In Changes To Action Details - Now Generating Appropriate Audit Logs")
                    oCallActionDetails1.GenerateAuditLogs(oCallActionDetails2, oCallActionDetails1, oActionDetails, oGlobalSettings)
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Invalid XML Or Nothing To Process For Call Action Update")
                End If
            End If
        End If

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Finished processing standard mail")

    End Sub

#End Region

End Class
