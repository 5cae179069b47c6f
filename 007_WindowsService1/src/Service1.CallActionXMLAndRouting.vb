' Takes apart incoming mail for the service: it reads an ActionUpdate block from a message body
' into call action details, stores inline HTML objects as attachment rows and rewrites their
' links, moves a due date on by the time a call sat stalled, and matches recipient addresses and
' database routing rules to choose where a message goes. Embedded objects flow
' Process_EmbeddedObjects to ExtractEmbeddedObjects to Add_EmbeddedAttachment, and routing flows
' ApplyCustomRoutingRules to RoutingRuleConditionStatus and then RoutingRuleRoute. The methods
' share class-level state: strConnect, strDebugLogFileName, strSQL, blnAppendAction, intRegionID
' and oActionDetails. Several methods log errors to the debug file and return a default value
' instead of throwing.
Imports System.ServiceProcess
Imports System.Math
Imports System.Xml
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.SendCommunication
Imports Parse.Net.Parse.Net
Imports POP3.Net.POP3
Imports Quiksoft.EasyMail.SSL
Imports Quiksoft.EasyMail.POP3
Imports Quiksoft.EasyMail.Parse
Imports System.IO


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Call Update Functions"

    ''' <summary>
    ''' Finds the {ActionUpdate}...{/ActionUpdate} block in the body, turns it into XML and copies
    ''' any StatusID, PercentComplete, RiskID, Notes and Resolution values it holds onto the ByRef
    ''' details object. It returns False when there is no block or the block fails to parse, and in
    ''' that case the details object is left unchanged.
    ''' </summary>
    Public Function Process_CallActionXML(ByVal strBody As String, ByRef oCallActionDetails1 As AlreRen.belroLor.Library.CallActionDetails) As Boolean
        Dim blnValueFound As Boolean = True
        Dim intStatusID, intPercComplete, intRiskID As Integer
        Dim intStartTagIndex, intStopTagIndex As Integer
        Dim strNotes As String = ""
        Dim strResolution As String = ""
        Dim strCallActionXML As String = ""
        Dim objXMLDoc As New XmlDocument
        Dim objDateTools As New DateFormatTools

        ' -99 marks "not supplied", so a numeric field is written to the details object only when
        ' the XML held a value for it.
        intStatusID = -99
        intPercComplete = -99
        intRiskID = -99
        strNotes = ""
        strResolution = ""
        ' The class-level region setting controls how the timestamps are formatted when notes or a
        ' resolution are prepended in append mode.
        objDateTools.Region = intRegionID

        Try
            ' InStr is 1-based and returns 0 when the tag is absent, and CompareMethod.Text makes
            ' the tag match case-insensitive.
            intStartTagIndex = InStr(strBody, "{ActionUpdate}", CompareMethod.Text)
            intStopTagIndex = InStr(strBody, "{/ActionUpdate}", CompareMethod.Text)

            strCallActionXML = ""
            If intStartTagIndex <> 0 And intStopTagIndex <> 0 Then
                ' The length adds the 15 characters of "{/ActionUpdate}" so that the closing tag
                ' is kept. For example, a start of 10 and a stop of 40 give Mid(body, 10, 45),
                ' which ends at position 54, the last brace. A stop before the start gives a
                ' negative length, Mid throws, and the outer Catch returns False.
                strCallActionXML = Mid(strBody, intStartTagIndex, ((intStopTagIndex + 15) - intStartTagIndex))
            End If

            ' If either tag is missing the string stays empty and the method reports that nothing
            ' was found.
            If strCallActionXML <> "" Then
                'Convert braces back to xml tags
                strCallActionXML = Replace(strCallActionXML, "{", "<")
                strCallActionXML = Replace(strCallActionXML, "}", ">")

                'Load XML document
                objXMLDoc.XmlResolver = Nothing
                ' Malformed XML throws here, and the outer Catch logs it and returns False.
                objXMLDoc.LoadXml(strCallActionXML)

                Try
                    ' A missing element makes Item(0) return Nothing, so InnerText throws and the
                    ' field falls back to -99. Non-numeric text also leaves -99. CInt rounds a
                    ' decimal such as "12.6" to 13, and a value outside Integer range throws and
                    ' resets to -99.
                    If IsNumeric(objXMLDoc.GetElementsByTagName("StatusID").Item(0).InnerText) Then
                        intStatusID = CInt(objXMLDoc.GetElementsByTagName("StatusID").Item(0).InnerText)
                    End If
                Catch ex As Exception
                    intStatusID = -99
                End Try
                Try
                    If IsNumeric(objXMLDoc.GetElementsByTagName("PercentComplete").Item(0).InnerText) Then
                        intPercComplete = CInt(objXMLDoc.GetElementsByTagName("PercentComplete").Item(0).InnerText)
                    End If
                Catch ex As Exception
                    intPercComplete = -99
                End Try
                Try
                    If IsNumeric(objXMLDoc.GetElementsByTagName("RiskID").Item(0).InnerText) Then
                        intRiskID = CInt(objXMLDoc.GetElementsByTagName("RiskID").Item(0).InnerText)
                    End If
                Catch ex As Exception
                    intRiskID = -99
                End Try
                ' A missing Notes element leaves the notes empty, which later means the existing
                ' notes are kept.
                Try
                    strNotes = objXMLDoc.GetElementsByTagName("Notes").Item(0).InnerText
                Catch ex As Exception
                    strNotes = ""
                End Try
                Try
                    strResolution = objXMLDoc.GetElementsByTagName("Resolution").Item(0).InnerText
                Catch ex As Exception
                    strResolution = ""
                End Try
            Else
                blnValueFound = False
            End If
        Catch ex As Exception
            blnValueFound = False
            Dim strDebugString As String = strDebugLogFileName
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugString, Now() & ">> Error Processing Call Action XML: " & ex.Source & " - " & ex.Message)
        End Try

        ' Only the fields that were present are written, so the update can carry any subset of the
        ' five values.
        If blnValueFound = True Then
            If intStatusID <> -99 Then oCallActionDetails1.ActionStatusID = intStatusID
            If intPercComplete <> -99 Then oCallActionDetails1.PercentComplete = intPercComplete
            If intRiskID <> -99 Then oCallActionDetails1.RiskID = intRiskID
            If strNotes <> "" Then
                ' In append mode the existing notes "old" become "<formatted now>: new", a blank
                ' line, then "old", so the newest entry sits first. Otherwise the new text
                ' replaces the old.
                If blnAppendAction = True Then
                    oCallActionDetails1.Notes = objDateTools.DisplayFormat(Now()) & ": " & strNotes & vbNewLine & vbNewLine & oCallActionDetails1.Notes
                Else
                    oCallActionDetails1.Notes = strNotes
                End If
            End If
            If strResolution <> "" Then
                If blnAppendAction = True Then
                    ' In append mode the new resolution goes on top with a timestamp, above the
                    ' existing resolution.
                    oCallActionDetails1.Resolution = objDateTools.DisplayFormat(Now()) & ": " & strResolution & vbNewLine & vbNewLine & oCallActionDetails1.Resolution
                Else
                    oCallActionDetails1.Resolution = strResolution
                End If
            End If
        End If
        Return blnValueFound

    End Function
#End Region

#Region "Embedded Object Functions"

    ''' <summary>
    ''' Builds an HTML body whose inline object links point at stored attachment rows. It saves each
    ''' inline stream through ExtractEmbeddedObjects and then rewrites the links to carry the site,
    ''' action count and sequence number. It returns an empty string when the message has no HTML
    ''' part, holds no inline objects, or hits any error.
    ''' </summary>
    Public Function Process_EmbeddedObjects(ByVal intSiteID As Integer, ByVal intCallID As Integer, ByVal msg As Quiksoft.EasyMail.Parse.EmailMessage) As String
        Dim strBodyHTML As String = ""
        Dim intActionCount As Integer = 0

        Try
            ' Messages with no HTML body part skip all work and return "".
            If Not msg.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.HTML) Is Nothing Then
                Dim streams As HTMLStreamView
                Dim strUrlPrefix As String = ""
                ' The view replaces each inline object reference in the body with
                ' "getstream.aspx?index=N". The prefix is empty, so the links stay relative.
                streams = New HTMLStreamView(msg, strUrlPrefix & "getstream.aspx?index=")

                Dim theStreams As System.IO.Stream() = streams.Streams

                ' Stream 0 is not treated as an inline object, so the work only runs when there is
                ' at least one stream from index 1 onward.
                If theStreams.Length > 1 Then
                    'Create an Action Log record
                    intActionCount = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 81, 1, "Email Embeded Objects", "", "", "", "", "", "", "", 0, 0, 0, 1)

                    'Extract embedded objects
                    Dim ms As System.IO.MemoryStream
                    Dim i As Integer
                    For i = 1 To theStreams.Length - 1
                        ' A stream that is not a MemoryStream makes CType throw, and the Catch
                        ' below returns "".
                        ms = CType(theStreams(i), System.IO.MemoryStream)
                        ExtractEmbeddedObjects(intSiteID, intCallID, intActionCount, i, ms)
                    Next

                    'Find and replace the embedded object tags.
                    strBodyHTML = streams.Body

                    Dim intLoop As Integer
                    ' For example, with site 2 and action count 5, "getstream.aspx?index=1"
                    ' becomes "getstream.aspx?siteid=2&actioncount=5&seqnum=1". The sequence
                    ' number matches the one passed to ExtractEmbeddedObjects for that stream.
                    For intLoop = 1 To theStreams.Length - 1
                        Dim strOldVal As String = strUrlPrefix & "getstream.aspx?index=" & intLoop.ToString
                        Dim strNewVal As String = strUrlPrefix & "getstream.aspx?siteid=" & intSiteID.ToString & "&actioncount=" & intActionCount.ToString & "&seqnum=" & intLoop.ToString
                        strBodyHTML = Replace(strBodyHTML, strOldVal, strNewVal)
                    Next
                End If

                theStreams = Nothing
            End If
        Catch ex As Exception
            strBodyHTML = ""
            Dim strDebugString As String = strDebugLogFileName
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugString, Now() & ">> Error Processing Embedded Objects For Call # " & intCallID.ToString & ": " & ex.Source & " - " & ex.Message)
        End Try

        Return strBodyHTML

    End Function

    ''' <summary>
    ''' Names one inline object from its leading bytes and passes its bytes to
    ''' Add_EmbeddedAttachment. A Nothing stream is skipped, and the method returns True either way.
    ''' </summary>
    Public Function ExtractEmbeddedObjects(ByVal intSiteID As Integer, ByVal intCallID As Integer, ByVal intActionCount As Integer, ByVal intEmbeddedSeqNum As Integer, ByVal ms As System.IO.MemoryStream) As Boolean
        Dim strEmbeddedAttachment As String = ""
        Dim strFileExt As String = ""
        Dim intFileLength As Integer = 0

        If ms Is Nothing = False Then
            ' These checks use well-known file signatures: "FWS" at the start for an uncompressed
            ' Flash file, "GIF" for a GIF, and "BM" for a bitmap.
            If ms.GetBuffer()(0) = Asc("F") And ms.GetBuffer()(1) = Asc("W") And ms.GetBuffer()(2) = Asc("S") Then
                strFileExt = "swf"
            ElseIf ms.GetBuffer()(6) = Asc("J") And ms.GetBuffer()(7) = Asc("F") And ms.GetBuffer()(8) = Asc("I") Then
                strFileExt = "jpg"
            ElseIf ms.GetBuffer()(0) = Asc("G") And ms.GetBuffer()(1) = Asc("I") And ms.GetBuffer()(2) = Asc("F") Then
                strFileExt = "gif"
            ElseIf ms.GetBuffer()(0) = Asc("B") And ms.GetBuffer()(1) = Asc("M") Then
                strFileExt = "bmp"
            Else
                strFileExt = ""
            End If

            ' The file name is callID_actionCount_seqNum, plus the extension when one was
            ' recognised. For example, call 1234, action 5 and stream 2 holding a GIF give
            ' "1234_5_2.gif", and an unrecognised type gets no extension.
            strEmbeddedAttachment = intCallID.ToString & "_" & intActionCount.ToString & "_" & intEmbeddedSeqNum.ToString
            If strFileExt <> "" Then strEmbeddedAttachment = strEmbeddedAttachment & "." & strFileExt
            ' GetBuffer can return an array longer than the data, so the true size is taken from
            ' Length and stored as FileSize.
            intFileLength = CInt(ms.Length)

            Add_EmbeddedAttachment(intSiteID, strEmbeddedAttachment, intFileLength, ms.GetBuffer(), intCallID, intActionCount, intEmbeddedSeqNum)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Inserts one row into tbl_CallAuditAttach with all values passed as parameters, and returns
    ''' the number of rows affected. It has no error handler, so database errors rise to the caller
    ''' and, in normal use, to the Catch in Process_EmbeddedObjects.
    ''' </summary>
    Public Function Add_EmbeddedAttachment(ByVal intSiteID As Integer, ByVal strFilename As String, ByVal intFileLen As Integer, ByVal bytearray As System.Array, ByVal intCallID As Integer, ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As Integer
        Dim strUpdateGUID As String = "BelroLorMailIn"
        Dim intRVal As Integer = 0
        Dim intSysRep As Integer = 0
        Dim cmdDB As System.Data.Common.DbCommand
        Dim objDB As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim strParms As String

        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Proceed to add the embedded attachment")
        ' SysReplication is a one-bit mask for the site: site 0 gives 1 and site 3 gives 8. Pow
        ' returns a Double, and CInt throws for site 31 or higher because 2^31 is outside Integer
        ' range.
        intSysRep = CInt(Pow(2, intSiteID))

        objDB = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        strParms = "(CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
        ' This writes the class-level strSQL field, not a local variable, so it overwrites
        ' whatever SQL text another method last left there.
        strSQL = "(@CallID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
        strSQL = "INSERT INTO tbl_CallAuditAttach " & strParms & " VALUES " & strSQL

        cmdDB = objDB.GetSqlStringCommand(strSQL)

        objDB.AddInParameter(cmdDB, "@CallID", SqlDbType.Int, intCallID)
        objDB.AddInParameter(cmdDB, "@ActionCount", SqlDbType.Int, intActionCount)
        objDB.AddInParameter(cmdDB, "@SeqNum", SqlDbType.Int, intSeqNum)
        objDB.AddInParameter(cmdDB, "@FileName", SqlDbType.NVarChar, strFilename)
        objDB.AddInParameter(cmdDB, "@FileSize", SqlDbType.Int, intFileLen)
        ' The whole buffer array is bound here, which can be longer than FileSize when the
        ' stream's buffer has spare capacity.
        objDB.AddInParameter(cmdDB, "@FileObject", SqlDbType.Image, bytearray)
        objDB.AddInParameter(cmdDB, "@UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
        objDB.AddInParameter(cmdDB, "@SiteID", SqlDbType.Int, intSiteID)
        objDB.AddInParameter(cmdDB, "@SysReplication", SqlDbType.Int, intSysRep)

        intRVal = objDB.ExecuteNonQuery(cmdDB)

        cmdDB.Dispose()
        cmdDB = Nothing
        objDB = Nothing
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Finished adding the embedded attachment")

        Return intRVal

    End Function
#End Region

#Region "Country City State Functions"

    ''' <summary>
    ''' Moves a due date later by the time elapsed since the call's most recent ActionID 17 audit
    ''' entry. It returns the default Date when no such entry exists, when its ActionDate is null,
    ''' or when the query fails, so callers must check for that value.
    ''' </summary>
    Public Function ReCalcDueDateFromStalledDate(ByVal intCallID As Integer, ByVal datDueDate As Date) As Date
        Dim datRetDue As Date
        Dim intStalledDateSeconds As Integer = 0
        ' TOP 1 with a descending ActionDate picks the latest such entry. The SQL is built into
        ' the class-level strSQL field.
        strSQL = "SELECT TOP 1 ActionDate FROM tbl_CallAudit WHERE CallID = " & intCallID.ToString & " AND ActionID = 17 ORDER BY ActionDate DESC"

        Try
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim drReader As SqlDataReader
            drReader = CType(objDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            Dim datStalled As Date
            datRetDue = Nothing
            If drReader.Read Then
                If Not IsDBNull(drReader("ActionDate")) Then
                    datStalled = CDate(drReader("ActionDate"))
                    ' The shift is measured in whole seconds. For example, stalled at 10:00, now
                    ' 12:30 and due 17:00 give a new due date of 19:30.
                    datRetDue = DateAdd(DateInterval.Second, (DateDiff(DateInterval.Second, datStalled, Now)), datDueDate)
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Stalled Date: " & datStalled.ToString)
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> New Due Date: " & datRetDue.ToString)
                End If
            End If
            drReader.Close()
            drReader = Nothing
            objDB = Nothing
        Catch ex As Exception
            Dim strDebugString As String = strDebugLogFileName
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugString, Now() & ">> Failed to Recalculate Due Date From Stalled Date: " & ex.Source & " - " & ex.Message)
        End Try

        Return datRetDue
    End Function

#End Region

#Region "Advanced Routing Functions"

    ''' <summary>
    ''' Returns the row index in the SysQueues table, not a queue ID column, of the first queue
    ''' whose PrimaryAddress matches the recipient case-insensitively, or -1 if none does. Rows with
    ''' a null address are skipped.
    ''' </summary>
    Public Function Get_QueueIDByAddress(ByVal dsQueueDetails As DataSet, ByVal strRecipientEmail As String) As Integer
        Dim intReturnValue As Integer = -1
        Dim i, intStartIncl, intEndIncl As Integer
        Dim strAddress As String

        For i = 0 To dsQueueDetails.Tables("SysQueues").Rows.Count - 1
            If IsDBNull(dsQueueDetails.Tables("SysQueues").Rows(i).Item("PrimaryAddress")) = False Then
                strAddress = CStr(dsQueueDetails.Tables("SysQueues").Rows(i).Item("PrimaryAddress"))
                intStartIncl = InStr(strAddress, "<", CompareMethod.Binary)
                intEndIncl = InStr(strAddress, ">", CompareMethod.Binary)
                If intStartIncl <> 0 And intEndIncl <> 0 Then
                    intEndIncl = intEndIncl - (intStartIncl + 1)
                    strAddress = Trim(Mid(strAddress, intStartIncl + 1, intEndIncl))
                End If
                ' The loop stops at the first match, so a duplicate address later in the table is
                ' never returned.
                If strAddress.ToLower = strRecipientEmail.ToLower Then
                    intReturnValue = i
                    Exit For
                End If
            End If
        Next

        Return intReturnValue
    End Function

    ''' <summary>
    ''' Applies the same address extraction and case-insensitive compare as Get_QueueIDByAddress,
    ''' but counts every matching row instead of stopping. A result above 1 shows that the address
    ''' belongs to more than one queue row.
    ''' </summary>
    Public Function Get_CountQueueIDByAddress(ByVal dsQueueDetails As DataSet, ByVal strRecipientEmail As String) As Integer
        Dim intReturnValue As Integer = 0
        Dim i, intStartIncl, intEndIncl As Integer
        Dim strAddress As String

        For i = 0 To dsQueueDetails.Tables("SysQueues").Rows.Count - 1
            If IsDBNull(dsQueueDetails.Tables("SysQueues").Rows(i).Item("PrimaryAddress")) = False Then
                strAddress = CStr(dsQueueDetails.Tables("SysQueues").Rows(i).Item("PrimaryAddress"))
                intStartIncl = InStr(strAddress, "<", CompareMethod.Binary)
                intEndIncl = InStr(strAddress, ">", CompareMethod.Binary)
                If intStartIncl <> 0 And intEndIncl <> 0 Then
                    intEndIncl = intEndIncl - (intStartIncl + 1)
                    strAddress = Trim(Mid(strAddress, intStartIncl + 1, intEndIncl))
                End If
                If strAddress.ToLower = strRecipientEmail.ToLower Then
                    intReturnValue = intReturnValue + 1
                End If
            End If
        Next

        Return intReturnValue
    End Function

    ''' <summary>
    ''' Loads all active routing rules with one row per rule condition, and finds the first rule, in
    ''' RuleOrder, whose every condition matches the message's available-to, from or subject text.
    ''' When such a rule is found it fills the ByRef route outputs from that rule's row through
    ''' RoutingRuleRoute and returns True. Otherwise the outputs are left unchanged and it returns
    ''' False.
    ''' </summary>
    Public Function ApplyCustomRoutingRules(ByVal strFrom As String, ByVal strAvailableTo As String, _
            ByVal strSubject As String, _
            ByRef strRuleName As String, _
            ByRef intRouteQueueID As Integer, _
            ByRef intRouteGroupID As Integer, _
            ByRef intRouteUserID As Integer, _
            ByRef intRouteKey1 As Integer, _
            ByRef intRouteKey2 As Integer, _
            ByRef intRouteKey3 As Integer, _
            ByRef intRouteCallTypeID As Integer, _
            ByRef intRoutePriorityID As Integer, _
            ByRef blnRouteOpenConfirmation As Boolean _
            ) As Boolean

        Dim dsRoutingRules As New DataSet
        Dim intLoop As Integer = 0
        Dim intRuleID, intRuleConditionCount, intRuleCondititionMatchCount As Integer
        Dim intActiveRuleID As Integer = 0
        Dim intRuleIndex As Integer
        Dim intRuleTypeID As Integer = 0
        intRuleIndex = 0
        Dim strRuleTypeData As String = String.Empty
        Dim strCheckField As String = String.Empty
        Dim blnRuleApplied As Boolean

        intRuleID = 0
        intRuleConditionCount = 0
        intRuleCondititionMatchCount = 0
        blnRuleApplied = False
        ' This local strSQL hides the class-level field of the same name, so this method does not
        ' overwrite it.
        Dim strSQL As String = String.Empty

        Try
            'Get the current routing rules
            strSQL = "SELECT dbo.tbl_RoutingRules.RuleID, dbo.tbl_RoutingRules.RuleName, dbo.tbl_RoutingRules.QueueID, dbo.tbl_RoutingRules.GroupID, dbo.tbl_RoutingRules.UserID, dbo.tbl_RoutingRules.Key1, dbo.tbl_RoutingRules.Key2, dbo.tbl_RoutingRules.Key3, dbo.tbl_RoutingRules.CallTypeID, dbo.tbl_RoutingRules.PriorityID, dbo.tbl_RoutingRules.OpenConfirmation, dbo.tbl_RoutingRuleTypeData.RuleTypeID, dbo.tbl_RoutingRuleTypeData.RuleData FROM dbo.tbl_RoutingRules INNER JOIN dbo.tbl_RoutingRuleTypeData ON dbo.tbl_RoutingRules.RuleID = dbo.tbl_RoutingRuleTypeData.RuleID INNER JOIN dbo.tbl_RoutingRuleTypes ON dbo.tbl_RoutingRuleTypeData.RuleTypeID = dbo.tbl_RoutingRuleTypes.RuleTypeID WHERE (dbo.tbl_RoutingRules.Status = 1) AND (dbo.tbl_RoutingRuleTypes.Status = 1) ORDER BY dbo.tbl_RoutingRules.RuleOrder, dbo.tbl_RoutingRuleTypeData.RuleTypeID"
            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            dsRoutingRules = objDB.ExecuteDataSet(CommandType.Text, strSQL)
            dsRoutingRules.Tables(0).TableName = "RoutingRules"

            For intLoop = 0 To dsRoutingRules.Tables(0).Rows.Count - 1
                If IsDBNull(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleID")) = False Then
                    intRuleID = CInt(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleID"))

                    ' A new RuleID means the previous rule's conditions are all counted, so that
                    ' rule is judged before the counters are reset for the new one.
                    If intRuleID <> intActiveRuleID Then
                        If intActiveRuleID <> 0 Then
                            If RoutingRuleConditionStatus(intRuleConditionCount, intRuleCondititionMatchCount) = True Then
                                ' The previous row is the last condition of the matching rule.
                                ' Every row of a rule carries the same rule columns from the join,
                                ' so any of its rows can supply the route.
                                intRuleIndex = intLoop - 1
                                blnRuleApplied = True
                                Exit For
                            End If
                        End If
                        intActiveRuleID = intRuleID
                        intRuleConditionCount = 0
                        intRuleCondititionMatchCount = 0
                    End If
                    ' Every row counts as a condition, even one with a null RuleTypeID. Such a row
                    ' can never be matched, so a rule containing it never applies.
                    intRuleConditionCount = intRuleConditionCount + 1

                    If IsDBNull(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleTypeID")) = False Then
                        intRuleTypeID = CInt(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleTypeID"))
                    Else
                        intRuleTypeID = 0
                    End If
                    If IsDBNull(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleData")) = False Then
                        strRuleTypeData = CStr(dsRoutingRules.Tables(0).Rows(intLoop).Item("RuleData"))
                    Else
                        strRuleTypeData = ""
                    End If
                    ' Types 1 to 3 choose the available-to, from or subject text. Any other
                    ' non-zero type passes an empty string, and a condition counts as matched only
                    ' when CheckRoutingCondition returns 1.
                    If intRuleTypeID <> 0 Then
                        strCheckField = ""
                        Select Case intRuleTypeID
                            Case 1  'Available To
                                strCheckField = strAvailableTo
                            Case 2  'From
                                strCheckField = strFrom
                            Case 3  'Subject
                                strCheckField = strSubject
                        End Select
                        If CheckRoutingCondition(intRuleTypeID, strCheckField, strRuleTypeData) = 1 Then
                            intRuleCondititionMatchCount = intRuleCondititionMatchCount + 1
                        End If
                    End If

                    ' The last row has no following rule change to trigger a check, so its rule is
                    ' judged here. If the last row began a new rule, the previous rule was already
                    ' judged above, because the boundary check runs first.
                    If intLoop = dsRoutingRules.Tables(0).Rows.Count - 1 Then
                        If RoutingRuleConditionStatus(intRuleConditionCount, intRuleCondititionMatchCount) = True Then
                            intRuleIndex = intLoop
                            blnRuleApplied = True
                        End If
                    End If

                End If
            Next

            ' Without a match, the ByRef outputs keep whatever values the caller passed in.
            If blnRuleApplied = True Then
                RoutingRuleRoute(dsRoutingRules, intRuleIndex, strRuleName, intRouteQueueID, intRouteGroupID, intRouteUserID, intRouteKey1, intRouteKey2, intRouteKey3, intRouteCallTypeID, intRoutePriorityID, blnRouteOpenConfirmation)
            End If

            objDB = Nothing
        Catch ex As Exception
            blnRuleApplied = False
            Dim strDebugString As String = strDebugLogFileName
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugString, Now() & ">> Error in ApplyCustomRoutingRules: " & ex.Source & " - " & ex.Message)
        End Try

        dsRoutingRules.Dispose()
        dsRoutingRules = Nothing

        Return blnRuleApplied

    End Function

    ''' <summary>
    ''' Copies the routing columns of one row into the ByRef outputs, turning a null string into "",
    ''' a null number into 0 and a null flag into False. Any exception is logged, leaves the outputs
    ''' already set in place, and the method still returns True.
    ''' </summary>
    Public Function RoutingRuleRoute(ByVal dsRoutingRules As DataSet, ByVal intRuleIndex As Integer, ByRef strRuleName As String, ByRef intRouteQueueID As Integer, ByRef intRouteGroupID As Integer, ByRef intRouteUserID As Integer, _
            ByRef intRouteKey1 As Integer, _
            ByRef intRouteKey2 As Integer, _
            ByRef intRouteKey3 As Integer, _
            ByRef intRouteCallTypeID As Integer, _
            ByRef intRoutePriorityID As Integer, _
            ByRef blnRouteOpenConfirmation As Boolean _
            ) As Boolean
        Try
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("RuleName")) = False Then
                strRuleName = CStr(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("RuleName"))
            Else
                strRuleName = ""
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("QueueID")) = False Then
                intRouteQueueID = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("QueueID"))
            Else
                intRouteQueueID = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("GroupID")) = False Then
                intRouteGroupID = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("GroupID"))
            Else
                intRouteGroupID = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("UserID")) = False Then
                intRouteUserID = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("UserID"))
            Else
                intRouteUserID = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key1")) = False Then
                intRouteKey1 = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key1"))
            Else
                intRouteKey1 = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key2")) = False Then
                intRouteKey2 = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key2"))
            Else
                intRouteKey2 = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key3")) = False Then
                intRouteKey3 = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key3"))
            Else
                intRouteKey3 = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("CallTypeID")) = False Then
                intRouteCallTypeID = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("CallTypeID"))
            Else
                intRouteCallTypeID = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("PriorityID")) = False Then
                intRoutePriorityID = CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("PriorityID"))
            Else
                intRoutePriorityID = 0
            End If
            If IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("OpenConfirmation")) = False Then
                blnRouteOpenConfirmation = CBool(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("OpenConfirmation"))
            Else
                blnRouteOpenConfirmation = False
            End If

        Catch ex As Exception
            Dim strDebugString As String = strDebugLogFileName
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugString, Now() & ">> Error in RoutingRuleRoute: " & ex.Source & " - " & ex.Message)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' A rule passes only when it has at least one condition and all of them matched. For example,
    ''' 3 conditions with 3 matches gives True, 3 with 2 gives False, and 0 with 0 gives False.
    ''' </summary>
    Public Function RoutingRuleConditionStatus(ByVal intNumberOfConditions As Integer, ByVal intCheckRule As Integer) As Boolean
        Dim blnRuleStatus As Boolean = False

        If intNumberOfConditions = intCheckRule And intNumberOfConditions > 0 Then
            blnRuleStatus = True
        End If

        Return blnRuleStatus
    End Function

#End Region

End Class
