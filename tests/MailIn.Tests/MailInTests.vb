Imports System.IO
Imports System.Net.Mail
Imports Xunit

''' <summary>
''' The mail-in service (007, BelroLorMailIn.exe) run under mono-service against the SQL Server and mail stand-ins:
''' mails sent over SMTP to the mailboxes it reads, and the calls, audit entries and attachments they leave in the
''' helpdesk database.
''' </summary>
Public Class MailInTests
    Implements IClassFixture(Of MailInService)

    Private ReadOnly oService As MailInService

    Public Sub New(ByVal oFixture As MailInService)
        oService = oFixture
    End Sub

    Private Function Send(ByVal strFrom As String, ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String,
                          Optional ByVal strBcc As String = Nothing, Optional ByVal strFileName As String = Nothing, Optional ByVal bytFile As Byte() = Nothing) As String
        Using objMessage As New MailMessage(New MailAddress(strFrom), New MailAddress(strTo)) With {.Subject = strSubject, .Body = strBody}
            If strBcc IsNot Nothing Then objMessage.Bcc.Add(strBcc)
            ' The attachment streams from the given bytes; disposing the message disposes the
            ' attachment with it.
            If strFileName IsNot Nothing Then objMessage.Attachments.Add(New Attachment(New MemoryStream(bytFile), strFileName))
            Using objClient As New SmtpClient("127.0.0.1", oService.Mail.SmtpPort)
                objClient.Send(objMessage)
            End Using
        End Using
        Return strSubject
    End Function

    ''' <summary>The first row of a query on the helpdesk database, or Nothing.</summary>
    Private Shared Function Row(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRow
        Dim objRows As DataRowCollection = StandIn.Rows(MailInService.strConnect, strSQL, objValues)
        ' Only the first row is used; zero rows give Nothing, which is what AwaitRow polls on.
        Return If(objRows.Count = 0, Nothing, objRows(0))
    End Function

    ''' <summary>Waits (a minute at most) until the query finds a row, and gives it back.</summary>
    Private Function AwaitRow(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRow
        Dim objRow As DataRow = Nothing
        ' The condition reruns the query on each check and stores what it found in objRow, so the
        ' row returned comes from the check that succeeded.
        oService.Service.WaitFor(Function()
                                     objRow = Row(strSQL, objValues)
                                     Return objRow IsNot Nothing
                                 End Function, 60, strSQL)
        Return objRow
    End Function

    Private Shared Function Values(ByVal objRow As DataRow, ByVal ParamArray strColumns() As String) As Object()
        ' Gives column values in the order asked, so one Assert.Equal can check several columns:
        ' Values(row, "QueueID", "PriorityID") gives {2, 2} for a call in queue 2 at priority 2.
        Return Array.ConvertAll(strColumns, Function(strColumn) objRow(strColumn))
    End Function

    Private Shared Sub NewCall(ByVal intCallID As Integer, ByVal intStatusID As Integer, ByVal datDueDate As Date)
        ' Calls made here sit in queue 2 at priority 2 and were entered three days ago; only the
        ' ID, the status and the due date vary.
        MailInService.RunSql("INSERT INTO tbl_Calls (CallID, CallStatusID, QueueID, PriorityID, Subject, DueDate, DateEntered) VALUES (@p0, @p1, 2, 2, 'Earlier call', @p2, @p3)",
                             intCallID, intStatusID, datDueDate, Now.AddDays(-3))
    End Sub

    <Fact>
    Public Sub OrdinaryMail_LogsACallInTheAddressedQueue_WithTheLookedUpRequesterDueDateAndOpenConfirmation()
        ' Sent to the Accounts queue's address, with a Bcc to the polled mailbox, so the call's
        ' queue must come from the To address.
        Dim strSubject As String = Send("""Doe, John (IT)"" <john.doe@example.com>", "accounts@localhost", "Invoice 77 is missing", "Please resend invoice 77.", strBcc:="helpdesk@localhost")

        Dim objCall As DataRow = AwaitRow("SELECT * FROM tbl_Calls WHERE Subject = @p0", strSubject)
        ' Queue 2 is the Accounts queue, and PriorityID 2 is that queue's PriorityStart.
        Assert.Equal(New Object() {2, 2, 1, 2, 1}, Values(objCall, "QueueID", "PriorityID", "CallStatusID", "ReceivedBy", "CallType"))
        ' These values match the CRM rows the fixture stores for the sender's address. The From
        ' header's display name holds the names in the other order, with a comma and a bracketed
        ' part.
        Assert.Equal(New Object() {"John", "Doe", "john.doe@example.com", "Example Pty Ltd", "555-0100", "jdoe"},
                     Values(objCall, "FirstName", "LastName", "Email", "CompanyName", "Phone", "Username"))
        ' The GUID columns are compared as upper-case text.
        Assert.Equal(New Object() {oService.objContactID.ToString().ToUpper(), oService.objCompanyID.ToString().ToUpper()}, Values(objCall, "ContactIDGUID", "CompanyIDGUID"))
        Assert.Contains("Please resend invoice 77.", CStr(objCall("Description")))
        ' The queue's due date for priority 2: 120 minutes from the time the call is logged.
        Assert.InRange(CDate(objCall("DueDate")).Subtract(CDate(objCall("DateEntered"))).TotalMinutes, 119, 121)

        Dim intCallID As Integer = CInt(objCall("CallID"))
        ' The audit entry keeps the sender's bare address, without the display name.
        Assert.Equal("john.doe@example.com", Row("SELECT MailFrom FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID)("MailFrom"))
        Dim objConfirmation As DataRow = Row("SELECT * FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 21", intCallID)
        ' The subject is the queue's confirmation subject followed by the call tag: for call 12,
        ' "Received [Call #12]".
        Assert.Equal("Received [Call #" & intCallID & "]", objConfirmation("Subject"))
        ' The queue's confirmation text with [SUBJECT] filled in: "We have your mail about
        ' [SUBJECT]." becomes "We have your mail about Invoice 77 is missing."
        Assert.Equal("We have your mail about Invoice 77 is missing.", objConfirmation("Notes"))
        Assert.Equal(1, objConfirmation("SendMail"))
    End Sub

    <Fact>
    Public Sub CallMarkupInTheBody_LogsTheCallItDescribes()
        ' The call's fields come from the brace markup in the body, not from the mail's subject or
        ' sender.
        Send("monitor@example.com", "helpdesk@localhost", "Alert from the monitor",
             "{LogCall}{CallData}{QueueID}3{/QueueID}{Subject}Server room too hot{/Subject}{PriorityID}1{/PriorityID}" &
             "{Description}Air conditioning failed{/Description}{FirstName}Ann{/FirstName}{Email}ann.lee@example.com{/Email}{/CallData}{/LogCall}")

        Dim objCall As DataRow = AwaitRow("SELECT * FROM tbl_Calls WHERE Subject = 'Server room too hot'")
        ' The call gets queue 3 and priority 1 as the markup sets them, even though the mail went
        ' to the polled mailbox.
        Assert.Equal(New Object() {3, 1}, Values(objCall, "QueueID", "PriorityID"))
        Assert.Equal(New Object() {"Air conditioning failed", "Ann", "ann.lee@example.com"}, Values(objCall, "Description", "FirstName", "Email"))
        ' A call logged from markup also gets an audit row with ActionID 20.
        Assert.NotNull(Row("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", objCall("CallID")))
    End Sub

    <Fact>
    Public Sub ReplyWithTheCallTag_UpdatesTheCall_ReopeningAndMovingTheDueDateAsTheSettingsSay()
        ' A fixed due date far in the future makes the shift caused by the stall exact to predict.
        Dim datStalledDue As Date = #1/1/2030 12:00:00 PM#
        ' Three calls, in statuses 3, 2 and 5; the replies below reach them through three
        ' spellings of the tag.
        NewCall(9001, 3, Now.AddDays(-1))
        NewCall(9002, 2, datStalledDue)
        NewCall(9003, 5, datStalledDue)
        ' Stalled an hour ago: the due date moves on by the time the call has been stalled.
        MailInService.RunSql("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate) VALUES (90003, 9003, 17, @p0)", Now.AddHours(-1))
        Send("john.doe@example.com", "helpdesk@localhost", "RE: [Call #9001] Earlier call", "It is broken again.")
        ' "[Call #9001]", "[Ticket #9002]" and "[Call # 9003]" must all be recognised as call
        ' tags.
        Send("john.doe@example.com", "helpdesk@localhost", "RE: [Ticket #9002] Earlier call", "Any news?")
        Send("john.doe@example.com", "helpdesk@localhost", "RE: [Call # 9003] Earlier call", "Here are the details.")

        ' Closed, and the settings re-open closed calls: re-opened, with the change in the audit log.
        Assert.Equal("john.doe@example.com", AwaitRow("SELECT MailFrom FROM tbl_CallAudit WHERE CallID = 9001 AND ActionID = 19")("MailFrom"))
        ' The mail body is kept in the Notes of the ActionID 19 row.
        Assert.Contains("It is broken again.", CStr(Row("SELECT Notes FROM tbl_CallAudit WHERE CallID = 9001 AND ActionID = 19")("Notes")))
        Assert.Contains("from Closed to", CStr(AwaitRow("SELECT Description FROM tbl_CallAudit WHERE CallID = 9001 AND ActionID = 17")("Description")))
        ' The call is in status 7 after the re-open.
        Assert.Equal(7, Row("SELECT CallStatusID FROM tbl_Calls WHERE CallID = 9001")("CallStatusID"))

        ' Open, and the settings move the due date on e-mail updates: the queue's 120 minutes from now.
        AwaitRow("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = 9002 AND ActionID = 5")
        ' Read only after the audit row has appeared.
        Dim objOpen As DataRow = Row("SELECT CallStatusID, DueDate FROM tbl_Calls WHERE CallID = 9002")
        Assert.Equal(2, objOpen("CallStatusID"))
        ' Due 118 to 121 minutes from now, following queue 2's 120-minute row for priority 2, with
        ' margin for the wait before this check.
        Assert.InRange(CDate(objOpen("DueDate")), Now.AddMinutes(118), Now.AddMinutes(121))

        ' Stalled: re-opened, and due an hour later than before.
        AwaitRow("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = 9003 AND ActionID = 5")
        ' The query also requires status 7, so it waits until the call row shows the re-open.
        Dim objStalled As DataRow = AwaitRow("SELECT CallStatusID, DueDate FROM tbl_Calls WHERE CallID = 9003 AND CallStatusID = 7")
        ' Worked through: the call was stalled for one hour, so the due date moves from noon to 1
        ' pm, checked within a minute either side.
        Assert.InRange(CDate(objStalled("DueDate")), datStalledDue.AddMinutes(59), datStalledDue.AddMinutes(61))
    End Sub

    <Fact>
    Public Sub Attachments_AreStoredWithTheAuditEntryOfTheirMail()
        ' 29 bytes: two lines of 12 and 13 characters, each followed by CR LF.
        Dim bytFile As Byte() = Text.Encoding.ASCII.GetBytes("date,reading" & vbCrLf & "2026-12-01,17" & vbCrLf)
        Dim strSubject As String = Send("john.doe@example.com", "helpdesk@localhost", "Meter readings attached", "See the file.", strFileName:="readings.csv", bytFile:=bytFile)

        Dim intCallID As Integer = CInt(AwaitRow("SELECT CallID FROM tbl_Calls WHERE Subject = @p0", strSubject)("CallID"))
        ' Waited for on its own, not read at once after the call row.
        Dim objFile As DataRow = AwaitRow("SELECT * FROM tbl_CallAuditAttach WHERE CallID = @p0", intCallID)
        ' The attachment carries the ActionCount of the mail's ActionID 20 audit row, which links
        ' the file to that entry.
        Assert.Equal(Row("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID)("ActionCount"), objFile("ActionCount"))
        ' SeqNum starts at 1, FileSize is the 29 bytes sent, and UpdateGUID holds the service's
        ' name as text.
        Assert.Equal(New Object() {1, "readings.csv", bytFile.Length, "BelroLorMailIn"}, Values(objFile, "SeqNum", "FileName", "FileSize", "UpdateGUID"))
        Assert.Equal(bytFile, CType(objFile("FileObject"), Byte()))
    End Sub

    <Fact>
    Public Sub ReplyWithTheTaskTag_UpdatesTheTaskFromItsMarkup()
        NewCall(9004, 2, Now.AddDays(1))
        ' Task 9501 of call 9004 starts at status 1, 0 percent complete and RiskID 1.
        MailInService.RunSql("INSERT INTO tbl_Actions (CallActionID, CallID, ActionTitle, ActionStatusID, PercentComplete, RiskID, Notes) VALUES (9501, 9004, 'Replace disk', 1, 0, 1, 'Waiting')")
        ' The subject carries both tags; the ActionUpdate markup in the body sets the status, the
        ' percentage and the notes.
        Send("tech@example.com", "helpdesk@localhost", "RE: [Call #9004] [Task #9501] Replace disk",
             "{ActionUpdate}{StatusID}2{/StatusID}{PercentComplete}50{/PercentComplete}{Notes}Disk ordered{/Notes}{/ActionUpdate}")

        ' The mail is logged against the call with ActionID 76, and the task's ID goes in LinkID.
        Assert.Equal("tech@example.com", AwaitRow("SELECT MailFrom FROM tbl_CallAudit WHERE CallID = 9004 AND ActionID = 76 AND LinkID = 9501")("MailFrom"))
        Dim objTask As DataRow = AwaitRow("SELECT * FROM tbl_Actions WHERE CallActionID = 9501 AND PercentComplete = 50")
        ' RiskID stays 1, because the markup does not set it.
        Assert.Equal(New Object() {2, 1, "Disk ordered"}, Values(objTask, "ActionStatusID", "RiskID", "Notes"))
        ' A separate ActionID 77 entry lists each change, here "from 0 to 50".
        Assert.Contains("Percent complete changed from 0 to 50", CStr(AwaitRow("SELECT Notes FROM tbl_CallAudit WHERE CallID = 9004 AND ActionID = 77")("Notes")))
        ' Unlike the replies that carry only a call tag, this reply writes no ActionID 19 entry.
        Assert.Null(Row("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = 9004 AND ActionID = 19"))
    End Sub

    <Fact>
    Public Sub CustomRoutingRule_RoutesAMatchingSubject()
        ' The word "outage" in the subject matches rule 1's data, "outage, down".
        Dim strSubject As String = Send("john.doe@example.com", "helpdesk@localhost", "Network outage in building B", "Nothing works.")

        Dim objCall As DataRow = AwaitRow("SELECT * FROM tbl_Calls WHERE Subject = @p0", strSubject)
        ' Each value comes from the Outages rule row: QueueID 3, PriorityID 1, Key1 3 and
        ' CallTypeID 2.
        Assert.Equal(New Object() {3, 1, 3, 2}, Values(objCall, "QueueID", "PriorityID", "Key1", "CallType"))
        ' The rule sends no open confirmation.
        Assert.Equal(0, Row("SELECT SendMail FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 21", objCall("CallID"))("SendMail"))
    End Sub

    <Fact>
    Public Sub RedirectTag_LogsANewCallInTheRedirectQueue()
        NewCall(9005, 2, Now.AddDays(1))
        ' Forwarded with the call tag and the redirect tag named in the settings.
        Send("john.doe@example.com", "helpdesk@localhost", "FW: [Call #9005] [Redirect] for the escalations team", "Please take this over.")

        ' The new call points back to 9005 through CallPID.
        Dim objCall As DataRow = AwaitRow("SELECT * FROM tbl_Calls WHERE CallPID = 9005")
        ' Queue 4 is the redirectqueue setting; the subject is a fixed one, not the mail's
        ' subject.
        Assert.Equal(New Object() {4, "Redirect Call"}, Values(objCall, "QueueID", "Subject"))
        ' The tagged call itself gets no audit entry.
        Assert.Null(Row("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = 9005"))
    End Sub

    <Fact>
    Public Sub Bounces_UpdateTheirTaggedCallWithoutMail_AndOthersAreDropped()
        NewCall(9006, 2, Now.AddDays(1))
        Send("postmaster@example.com", "helpdesk@localhost", "Undeliverable: Meeting tomorrow", "Delivery failed.")
        Send("postmaster@example.com", "helpdesk@localhost", "Undeliverable: [Call #9006] Earlier call", "Delivery failed.")

        ' The tagged bounce is logged on its call with SendMail 0.
        Assert.Equal(0, AwaitRow("SELECT SendMail FROM tbl_CallAudit WHERE CallID = 9006 AND ActionID = 19")("SendMail"))
        Assert.Null(Row("SELECT CallID FROM tbl_Calls WHERE Subject LIKE '%Meeting tomorrow'"))
        ' The untagged bounce logged no call and is gone from the polled mailbox.
        Assert.DoesNotContain(oService.Mail.Messages("helpdesk@localhost"), Function(s) s.Contains("Meeting tomorrow"))
    End Sub

    <Fact>
    Public Sub SecondMailboxOfTblPOP3_LogsItsMailInTheMailboxQueue()
        ' Sent to the second mailbox, whose POP3QueueID is 1.
        Dim strSubject As String = Send("buyer@example.com", "orders@localhost", "Order 5521 arrived damaged", "Two items broken.")

        ' Queue 1, the first of the queues, and not the default queue 3.
        Dim objCall As DataRow = AwaitRow("SELECT * FROM tbl_Calls WHERE Subject = @p0", strSubject)
        Assert.Equal(New Object() {1, "buyer@example.com"}, Values(objCall, "QueueID", "Email"))
        ' The mailbox is emptied once it has been read.
        Assert.Empty(oService.Mail.Messages("orders@localhost"))
    End Sub

    <Fact>
    Public Sub LogFile_IsWrittenAndRotatedAtItsMaximumSize()
        ' The log and its backup are both kept in the service's own folder.
        Dim strLog As String = Path.Combine(oService.Service.Folder, "BelroLorMailInLog.txt")
        Dim strBackup As String = Path.Combine(oService.Service.Folder, "BelroLorMailInLog.bak")

        ' With maxlogfilesize 2 and a 5-second poll, the log reaches its limit and is moved to the
        ' .bak name; this waits up to 60 seconds for that.
        oService.Service.WaitFor(Function() File.Exists(strBackup), 60, "the log's backup")
        Assert.Contains(">> About to start processing", File.ReadAllText(strBackup))
        ' The log began again after the backup: the start lines are only in the first one.
        Assert.DoesNotContain("Starting ----", File.ReadAllText(strLog))
    End Sub

    <Fact>
    Public Sub MailToAnUnknownAddressWithNoDefaultQueue_LogsNoCallAndLeavesTheMailbox()
        ' A second run of the same program with settings of its own, disposed when the block ends.
        Using oRun As New ServiceRun("007_WindowsService1/src/bin/Debug", "BelroLorMailIn.exe", MailInService.strConnect)
            Dim strLog As String = Path.Combine(oRun.Folder, "BelroLorMailInLog.txt")
            ' Its settings are read once, at its start: one mailbox, no default queue.
            MailInService.Setting("multipop3", "False")
            ' With an empty defaultqueue, mail that matches no queue has nowhere to go.
            MailInService.Setting("defaultqueue", "")
            MailInService.Setting("pop3profile", "stray@localhost")
            ' Ends in a slash, like the fixture's temp folder.
            MailInService.Setting("tempfolder", oRun.Folder & "/")
            ' Started only after the settings above are stored, because it reads them at start.
            oRun.Start()
            ' The To address matches no queue; the Bcc puts the mail in the stray mailbox, the
            ' only one this run reads.
            Dim strSubject As String = Send("john.doe@example.com", "nobody@elsewhere.test", "Where does this go?", "Unknown address.", strBcc:="stray@localhost")

            ' Both must hold: the log names the mapping failure, and the mail is gone from the
            ' mailbox, so the service read and deleted it without logging a call.
            oRun.WaitFor(Function() File.Exists(strLog) AndAlso File.ReadAllText(strLog).Contains("Unable To Map Email To Queue") _
                             AndAlso Not oService.Mail.Messages("stray@localhost").Any(Function(s) s.Contains(strSubject)), 60, "the mail to be read and deleted")
            Assert.Null(Row("SELECT CallID FROM tbl_Calls WHERE Subject = @p0", strSubject))
            ' The failure is handled without being logged as a critical error.
            Assert.DoesNotContain("Unhandled Critical Error", File.ReadAllText(strLog))
        End Using
    End Sub
End Class

''' <summary>
''' One run of the service for the tests: the helpdesk settings, queues, mailboxes (tbl_POP3), a routing rule and a
''' CRM contact are set first, as an administrator would, then the service starts with a 5-second poll.
''' </summary>
Public NotInheritable Class MailInService
    Implements IDisposable

    ''' <summary>
    ''' Shared, so the tests and the static helpers reach the same database.
    ''' </summary>
    Public Shared ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    Public ReadOnly Mail As New MailStandIn
    ''' <summary>
    ''' Initialised after Mail, and both before the constructor body, which uses Mail.Pop3Port and
    ''' Service.Folder.
    ''' </summary>
    Public ReadOnly Service As New ServiceRun("007_WindowsService1/src/bin/Debug", "BelroLorMailIn.exe", strConnect)
    ''' <summary>
    ''' Fresh IDs for each run; the tests check that the logged call carries them.
    ''' </summary>
    Public ReadOnly objContactID As Guid = Guid.NewGuid()
    Public ReadOnly objCompanyID As Guid = Guid.NewGuid()

    Public Shared Function RunSql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    Public Shared Sub Setting(ByVal strName As String, ByVal strValue As String)
        RunSql("UPDATE tbl_ApplicationSettings SET Value1 = @p1 WHERE Name = @p0", strName, strValue)
    End Sub

    Public Sub New()
        ' Each entry splits at its first "=": "redirecttag=[Redirect]" gives redirecttag and
        ' [Redirect], and the tempfolder value keeps everything after that sign, ending in "/".
        For Each strSetting As String In {"servicerefresh=5", "maxlogfilesize=2", "multipop3=True", "applydefaultqueue=False", "updateduedateonemailupdate=True",
                                          "applycustomroutingrules=True", "defaultqueue=3", "redirecttag=[Redirect]", "redirectqueue=4", "pop3port=" & Mail.Pop3Port, "tempfolder=" & Service.Folder & "/"}
            Setting(strSetting.Split("="c)(0), strSetting.Substring(strSetting.IndexOf("="c) + 1))
        Next
        ' The tests take the three queues inserted here as IDs 2, 3 and 4, with queue 1 already in
        ' place.
        RunSql("INSERT INTO tbl_Queues (QueueName, PrimaryAddress, PriorityStart, DefaultGroupID, DefaultUserID, QueueStatus, OpenConfirmationOnAutoLog, StartHour, StartMin, EndHour, EndMin) " &
               "VALUES ('Accounts', 'Accounts <accounts@localhost>', 2, 1, 1, 1, 1, 8, 0, 17, 0)")
        RunSql("INSERT INTO tbl_Queues (QueueName, PrimaryAddress, PriorityStart, QueueStatus, OpenConfirmationOnAutoLog) VALUES ('Network', 'network@localhost', 3, 1, 1)")
        ' The Escalations queue sends no open confirmation.
        RunSql("INSERT INTO tbl_Queues (QueueName, PrimaryAddress, PriorityStart, QueueStatus, OpenConfirmationOnAutoLog) VALUES ('Escalations', 'escalations@localhost', 3, 1, 0)")
        ' For queue 2 at priority 2, a call is due 120 minutes after it is logged.
        RunSql("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (2, 2, 120, 1)")
        ' [SUBJECT] is filled with the mail's subject.
        RunSql("INSERT INTO tbl_OpenConfirmation (QueueID, Subject, Message) VALUES (2, 'Received', 'We have your mail about [SUBJECT].')")
        RunSql("INSERT INTO tbl_POP3 (POP3Server, POP3Profile, POP3Password, POP3Port, POP3SSL, POP3QueueID, Status) VALUES ('127.0.0.1', 'helpdesk@localhost', 'x', @p0, 0, NULL, 1)", Mail.Pop3Port)
        ' The second mailbox sends its mail to queue 1.
        RunSql("INSERT INTO tbl_POP3 (POP3Server, POP3Profile, POP3Password, POP3Port, POP3SSL, POP3QueueID, Status) VALUES ('127.0.0.1', 'orders@localhost', 'x', @p0, 0, 1, 1)", Mail.Pop3Port)
        RunSql("INSERT INTO tbl_RoutingRules (RuleName, QueueID, Key1, CallTypeID, PriorityID, OpenConfirmation, Status, RuleOrder) VALUES ('Outages', 3, 3, 2, 1, 0, 1, 1)")
        ' Rule 1's data, matched against the subject.
        RunSql("INSERT INTO tbl_RoutingRuleTypeData (RuleID, RuleTypeID, RuleData) VALUES (1, 3, 'outage, down')")

        Dim strCRM As String = StandIn.ConnectionString("VelveRex")
        ' @p1 serves for both the entered date and the updated date.
        StandIn.RunSql(strCRM, "INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, Username, DateEntered, LastUpdated) VALUES (@p0, 'John', 'Doe', 'jdoe', @p1, @p1)", objContactID, Now)
        StandIn.RunSql(strCRM, "INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, EmailAddress1, Telephone1, DateEntered, LastUpdated) " &
                       "VALUES (@p0, @p1, 1, 1, 'john.doe@example.com', '555-0100', @p2, @p2)", Guid.NewGuid(), objContactID, Now)
        StandIn.RunSql(strCRM, "INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, OrganizationID, Name1, IsPrimaryOrganization, DateEntered, LastUpdated) " &
                       "VALUES (@p0, 1, @p1, 'Example Pty Ltd', 1, @p2, @p2)", objContactID, objCompanyID, Now)

        ' Contacts are looked up in the CRM database, set before the service starts.
        Service.AppSetting("ContactLookupDSN", strCRM)
        Service.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Dispose()
        Mail.Dispose()
    End Sub
End Class
