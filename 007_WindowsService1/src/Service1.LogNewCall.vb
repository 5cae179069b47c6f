' Creates a new call record from an incoming message, or from a CallDetails object the caller has
' already filled, and then writes an audit entry for it. Contact and domain lookup queries are
' built from the sender address, and the call type and queue names are read from the cached
' datasets. Unless the caller supplied the object, a contact lookup and then a domain lookup fill
' in requester details before every CallDetails field is set. The call is saved through
' SetCallDetails, and only on success is an HTML summary built and passed with the original
' message fields to oActionDetails.Update_AuditLog. It relies on class-level state that must be
' set before the call: the lookup DSN, the query templates, oGlobalSettings, objCTDataSet,
' objQDataSet, strConnect and the debug log file name.
Imports System.configuration
Imports System.data.sqlclient
Imports System.Net
Imports System.ServiceProcess
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Logging

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
#Region " Component Designer generated code "

#End Region

    ''' <summary>
    ''' Returns the result of Update_AuditLog when the save succeeds, or -99 when SetCallDetails
    ''' returns False. When blnLogByObject is True, intCallTypeID and intQueueID are replaced by the
    ''' object's values. Most of the other call parameters are then ignored, but intCallID,
    ''' intSiteID and the message fields still go to the audit log. oNewCallDetails must be a live
    ''' instance in both modes, because its properties are written either way.
    ''' </summary>
    Public Function Log_NewCall(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal intCallTypeID As Integer, ByVal intPriorityID As Integer, ByVal datDueDate As Date, ByVal strFrom As String, ByVal strTo As String, ByVal strCc As String, ByVal strBcc As String, ByVal strSubject As String, ByVal strBody As String, ByVal strFirstName As String, ByVal strLastName As String, ByVal blnOpenConfirmation As Boolean, ByVal intReceivedBy As Integer, ByVal blnLogByObject As Boolean, ByVal oNewCallDetails As CallDetails) As Integer

        WriteToLogFile(strDebugLogFileName, Now & ">> Logging a new call with BelroLor")
        Dim intReplication As Integer
        Dim oContactLookup As ContactLookup
        Dim strVerificationID As String
        Dim strQueueName As String
        Dim strCallTypeName As String
        Dim intreturnvalue As Integer
        Dim strUserDomain As String
        Dim intCharPos As Integer

        ' Stays empty until the audit summary is built, and it is only built after a successful
        ' save.
        strVerificationID = String.Empty

        strQueueName = ""
        strCallTypeName = ""

        'Check contacts if intcontactlookup
        oContactLookup = New ContactLookup

        ' The lookup object gets its copies of the configured query templates here; the
        ' substitutions below change only these copies, never the class fields.
        oContactLookup.ConnectionString = strContactLookupDSN
        oContactLookup.ContactLookupQuery = strContactLookupQuery
        oContactLookup.DomainLookupQuery = strDomainLookupQuery
        ' Single quotes in the sender are doubled before the text goes into the SQL template.
        ' Every "[EMAIL]" marker is replaced, matched without regard to case (start 1, count -1,
        ' text compare).
        oContactLookup.ContactLookupQuery = Replace(oContactLookup.ContactLookupQuery, "[EMAIL]", Replace(strFrom, "'", "''"), 1, -1, CompareMethod.Text)
        strUserDomain = ""
        intCharPos = 0
        ' InStr returns 0 when the sender has no "@", which leaves the domain empty.
        intCharPos = InStr(strFrom, "@", CompareMethod.Text)
        If intCharPos <> 0 Then
            ' The substring starts at the "@" itself, so the domain keeps that character. For a
            ' sender of length 14 with "@" at position 3, Mid$ takes 12 characters starting at
            ' position 3.
            strUserDomain = Mid$(strFrom, intCharPos, Len(strFrom) - intCharPos + 1).Trim
        End If

        ' Blanking the query here is what later skips the domain lookup for senders without an
        ' "@".
        If strUserDomain = "" Then
            oContactLookup.DomainLookupQuery = ""
        Else
            oContactLookup.DomainLookupQuery = Replace(oContactLookup.DomainLookupQuery, "[DOMAIN]", Replace(strUserDomain, "'", "''"), 1, -1, CompareMethod.Text)
        End If

        ' A zero call type falls back to the global default. In object mode the next block
        ' overwrites it with the object's value anyway.
        If intCallTypeID = 0 Then intCallTypeID = oGlobalSettings.DefaultCallTypeForEmail

        If blnLogByObject = True Then
            intCallTypeID = oNewCallDetails.CallTypeID
            intQueueID = oNewCallDetails.QueueID
        End If

        strCallTypeName = ""
        Dim y14 As Integer
        ' This is a linear scan of the cached CallType table and stops at the first matching ID. A
        ' null title, or no match at all, leaves the name empty, and the empty name then appears
        ' in the audit summary.
        For y14 = 0 To objCTDataSet.Tables("CallType").Rows.Count - 1
            If objCTDataSet.Tables("CallType").Rows(y14)("CallTypeID") = intCallTypeID Then
                If IsDBNull(objCTDataSet.Tables("CallType").Rows(y14)("CallTypeTitle")) = True Then
                    Exit For
                Else
                    strCallTypeName = CStr(objCTDataSet.Tables("CallType").Rows(y14)("CallTypeTitle"))
                    Exit For
                End If
            End If
        Next y14

        strQueueName = ""
        Dim y20 As Integer
        ' This scan works the same way on the cached SysQueues table to get the queue name for the
        ' summary.
        For y20 = 0 To objQDataSet.Tables("SysQueues").Rows.Count - 1
            If objQDataSet.Tables("SysQueues").Rows(y20)("QueueID") = intQueueID Then
                If IsDBNull(objQDataSet.Tables("SysQueues").Rows(y20)("QueueName")) = True Then
                    Exit For
                Else
                    strQueueName = CStr(objQDataSet.Tables("SysQueues").Rows(y20)("QueueName"))
                    Exit For
                End If
            End If
        Next y20

        ' Message mode: requester details are resolved and every CallDetails field is filled from
        ' the parameters. Object mode (the Else branch) only stamps times, replication and the
        ' lock flag.
        If blnLogByObject = False Then
            ' The truncated subject is also what goes to Update_AuditLog later, not only the
            ' call's Problem field.
            If strSubject.Length > 250 Then strSubject = Mid$(strSubject, 1, 250)

            ' Names from the message are preset so they are still there when contact lookup is
            ' disabled or finds nothing.
            oContactLookup.CField2 = strFirstName
            oContactLookup.CField3 = strLastName

            If blnContactLookup = True Then
                WriteToLogFile(strDebugLogFileName, Now & ">> Contact Lookup Enabled")
                WriteToLogFile(strDebugLogFileName, Now & ">> Contact Lookup Query: " & oContactLookup.ContactLookupQuery)

                ' Contact details are applied only when the lookup succeeds and returns exactly
                ' one record. Because And is used rather than AndAlso, NumRecords is read even
                ' when LookupContact returns False.
                If oContactLookup.LookupContact() = True And oContactLookup.NumRecords = 1 Then
                    WriteToLogFile(strDebugLogFileName, Now & ">> Contact Detected")

                    ' The returned fields are cut to fixed maximum lengths (250, 100 or 200
                    ' characters) before they are copied into the call.
                    If oContactLookup.CField1.Length > 250 Then oContactLookup.CField1 = Mid$(oContactLookup.CField1, 1, 250)
                    If oContactLookup.CField2.Length > 100 Then oContactLookup.CField2 = Mid$(oContactLookup.CField2, 1, 100)
                    If oContactLookup.CField3.Length > 100 Then oContactLookup.CField3 = Mid$(oContactLookup.CField3, 1, 100)
                    If oContactLookup.CField4.Length > 100 Then oContactLookup.CField4 = Mid$(oContactLookup.CField4, 1, 100)
                    If oContactLookup.CField5.Length > 200 Then oContactLookup.CField5 = Mid$(oContactLookup.CField5, 1, 200)
                    If oContactLookup.CField6.Length > 200 Then oContactLookup.CField6 = Mid$(oContactLookup.CField6, 1, 200)
                    If oContactLookup.CField7.Length > 200 Then oContactLookup.CField7 = Mid$(oContactLookup.CField7, 1, 200)
                    If oContactLookup.CField8.Length > 200 Then oContactLookup.CField8 = Mid$(oContactLookup.CField8, 1, 200)
                    If oContactLookup.CField9.Length > 200 Then oContactLookup.CField9 = Mid$(oContactLookup.CField9, 1, 200)
                    ' Over-long GUIDs are blanked rather than truncated, so a cut-off identifier
                    ' is never stored.
                    If oContactLookup.CompanyIDGUID.Length > 100 Then oContactLookup.CompanyIDGUID = ""
                    If oContactLookup.ContactIDGUID.Length > 100 Then oContactLookup.ContactIDGUID = ""
                Else
                    ' When the lookup is ambiguous, all contact fields are cleared except the
                    ' names from the message. Control then falls through to the domain lookup
                    ' below.
                    If oContactLookup.NumRecords > 1 Then
                        WriteToLogFile(strDebugLogFileName, Now & ">> Contact Lookup Returned Multiple Records - Contact Details Will Not Be Applied")

                        oContactLookup.CField1 = ""
                        oContactLookup.CField2 = strFirstName
                        oContactLookup.CField3 = strLastName
                        oContactLookup.CField4 = ""
                        oContactLookup.CField5 = ""
                        oContactLookup.CField6 = ""
                        oContactLookup.CField7 = ""
                        oContactLookup.CField8 = ""
                        oContactLookup.CField9 = ""
                        oContactLookup.CompanyIDGUID = ""
                        oContactLookup.ContactIDGUID = ""
                    ElseIf oContactLookup.ErrorMsg <> "" Then
                        WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Find Contact: " & oContactLookup.ErrorMsg)
                    Else
                        WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Find Contact.")
                    End If

                    'Try to get the company from the domain
                    If oContactLookup.DomainLookupQuery <> "" Then
                        ' This is reached only when the contact lookup did not give a single match
                        ' and the sender had an "@", because an empty domain query skips the
                        ' block.
                        WriteToLogFile(strDebugLogFileName, Now & ">> Domain Lookup To Determine Company")

                        If oContactLookup.LookupDomain = True Then
                            WriteToLogFile(strDebugLogFileName, Now & ">> Domain Detected")

                            ' A domain match supplies only company data (CField1 and
                            ' CompanyIDGUID). The names are reset to the ones from the message.
                            If oContactLookup.CField1.Length > 250 Then oContactLookup.CField1 = Mid$(oContactLookup.CField1, 1, 250)
                            oContactLookup.CField2 = strFirstName
                            oContactLookup.CField3 = strLastName
                            If oContactLookup.CompanyIDGUID.Length > 100 Then oContactLookup.CompanyIDGUID = ""
                        ElseIf oContactLookup.NumRecords > 1 Then
                            WriteToLogFile(strDebugLogFileName, Now & ">> Domain Lookup Returned Multiple Records - Domain Details Will Not Be Applied")

                            oContactLookup.CField1 = ""
                            oContactLookup.CField2 = strFirstName
                            oContactLookup.CField3 = strLastName
                            oContactLookup.CField4 = ""
                            oContactLookup.CField5 = ""
                            oContactLookup.CField6 = ""
                            oContactLookup.CField7 = ""
                            oContactLookup.CField8 = ""
                            oContactLookup.CField9 = ""
                            oContactLookup.CompanyIDGUID = ""
                            oContactLookup.ContactIDGUID = ""
                        ElseIf oContactLookup.ErrorMsg <> "" Then
                            WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Find Domain: " & oContactLookup.ErrorMsg)
                        Else
                            WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Find Domain.")
                        End If
                    End If
                End If

                ' If any path left a name empty, the names from the message are used again.
                If oContactLookup.CField2 = "" Then oContactLookup.CField2 = strFirstName
                If oContactLookup.CField3 = "" Then oContactLookup.CField3 = strLastName
            End If

            'call time
            intReplication = 2 ^ intSiteID
            'remove null
            strBody = Utils.RemoveNulls(strBody)
            ' By this point the body has passed through Utils.RemoveNulls. intReplication holds 2
            ' raised to the site ID, so site 3 gives 8.
            oNewCallDetails.CallID = intCallID
            oNewCallDetails.CallPID = intCallPID
            oNewCallDetails.SiteID = intSiteID
            ' HDUserID, CallStatusID and SolutionTypeID are fixed constants in message mode,
            ' whatever the input.
            oNewCallDetails.HDUserID = 1
            oNewCallDetails.DateEntered = Now
            oNewCallDetails.LastUpdated = Now
            oNewCallDetails.ElapsedTime = 0
            oNewCallDetails.CallTypeID = intCallTypeID
            oNewCallDetails.ReceivedByID = intReceivedBy
            oNewCallDetails.CallStatusID = 1
            oNewCallDetails.Problem = strSubject
            oNewCallDetails.Description = strBody
            oNewCallDetails.SolutionTypeID = 1
            oNewCallDetails.Solution = ""
            oNewCallDetails.PriorityID = intPriorityID
            oNewCallDetails.Key1 = intKey1
            oNewCallDetails.Key2 = intKey2
            oNewCallDetails.Key3 = intKey3
            oNewCallDetails.DueDate = datDueDate
            oNewCallDetails.QueueID = intQueueID
            oNewCallDetails.SkillGroupID = intSkillGroupID
            oNewCallDetails.UserID = intUserID
            ' Lookup fields map as follows: CField1 is the company, CField2 and CField3 are the
            ' first and last names, CField4 is the phone, and CField5 to CField9 are division,
            ' department, location, computer and username.
            oNewCallDetails.CompanyName = oContactLookup.CField1
            oNewCallDetails.CompanyID = 0
            oNewCallDetails.ContactID = 0
            oNewCallDetails.CompanyIDGUID = oContactLookup.CompanyIDGUID
            oNewCallDetails.ContactIDGUID = oContactLookup.ContactIDGUID
            oNewCallDetails.FirstName = oContactLookup.CField2
            oNewCallDetails.LastName = oContactLookup.CField3
            oNewCallDetails.Email = strFrom
            oNewCallDetails.Username = ""
            oNewCallDetails.Phone = oContactLookup.CField4
            oNewCallDetails.Division = oContactLookup.CField5
            oNewCallDetails.Department = oContactLookup.CField6
            oNewCallDetails.Location = oContactLookup.CField7
            oNewCallDetails.Computer = oContactLookup.CField8
            ' This assignment replaces the empty Username set a few lines earlier, so the final
            ' value is CField9.
            oNewCallDetails.Username = oContactLookup.CField9
            ' Every secondary requestor field starts blank for calls created in message mode.
            oNewCallDetails.ReqCompanyName = ""
            oNewCallDetails.ReqCompanyID = 0
            oNewCallDetails.ReqContactID = 0
            oNewCallDetails.ReqCompanyIDGUID = ""
            oNewCallDetails.ReqContactIDGUID = ""
            oNewCallDetails.ReqFirstName = ""
            oNewCallDetails.ReqLastName = ""
            oNewCallDetails.ReqEmail = ""
            oNewCallDetails.ReqUsername = ""
            oNewCallDetails.ReqPhone = ""
            oNewCallDetails.ReqDivision = ""
            oNewCallDetails.ReqDepartment = ""
            oNewCallDetails.ReqLocation = ""
            oNewCallDetails.ReqComputer = ""
            oNewCallDetails.ReqUsername = ""
            oNewCallDetails.Notification = 1
            oNewCallDetails.EmailNotification = False
            ' The open-on-log notification flag mirrors blnOpenConfirmation. The close flags are
            ' always False here.
            If blnOpenConfirmation = True Then
                oNewCallDetails.OpenNotificationOnLog = True
            Else
                oNewCallDetails.OpenNotificationOnLog = False
            End If
            oNewCallDetails.CloseNotificationOnLog = False
            oNewCallDetails.ClosedOnCall = False
            oNewCallDetails.SysReplication = intReplication
            oNewCallDetails.CallLocked = 0
        Else
            'call time
            intReplication = 2 ^ oNewCallDetails.SiteID
            ' Object mode keeps all of the caller's fields. Replication is worked out from the
            ' object's SiteID, while the audit log below still receives the intSiteID parameter.
            oNewCallDetails.DateEntered = Now
            oNewCallDetails.LastUpdated = Now
            oNewCallDetails.SysReplication = intReplication
            oNewCallDetails.CallLocked = 0
        End If

        ' The connection string is set just before the save, so it applies in both modes.
        oNewCallDetails.ConnectionString = strConnect
        WriteToLogFile(strDebugLogFileName, Now & ">> Inserting new call into database")

        ' The audit entry is written only when SetCallDetails returns True. The summary reads the
        ' object's properties after that call returns.
        If oNewCallDetails.SetCallDetails = True Then
            WriteToLogFile(strDebugLogFileName, Now & ">> Creating an Audit Log Entry")

            Dim strEstSolDate As String

            strEstSolDate = ""

            ' DateTime.MinValue is treated as "no estimated solution date", and then the field is
            ' left empty.
            If oNewCallDetails.EstSolDate <> System.DateTime.MinValue Then
                ' Dates use a day-first, 24-hour format.
                strEstSolDate = Format(oNewCallDetails.EstSolDate, "dd/MM/yyyy HH:mm:ss")
            End If

            ' The summary is an HTML fragment with lines separated by "<br>". Free-text values
            ' pass through WebUtility.HtmlEncode. Numeric IDs, formatted dates and the SysLabels
            ' captions are added as they are. The call type and queue names come from the cached
            ' scans above, not from the object.
            strVerificationID = "" & _
            oGlobalSettings.SysLabels("SysLabel2") & ": " & oNewCallDetails.CallID.ToString & "<br>" & _
            "Logged By: " & "System Administrator" & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel3") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Problem) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel4") & ": " & WebUtility.HtmlEncode(strCallTypeName) & "<br>" & _
            "Received By: Email<br>" & _
            oGlobalSettings.SysLabels("SysLabel5") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Description) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel6") & ": " & "Not Resolved" & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel7") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Solution) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel8") & ": " & WebUtility.HtmlEncode(strQueueName) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel9") & ": " & WebUtility.HtmlEncode(oNewCallDetails.SkillGroupName) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel10") & ": " & WebUtility.HtmlEncode(oNewCallDetails.UserFullName) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel11") & ": " & oNewCallDetails.PriorityID.ToString & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel12") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key1Text) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel13") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key2Text) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel14") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key3Text) & "<br>" & _
            "Due Date: " & Format(oNewCallDetails.DueDate, "dd/MM/yyyy HH:mm:ss") & "<br>" & _
            "Est Soln Date: " & strEstSolDate & "<br>" & _
            "Primary Requestor " & "<br>" & _
            "Company: " & WebUtility.HtmlEncode(oNewCallDetails.CompanyName) & "<br>" & _
            "First Name: " & WebUtility.HtmlEncode(oNewCallDetails.FirstName) & "<br>" & _
            "Last Name: " & WebUtility.HtmlEncode(oNewCallDetails.LastName) & "<br>" & _
            "Email: " & WebUtility.HtmlEncode(oNewCallDetails.Email) & "<br>" & _
            "Phone: " & WebUtility.HtmlEncode(oNewCallDetails.Phone) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel15") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Division) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel16") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Department) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel17") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Location) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel18") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Computer) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel19") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Username) & "<br>" & _
            "Secondary Requestor " & "<br>" & _
            "Company: " & WebUtility.HtmlEncode(oNewCallDetails.ReqCompanyName) & "<br>" & _
            "First Name: " & WebUtility.HtmlEncode(oNewCallDetails.ReqFirstName) & "<br>" & _
            "Last Name: " & WebUtility.HtmlEncode(oNewCallDetails.ReqLastName) & "<br>" & _
            "Email: " & WebUtility.HtmlEncode(oNewCallDetails.ReqEmail) & "<br>" & _
            "Phone: " & WebUtility.HtmlEncode(oNewCallDetails.ReqPhone) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel15") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqDivision) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel16") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqDepartment) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel17") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqLocation) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel18") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqComputer) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel19") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqUsername) & "<br>"

            ' The original message fields go to the audit log with strSubject in its truncated
            ' form. This call's return value becomes the method's result.
            intreturnvalue = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, 1, strVerificationID, strFrom, strTo, strCc, strBcc, strSubject, strBody, "", 0, 0, 1, 1)
            WriteToLogFile(strDebugLogFileName, Now & ">> Finished logging a new call")
        Else
            WriteToLogFile(strDebugLogFileName, Now & ">> Failed to log new call")
            ' -99 marks a failed save, and no audit entry is written in that case.
            intreturnvalue = -99
        End If
        ' The lookup object is released before returning, whichever branch ran.
        oContactLookup = Nothing

        Return intreturnvalue
    End Function
End Class
