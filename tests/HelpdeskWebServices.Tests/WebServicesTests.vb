Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Xml
Imports Xunit

''' <summary>
''' The helpdesk web services (002) served from their site folder on nginx + fastcgi-mono-server4,
''' called over SOAP under the namespace that 008's SysService proxy sends, against the helpdesk
''' database on the SQL Server stand-in.
''' </summary>
Public Class WebServicesTests
    Private Const strNamespace As String = "http://alreren.com/webservices/"
    Private Const strSystem As String = "BelroLorServices.asmx"
    Private Const strReplication As String = "ReplicationService.asmx"
    ''' <summary>
    ''' Declared before objSite because shared fields are initialised in textual order, and
    ''' StartSite, run by the next initialiser, already needs this connection string through RunSql.
    ''' </summary>
    Private Shared ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    ''' <summary>
    ''' The site starts once, on the class's first use, and every test of the class shares it, so
    ''' tests keep apart by using IDs and names of their own, such as the fixed 80000-range IDs
    ''' below.
    ''' </summary>
    Private Shared ReadOnly objSite As WebSite = StartSite()

    Private Shared Function StartSite() As WebSite
        ' The forms database setting points at the tests' stand-in before the services load their settings.
        RunSql("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = 'fctdsn'", "127.0.0.1," & StandIn.Port())
        Return New WebSite("002_BelroLorWebServices/src")
    End Function

    Private Shared Function RunSql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        ' Values are passed on in order, so the SQL names them @p0, @p1 and so on by position, as
        ' the queries in the tests show.
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    ''' <summary>Posts a SOAP 1.1 request (parameter name, value, ...; an obj... parameter's value is XML) and gives back the operation's Result element.</summary>
    Private Shared Function Soap(ByVal strPage As String, ByVal strOperation As String, ByVal ParamArray strPairs() As String) As XmlElement
        Dim strBody As New StringBuilder
        ' The pairs are walked two at a time. For four strings, intPair takes 0 and then 2; an odd
        ' last string has no value and is dropped.
        For intPair As Integer = 0 To strPairs.Length - 2 Step 2
            ' A parameter whose name starts with "obj" carries ready-made XML, such as a data set
            ' from DataSetXml, and goes in unchanged. Every other value is escaped, so "It's
            ' smoking" is sent as It&apos;s smoking and the service reads the apostrophe back.
            strBody.Append("<" & strPairs(intPair) & ">" & If(strPairs(intPair).StartsWith("obj"), strPairs(intPair + 1), SecurityElement.Escape(strPairs(intPair + 1))) & "</" & strPairs(intPair) & ">")
        Next
        Using objClient As New WebClient
            objClient.Headers("Content-Type") = "text/xml; charset=utf-8"
            ' SOAP 1.1 names the operation in a quoted SOAPAction header, here the namespace
            ' followed by the operation name.
            objClient.Headers("SOAPAction") = """" & strNamespace & strOperation & """"
            Dim objReply As New XmlDocument
            ' A SOAP fault comes back with HTTP status 500, which UploadString raises as a
            ' WebException, so a failing service call fails the test here instead of returning an
            ' element.
            objReply.LoadXml(objClient.UploadString(objSite.Url & strPage, "<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" & strOperation & " xmlns=""" & strNamespace & """>" &
                strBody.ToString() & "</" & strOperation & "></soap:Body></soap:Envelope>"))
            ' The result element is found by local name and namespace; for Get_NewCall that is
            ' Get_NewCallResult. Callers read its InnerText for a scalar answer, or query it for
            ' Table elements when it holds a data set.
            Return CType(objReply.GetElementsByTagName(strOperation & "Result", strNamespace)(0), XmlElement)
        End Using
    End Function

    ''' <summary>A data set of one table (columns typed by the first row's values) as a SOAP client sends it: its schema and diffgram.</summary>
    Private Shared Function DataSetXml(ByVal strColumns As String, ByVal ParamArray objRows As Object()()) As String
        Dim objDataSet As New DataSet
        Dim objTable As DataTable = objDataSet.Tables.Add("Table")
        For intColumn As Integer = 0 To objRows(0).Length - 1
            ' Column names are split once per column and indexed by position, and each type comes
            ' from the first row: 82000 gives Int32, a file name gives String and the file's bytes
            ' give Byte(). Names beyond the first row's length are ignored, and later rows must
            ' fit these types.
            objTable.Columns.Add(strColumns.Split(","c)(intColumn), objRows(0)(intColumn).GetType)
        Next
        For Each objRow As Object() In objRows
            objTable.Rows.Add(objRow)
        Next
        ' Written inside an element of the services' namespace, so that the data set's own elements say they are in none.
        Dim strXml As New StringBuilder
        Using objWriter As XmlWriter = XmlWriter.Create(strXml)
            objWriter.WriteStartElement("DataSet", strNamespace)
            objDataSet.WriteXmlSchema(objWriter)
            ' DiffGram mode writes the rows with their row states; rows added through Rows.Add are
            ' marked as inserted. This is the form a DataSet parameter takes when a .NET SOAP
            ' client sends it after its schema.
            objDataSet.WriteXml(objWriter, XmlWriteMode.DiffGram)
        End Using
        Dim objXml As New XmlDocument
        objXml.LoadXml(strXml.ToString)
        ' Only the wrapper's content is kept: the schema and the diffgram as siblings, still
        ' carrying the xmlns="" declarations the writer gave them, ready to sit inside the obj...
        ' parameter element.
        Return objXml.DocumentElement.InnerXml
    End Function

    Private Shared Function LogNewCall(ByVal intCallStatusID As Integer) As Integer
        ' Every field except the status is fixed. The Result text is the new call's ID when the
        ' call is stored, or a negative answer, as the refused-status test shows.
        Return CInt(Soap(strSystem, "LogNewCall", "intCallID", "-1", "intSiteID", "1", "intHDUserID", "1", "intResUserID", "1", "intCallType", "1",
            "intReceivedBy", "1", "intCallStatusID", intCallStatusID.ToString, "strSubject", "Printer on fire", "strDescription", "It's smoking",
            "intSolutionTypeID", "1", "intPriorityID", "2", "intKey1", "1", "intUserID", "2", "strFirstName", "Ann").InnerText)
    End Function

    <Fact>
    Public Sub Counters_GiveSuccessiveNumbers()
        ' Each counter is asked twice in a row. xUnit runs the tests of one class one after
        ' another, so no other test of this class takes a number between the two requests.
        For Each strOperation As String In {"Get_NewCall", "Get_NewCallAction", "Get_NewActionCount"}
            Dim intFirst As Integer = CInt(Soap(strSystem, strOperation).InnerText)
            Assert.True(intFirst > 0, strOperation)
            ' For example, if Get_NewCall answers 57, the next request must answer 58.
            Assert.Equal(intFirst + 1, CInt(Soap(strSystem, strOperation).InnerText))
        Next
    End Sub

    <Fact>
    Public Sub LogNewCall_StoresTheCallWithItsAuditEntryAndBilling_AndRefusesAnInvalidStatus()
        ' The audit counter is read before the call is logged, so the new audit row's ActionCount
        ' can be predicted: if it answers 40, the row must have 41.
        Dim intActionCount As Integer = CInt(Soap(strSystem, "Get_NewActionCount").InnerText)
        Dim intCallID As Integer = LogNewCall(1)

        Assert.True(intCallID > 0)
        ' The WHERE clause also checks the user and the status that were sent, so one query checks
        ' three columns; if no row matches, the Nothing result fails the equality.
        Assert.Equal("Printer on fire", RunSql("SELECT Subject FROM tbl_Calls WHERE CallID = @p0 AND UserID = 2 AND CallStatusID = 1", intCallID))
        ' The audit entry takes the next audit number, and its text carries the labels and the description as typed.
        Dim strDescription As String = CStr(RunSql("SELECT Description FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20 AND ActionCount = @p1", intCallID, intActionCount + 1))
        Assert.Contains("Call ID: " & intCallID, strDescription)
        Assert.Contains("Description: It's smoking", strDescription)
        Assert.Contains("Category: Hardware", strDescription)
        ' Exactly one billing row must exist for the new call on site 1.
        Assert.Equal(1, CInt(RunSql("SELECT COUNT(*) FROM tbl_Billing WHERE CallID = @p0 AND SiteID = 1", intCallID)))

        ' Counted just before the refused call, so the next assertion shows that it added no row,
        ' whatever earlier tests left in the table.
        Dim intCalls As Integer = CInt(RunSql("SELECT COUNT(*) FROM tbl_Calls"))
        ' Status 9 makes the service answer -105 instead of a call ID.
        Assert.Equal(-105, LogNewCall(9))
        Assert.Equal(intCalls, CInt(RunSql("SELECT COUNT(*) FROM tbl_Calls")))
    End Sub

    <Fact>
    Public Sub LogNewCall_StoresTheCompanyNames()
        ' Beyond the required fields, only the two company fields are added; the subject,
        ' description and requester fields are left out.
        Dim intCallID As Integer = CInt(Soap(strSystem, "LogNewCall", "intCallID", "-1", "intSiteID", "1", "intHDUserID", "1", "intResUserID", "1", "intCallType", "1", "intReceivedBy", "1",
            "intCallStatusID", "1", "intSolutionTypeID", "1", "intPriorityID", "2", "strCompanyName", "Acme Widgets", "strReqCompanyName", "Globex Ltd").InnerText)

        Assert.Equal("Globex Ltd", RunSql("SELECT ReqCompanyName FROM tbl_Calls WHERE CallID = @p0 AND CompanyName = 'Acme Widgets'", intCallID))
        ' The audit text carries the company with a "Company:" label, like the labels checked in
        ' the previous test.
        Assert.Contains("Company: Acme Widgets", CStr(RunSql("SELECT Description FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID)))
    End Sub

    <Fact>
    Public Sub LogNewCallByTemplate_LogsTheTemplatesCallWithItsConfirmationTaskAndForm_AndAnswersMinusOneForAnUnknownTemplate()
        RunSql("INSERT INTO tbl_CallTemplates (TemplateName, DateEntered, HDUserID, CallType, ReceivedBy, CallStatusID, Subject, SolutionTypeID, PriorityID, QueueID, UserID, Key2) " &
               "VALUES ('Backup check', '2026/12/01 09:00:00', 1, 2, 3, 1, 'Check the backups', 1, 3, 1, 0, 1)")
        ' TemplateID is an identity value, read back by the unique template name.
        Dim intTemplateID As Integer = CInt(RunSql("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = 'Backup check'"))
        RunSql("INSERT INTO tbl_ActionTemplates (TemplateName, ActionTitle, ActionStatusID) VALUES ('Restore test', 'Restore a file', 1)")
        ' INSERT ... SELECT links the call template to the action template found by its name, with
        ' RelativeToValue 3600. The due-date check below depends on that value.
        RunSql("INSERT INTO tbl_RecordTemplatesActions (TemplateID, ActionTemplateID, InstanceID, RelativeToID, RelativeToValue) " &
               "SELECT @p0, TemplateID, 1, 2, 3600 FROM tbl_ActionTemplates WHERE TemplateName = 'Restore test'", intTemplateID)
        ' Links form 1 to the template. Logging should turn this link into a form status row in
        ' the VFCT database.
        RunSql("INSERT INTO tbl_RecordTemplatesForms (TemplateID, RecordTypeID, FormID, InstanceID) VALUES (@p0, 1, 1, 1)", intTemplateID)

        ' The requested due date is sent in xs:dateTime form.
        Dim intCallID As Integer = CInt(Soap(strSystem, "LogNewCallByTemplate", "intTemplateID", intTemplateID.ToString, "datReqDueDate", "2026-12-24T10:00:00").InnerText)

        Assert.True(intCallID > 0)
        ' CallType 2 and PriorityID 3 come from the template row, not from the request.
        Assert.Equal("Check the backups", RunSql("SELECT Subject FROM tbl_Calls WHERE CallID = @p0 AND CallType = 2 AND PriorityID = 3", intCallID))
        ' The trailing vbCrLf checks that this label line ends with CR LF, not just that the text
        ' appears somewhere.
        Assert.Contains("Sub-Category: Desktop" & vbCrLf, CStr(RunSql("SELECT Description FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID)))
        ' The open confirmation is queued for the mail-out service with the call tag from the settings.
        Assert.Equal("Your call has been logged [Call #" & intCallID & "]", RunSql("SELECT Subject FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 21 AND SendMail = 1", intCallID))
        ' Worked through: the request asks for 10:00, and the task, linked with RelativeToValue
        ' 3600, is expected one hour later, at 11:00.
        Assert.Equal(#12/24/2026 11:00:00 AM#, RunSql("SELECT DueDate FROM tbl_Actions WHERE CallID = @p0 AND ActionTitle = 'Restore a file'", intCallID))
        ' The form status row is looked up through the other database's connection, by a
        ' ResponseID equal to the new call's ID.
        Assert.Equal(1, CInt(StandIn.RunSql(StandIn.ConnectionString("VFCT"), "SELECT COUNT(*) FROM tbl_VFCTFormStatus WHERE ResponseID = @p0 AND FormID = 1", intCallID)))

        Dim intCalls As Integer = CInt(RunSql("SELECT COUNT(*) FROM tbl_Calls"))
        ' The DefaultDueDate variant takes no due date. Given template 9999, which no row has, it
        ' answers -1.
        Assert.Equal(-1, CInt(Soap(strSystem, "LogNewCallByTemplate_DefaultDueDate", "intTemplateID", "9999").InnerText))
        Assert.Equal(intCalls, CInt(RunSql("SELECT COUNT(*) FROM tbl_Calls")))
    End Sub

    <Fact>
    Public Sub Get_CallLoad_CountsEachUsersOpenCalls()
        ' A fresh user is created so that its load counts only the three calls below.
        RunSql("INSERT INTO tbl_Users (UserType, Username, FirstName, LastName) VALUES (3, 'zed', 'Zed', 'Zulu')")
        Dim intUserID As Integer = CInt(RunSql("SELECT UserID FROM tbl_Users WHERE Username = 'zed'"))
        For Each intStatusID As Integer In {1, 4, 6}
            ' IDs are 90000 plus the status, giving 90001, 90004 and 90006, so the three calls
            ' cannot clash with each other.
            RunSql("INSERT INTO tbl_Calls (CallID, SiteID, UserID, CallStatusID) VALUES (@p0, 1, @p1, @p2)", 90000 + intStatusID, intUserID, intStatusID)
        Next

        ' The user's Table element is picked out of the returned data set by its UserID child,
        ' with XPath over the Result element.
        Dim objUser As XmlNode = Soap(strSystem, "Get_CallLoad").SelectSingleNode("//Table[UserID='" & intUserID & "']")

        Assert.Equal("Zed", objUser("UserFirstName").InnerText)
        ' Three calls are inserted but the load is 2, so one of the statuses 1, 4 and 6 is not
        ' counted.
        Assert.Equal("2", objUser("UserCallLoad").InnerText)
    End Sub

    <Fact>
    Public Sub Get_WindowsServiceStatus_GivesEachServicesHeartbeat()
        ' The heartbeats are columns of the single RecID 1 row, one column per service; the
        ' operation returns them as rows.
        RunSql("UPDATE tbl_ServiceState SET BelroLorMailIn = '2026/12/01 08:00:00', BelroLorScheduler = '2026/12/01 08:05:00' WHERE RecID = 1")

        Dim objStatus As XmlElement = Soap(strSystem, "Get_WindowsServiceStatus")

        ' Four rows come back, one per service.
        Assert.Equal(4, objStatus.SelectNodes("//Table").Count)
        ' StartsWith is used because a DateTime in a data set is written with the machine's
        ' time-zone offset after the seconds.
        Assert.StartsWith("2026-12-01T08:00:00", objStatus.SelectSingleNode("//Table[ServiceName='belroLorMailIn']/DateStamp").InnerText)
        Assert.StartsWith("2026-12-01T08:05:00", objStatus.SelectSingleNode("//Table[ServiceName='belroLorScheduler']/DateStamp").InnerText)
    End Sub

    <Fact>
    Public Sub ReplicationService_EachSetMethodInsertsItsRowAndThenUpdatesIt()
        ' The same eight calls run twice. Pass 1 inserts each row and pass 2 must update it, since
        ' the counts at the end allow only one row per key.
        For Each strPass As String In {"1", "2"}
            Assert.Equal("true", Soap(strReplication, "Set_AuditLog", "intActionCount", "80001", "intCallID", "80000", "intActionID", "17", "strActionDate", "2026/12/15 10:00:00", "strDescription", "Pass " & strPass).InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_AuditLogAttachment", "intCallID", "80000", "intActionCount", "80001", "intSeqNum", "1", "strFileName", "log" & strPass & ".txt").InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_Call", "intCallID", "80000", "intSiteID", "2", "intResUserID", "1", "strSubject", "Pass " & strPass, "strDateEntered", "2026/12/15 10:00:00").InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_CallEscalation", "intCallID", "80000", "intSiteID", "2", "intTrigger10", strPass).InnerText)
            ' The charge is sent as text: "1.5" on the first pass and "2.5" on the second, which
            ' the later query matches.
            Assert.Equal("true", Soap(strReplication, "Set_Billing", "intCallID", "80000", "intSiteID", "2", "strCharge", strPass & ".5", "strNotes", "Pass " & strPass).InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_CallAsset", "intCallID", "80000", "intSiteID", "2", "intAssetID", "9", "intRemoved", strPass).InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_Action", "intCallActionID", "80002", "intCallID", "80000", "intSiteID", "2", "strActionTitle", "Pass " & strPass).InnerText)
            Assert.Equal("true", Soap(strReplication, "Set_ActionEscalations", "intCallActionID", "80002", "intSiteID", "2", "strRecipients1", "pass" & strPass & "@localhost").InnerText)
        Next

        ' The values from the second pass must have replaced those from the first.
        Assert.Equal("Pass 2", RunSql("SELECT Description FROM tbl_CallAudit WHERE ActionCount = 80001"))
        Assert.Equal("log2.txt", RunSql("SELECT Filename FROM tbl_CallAuditAttach WHERE ActionCount = 80001 AND SeqNum = 1"))
        Assert.Equal("Pass 2", RunSql("SELECT Subject FROM tbl_Calls WHERE CallID = 80000"))
        ' A new call keeps its notification flags.
        Assert.Equal("true", Soap(strReplication, "Set_Call", "intCallID", "80003", "intSiteID", "2", "intDueDateNotification", "1", "intEstSolDateNotification", "1").InnerText)
        ' A call created with both flags set keeps them, so the sum of the two flags is 2.
        Assert.Equal(2, CInt(RunSql("SELECT DueDateNotification + EstSolDateNotification FROM tbl_Calls WHERE CallID = 80003")))
        Assert.Equal(2, RunSql("SELECT Trigger10 FROM tbl_CallEscalations WHERE CallID = 80000"))
        Assert.Equal("Pass 2", RunSql("SELECT Notes FROM tbl_Billing WHERE CallID = 80000 AND Charge = 2.5"))
        Assert.Equal(2, RunSql("SELECT Removed FROM tbl_CallAssets WHERE CallID = 80000 AND AssetID = 9"))
        Assert.Equal("Pass 2", RunSql("SELECT ActionTitle FROM tbl_Actions WHERE CallActionID = 80002"))
        Assert.Equal("pass2@localhost", RunSql("SELECT Recipients1 FROM tbl_ActionEscalations WHERE CallActionID = 80002"))
        ' Each filter is appended after "SELECT COUNT(*) FROM", so one loop checks that every key
        ' has exactly one row after both passes.
        For Each strTable As String In {"tbl_CallAudit WHERE ActionCount = 80001", "tbl_CallAuditAttach WHERE ActionCount = 80001", "tbl_Calls WHERE CallID = 80000",
                                        "tbl_CallEscalations WHERE CallID = 80000", "tbl_Billing WHERE CallID = 80000", "tbl_CallAssets WHERE CallID = 80000",
                                        "tbl_Actions WHERE CallActionID = 80002", "tbl_ActionEscalations WHERE CallActionID = 80002"}
            Assert.Equal(1, CInt(RunSql("SELECT COUNT(*) FROM " & strTable)))
        Next
    End Sub

    <Fact>
    Public Sub ReplicationService_Get_Attachment_GivesTheStoredFile()
        Dim bytFile As Byte() = Encoding.UTF8.GetBytes("Hello from the audit log")
        ' FileSize and the bytes go in as parameters, so the bytes reach the column as binary.
        RunSql("INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, Filename, FileSize, FileObject, SiteID) VALUES (81000, 81001, 2, 'hello.txt', @p0, @p1, 1)", bytFile.Length, bytFile)

        Dim objTable As XmlNode = Soap(strReplication, "Get_Attachment", "intActionCount", "81001", "intSeqNum", "2").SelectSingleNode("//Table")

        Assert.Equal("hello.txt", objTable("FileName").InnerText)
        ' A byte column arrives in the data set's XML as base64 text, which is decoded here for a
        ' byte-by-byte comparison.
        Assert.Equal(bytFile, Convert.FromBase64String(objTable("FileObject").InnerText))
    End Sub

    <Fact>
    Public Sub ReplicationService_Set_AuditLogAttachmentAndBLOB_ReplacesTheRowWithTheFileThatGet_AttachmentGivesBack()
        Dim bytFile As Byte() = Encoding.UTF8.GetBytes("Minutes of the meeting")
        ' The old row has no bytes and a different file name, so the later reads show whether it
        ' was replaced.
        RunSql("INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, Filename, SiteID) VALUES (82000, 82001, 1, 'old.txt', 1)")

        ' The data set holds one row with the full key of the old row; the service answers "-1".
        Assert.Equal("-1", Soap(strReplication, "Set_AuditLogAttachmentAndBLOB", "objSourceDBTableDataSet", DataSetXml("CallID,ActionCount,SeqNum,FileName,FileSize,FileObject,UpdateGUID,SiteID,SysReplication",
            {82000, 82001, 1, "minutes.txt", bytFile.Length, bytFile, Guid.NewGuid.ToString, 1, 0})).InnerText)

        Dim objTable As XmlNode = Soap(strReplication, "Get_Attachment", "intActionCount", "82001", "intSeqNum", "1").SelectSingleNode("//Table")
        Assert.Equal("minutes.txt", objTable("FileName").InnerText)
        Assert.Equal(bytFile, Convert.FromBase64String(objTable("FileObject").InnerText))
        ' One row for the key: the old row was replaced, not joined by a second one.
        Assert.Equal(1, CInt(RunSql("SELECT COUNT(*) FROM tbl_CallAuditAttach WHERE ActionCount = 82001")))
    End Sub

    <Fact>
    Public Sub ReplicationService_Manage_DBRecords_ReplacesTheTablesRowsOrAppendsToThem()
        ' A leftover row in queue 9, which replacing must remove.
        RunSql("INSERT INTO tbl_QueueWatchers (QueueID, Email) VALUES (9, 'old@localhost')")

        ' intAppend 0 replaces the table's rows and answers the number of rows copied, 2.
        Assert.Equal("2", Soap(strReplication, "Manage_DBRecords", "strTableName", "tbl_QueueWatchers", "intAppend", "0",
            "objSourceDBTableDataSet", DataSetXml("QueueID,Email", {1, "ops@localhost"}, {2, "desk@localhost"})).InnerText)
        ' intAppend 1 adds to the existing rows and answers 1.
        Assert.Equal("1", Soap(strReplication, "Manage_DBRecords", "strTableName", "tbl_QueueWatchers", "intAppend", "1",
            "objSourceDBTableDataSet", DataSetXml("QueueID,Email", {3, "night@localhost"})).InnerText)

        ' The table holds three rows, all of them copied ones, so the queue 9 row is gone.
        Assert.Equal(3, CInt(RunSql("SELECT COUNT(*) FROM tbl_QueueWatchers")))
        Assert.Equal(3, CInt(RunSql("SELECT COUNT(*) FROM tbl_QueueWatchers WHERE Email IN ('ops@localhost', 'desk@localhost', 'night@localhost')")))

        ' Rows that cannot be copied leave the table as it was.
        Assert.Equal("-99", Soap(strReplication, "Manage_DBRecords", "strTableName", "tbl_QueueWatchers", "intAppend", "0",
            "objSourceDBTableDataSet", DataSetXml("QueueID", {4})).InnerText)
        ' The count is still 3 after the failed replace, so the rows a replace would delete were
        ' kept.
        Assert.Equal(3, CInt(RunSql("SELECT COUNT(*) FROM tbl_QueueWatchers")))
    End Sub
End Class
