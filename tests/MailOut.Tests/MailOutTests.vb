Imports System.IO
Imports System.Text
Imports MimeKit
Imports Xunit

' Each class starts the service once; the two must not run at the same time, as they share the helpdesk database.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The mail-out service (008) started under mono-service against the SQL Server and mail stand-ins: the rows a
''' class stores before the start, then its first pass (the heartbeat), then the mails read back from the mailboxes.
''' </summary>
Public MustInherit Class ServicePass
    Implements IDisposable

    ''' <summary>
    ''' Shared so that the static Sql helper, and the test classes that read rows after the pass
    ''' through ServicePass.Sql, reach the same database the service is given.
    ''' </summary>
    Public Shared ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    Public ReadOnly objMail As New MailStandIn
    ''' <summary>
    ''' A folder unique to this fixture (a GUID without hyphens), so the log that Log reads can only
    ''' come from this run; Dispose deletes it with its contents.
    ''' </summary>
    Public ReadOnly strTempFolder As String = Path.Combine(Path.GetTempPath(), "mailout-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Stays Nothing until Run creates it, which is why Dispose checks it first; NextPass assumes
    ''' Run has completed.
    ''' </summary>
    Private objService As ServiceRun

    Public Shared Function Sql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    Protected Shared Sub Setting(ByVal strName As String, ByVal strValue As String)
        Sql("UPDATE tbl_ApplicationSettings SET Value1 = @p1 WHERE Name = @p0", strName, strValue)
    End Sub

    ''' <summary>A pending audit entry (SendMail = 1).</summary>
    Protected Shared Sub Entry(ByVal intActionCount As Integer, ByVal intCallID As Integer, ByVal intActionID As Integer, ByVal strDescription As String,
                               ByVal strMailFrom As String, ByVal objMailTo As Object, ByVal strMailCc As String, ByVal strSubject As String, ByVal strNotes As String)
        ' ActionCount is chosen by the caller so that tests can find the row again, as the failure
        ' test does with 9101. objMailTo is an Object so that DBNull.Value can store a missing To
        ' list, as entry 9003 does.
        Sql("INSERT INTO tbl_CallAudit (ActionCount, CallID, LinkID, ActionID, ActionDate, Description, MailFrom, MailTo, MailCc, MailBcc, Subject, Notes, SendMail) " &
            "VALUES (@p0, @p1, 0, @p2, @p3, @p4, @p5, @p6, @p7, '', @p8, @p9, 1)",
            intActionCount, intCallID, intActionID, Now, strDescription, strMailFrom, objMailTo, strMailCc, strSubject, strNotes)
    End Sub

    Protected Shared Sub NewCall(ByVal intCallID As Integer, ByVal intQueueID As Integer, ByVal strSubject As String, ByVal objDueDate As Object, ByVal objEstSolDate As Object)
        Sql("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, GroupID, UserID, CallStatusID, Subject, Email, DateEntered, DueDate, EstSolDate) " &
            "VALUES (@p0, 0, @p1, 1, 2, 1, @p2, 'jane@example.com', @p3, @p4, @p5)", intCallID, intQueueID, strSubject, Now, objDueDate, objEstSolDate)
    End Sub

    Protected Shared Function NewQueue(ByVal strName As String, ByVal strPrimaryAddress As String) As Integer
        Sql("INSERT INTO tbl_Queues (QueueName, PrimaryDisplayName, PrimaryAddress, QueueStatus) VALUES (@p0, @p0, @p1, 1)", strName, strPrimaryAddress)
        Return CInt(Sql("SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0", strName))
    End Function

    ''' <summary>Starts the service with the mail going to intSmtpPort and waits for the end of its first pass.</summary>
    Protected Sub Run(ByVal intSmtpPort As Integer)
        ' All settings are stored before the service starts, so its first pass already uses this
        ' port, pass interval and log folder.
        Setting("smtpport", intSmtpPort.ToString())
        Setting("servicerefresh", "5")
        Setting("tempfolder", strTempFolder)
        ' Clearing the heartbeat lets the wait below tell this start's first pass from a stamp
        ' left by an earlier run.
        Sql("UPDATE tbl_ServiceState SET BelroLorMailOut = NULL WHERE RecID = 1")
        objService = New ServiceRun("008_WindowsService1/src/bin/Debug", "BelroLorMailOut.exe", strConnect)
        objService.AppSetting("FaxSMTPPort", objMail.SmtpPort.ToString())
        Try
            objService.Start()
            ' Gives up after 60 with the message "the first pass" unless the heartbeat column has
            ' become non-null.
            objService.WaitFor(Function() Not IsDBNull(Sql("SELECT BelroLorMailOut FROM tbl_ServiceState WHERE RecID = 1")), 60, "the first pass")
        Catch
            Dispose()  ' xunit disposes no fixture whose constructor failed
            Throw
        End Try
    End Sub

    ''' <summary>Waits for the end of a pass after the one stamped now.</summary>
    Public Sub NextPass()
        ' The stamp is read first; the wait then ends as soon as the column holds any other value.
        ' This needs a non-null stamp from Run, or Equals would be called on Nothing.
        Dim objStamp As Object = Sql("SELECT BelroLorMailOut FROM tbl_ServiceState WHERE RecID = 1")
        objService.WaitFor(Function() Not objStamp.Equals(Sql("SELECT BelroLorMailOut FROM tbl_ServiceState WHERE RecID = 1")), 60, "the next pass")
    End Sub

    Public Function Mails(ByVal strAddress As String) As MimeMessage()
        ' Each stored message is a string; it is encoded as UTF-8 and parsed by MimeKit. The
        ' failure test expects an empty result for an address that received no mail.
        Return objMail.Messages(strAddress).Select(Function(s) MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(s)))).ToArray()
    End Function

    Public Function Log() As String
        ' The service writes this log into the tempfolder setting from Run; File.ReadAllText
        ' throws if the file is absent.
        Return File.ReadAllText(Path.Combine(strTempFolder, "BelroLorMailOutLog.txt"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' objService is Nothing when Run never reached its creation.
        If objService IsNot Nothing Then objService.Dispose()
        objMail.Dispose()
        If Directory.Exists(strTempFolder) Then Directory.Delete(strTempFolder, True)
    End Sub
End Class

''' <summary>Pending entries of every kind, watchers, date alerts and escalations, with the branding footer on.</summary>
Public Class MailingPass
    Inherits ServicePass

    Public Sub New()
        ' Codebase -1 with no licence key is the setup in which the tests expect "Branding
        ' Enabled" in the log, the footer in the mail and escalations to run.
        Setting("codebase", "-1")
        Sql("UPDATE tbl_SystemSettings SET LicenseKey = NULL WHERE RecNum = 1")
        ' The [SUBJECT] and [CALLID] tokens are filled per call, so call 102 is expected to yield
        ' "Due: Slow laptop".
        Sql("UPDATE tbl_Queues SET DDSubject = 'Due: [SUBJECT]', DDMessage = 'Call [CALLID] is overdue.', " &
            "ESDSubject = 'Estimate passed: [SUBJECT]', ESDMessage = 'Call [CALLID] missed its estimate.' WHERE QueueID = 1")
        ' Call 101 has no dates, so the owner test expects no due-date or estimate entries (23,
        ' 24) for it; call 102 is past both dates.
        NewCall(101, 1, "Printer jam", DBNull.Value, DBNull.Value)
        NewCall(102, 1, "Slow laptop", Now.AddDays(-1), Now.AddHours(-2))
        ' Action 15 with an empty To is expected at the call's Email, with boss in Cc; the CRLF in
        ' the notes comes back as <br> in the HTML body.
        Entry(9001, 101, 15, "Mail to requester", "", "", "boss@example.com", "Your printer", "We have ordered a new drum." & vbCrLf & "Regards")
        ' Tied to entry 9001 through CallID 101 and ActionCount 9001.
        Sql("INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, FileName, FileObject) VALUES (101, 9001, 1, 'invoice.txt', @p0)", Encoding.ASCII.GetBytes("Hello world"))
        ' Two addresses separated by a semicolon, one with a display name; the test expects a
        ' single mail that has both in To.
        Entry(9002, 101, 26, "Mail to contact", "", "Jim <jim@example.com>; ann@example.com", "", "Toner ordered", "<p>Toner is on its way.</p>")
        ' A NULL To list is expected to turn into a notice to admin@localhost with the subject "No
        ' To: Address Specified - Lost reply".
        Entry(9003, 101, 26, "Mail to contact", "", DBNull.Value, "", "Lost reply", "Nobody to send to")
        ' Action 25 with an empty To is expected in the owner's mailbox, user@localhost.
        Entry(9004, 101, 25, "Assignment alert", "", "", "", "Call assigned to you", "Please look at call 101.")
        Entry(9005, 101, 80, "Fax", "", "01 234 567", "", "Repair order", "Repair order for call 101")
        ' Negative action ids send from their own MailFrom, here with a quoted display name; 9007,
        ' which has no To, is expected as an admin notice.
        Entry(9006, 101, -1, "Forward", """Service Desk"" <desk@example.com>", "partner@example.com", "", "Forwarded", "See below")
        Entry(9007, 101, -5, "Forward", "desk@example.com", "", "", "Orphan", "No address")

        ' The owner's watch notice is expected to come from this queue's name and primary address.
        Dim intWatched As Integer = NewQueue("Watched", "watched@localhost")
        ' The tests expect [ACTION] to be filled from the entry's Description and [DETAILS] from
        ' its notes.
        Sql("UPDATE tbl_Queues SET QWSubject = 'Queue watch [CALLID]: [ACTION]', QWMessage = '[DETAILS]', GWSubject = 'Group watch [CALLID]: [ACTION]', " &
            "GWMessage = '[DETAILS]', CWSubject = 'Call watch [CALLID]: [ACTION]', CWMessage = '[DETAILS]' WHERE QueueID = @p0", intWatched)
        NewCall(201, intWatched, "Network down", DBNull.Value, DBNull.Value)
        ' New-call watchers are expected to hear only of action 20, while queue, group and call
        ' watchers hear of 17 and 19.
        Sql("INSERT INTO tbl_NewCallQueueWatchers (QueueID, Email) VALUES (@p0, 'newcalls@example.com')", intWatched)
        Sql("INSERT INTO tbl_QueueWatchers (QueueID, Email) VALUES (@p0, 'queuewatch@example.com')", intWatched)
        Sql("INSERT INTO tbl_QueueGroupWatchers (QueueID, GroupID, Email) VALUES (@p0, 1, 'groupwatch@example.com')", intWatched)
        Sql("INSERT INTO tbl_CallWatchers (CallID, Email) VALUES (201, 'callwatch@example.com')")
        Entry(9011, 201, 20, "Call Logged", "", "", "", "Network down", "The network is down.")
        Entry(9012, 201, 17, "E-mail Update", "", "", "", "Network down", "Still down.")
        Entry(9013, 201, 19, "Updated By E-mail", "", "", "", "Network down", "Back up.")

        Dim intEscalated As Integer = NewQueue("Escalated", "escalations@localhost")
        Sql("UPDATE tbl_Queues SET ESubject = 'Level [EscalationLevel]: [SUBJECT]', EMessage = 'Call [CALLID] is due soon.', " &
            "AENSubject = 'Task [ACTIONTITLE] level [ESCALATIONLEVEL]', AENMessage = 'Task [ACTIONID] of call [CALLID] is late.' WHERE QueueID = @p0", intEscalated)
        Sql("INSERT INTO tbl_QueueEscalations (QueueID, EscalationLevel, AlertTime, Recipients) VALUES (@p0, 1, 60, 'escalate@example.com')", intEscalated)
        ' Logged through the helpdesk library, as the suite logs its calls.
        Dim oCall As New AlreRen.belroLor.Library.CallDetails With {.ConnectionString = strConnect, .CallID = 301, .QueueID = intEscalated, .CallStatusID = 1, .Problem = "Printer on fire", .DueDate = Now.AddMinutes(30)}
        ' No tbl_CallEscalations row is inserted by hand for call 301, unlike 402 in FailingPass,
        ' yet the test reads its Trigger1.
        oCall.SetCallDetails()
        Sql("INSERT INTO tbl_Actions (CallActionID, CallID, ActionStatusID, ActionTitle) VALUES (31, 301, 2, 'Replace toner')")
        ' The trigger is ten minutes past and status 0; the test expects status 1 afterwards and a
        ' single mail even after another pass.
        Sql("INSERT INTO tbl_ActionEscalations (CallActionID, Trigger1, Recipients1, TriggerStatus1) VALUES (31, @p0, 'taskescalate@example.com', 0)", Now.AddMinutes(-10))
        ' Called last, so the first pass finds every row above.
        Run(objMail.SmtpPort)
    End Sub
End Class

Public Class MailOutTests
    Implements IClassFixture(Of MailingPass)

    Private ReadOnly objPass As MailingPass
    ''' <summary>
    ''' Expected in the requester mail; the owner's watch notice body is asserted to be exactly its
    ''' notes, without this footer.
    ''' </summary>
    Private Const strFooter As String = "This mail was sent by belroLor"

    Public Sub New(ByVal objFixture As MailingPass)
        objPass = objFixture
    End Sub

    Private Shared Function Names(ByVal objList As InternetAddressList) As String
        ' Renders each mailbox as "Name <address>", or as the bare address when it has no display
        ' name, joined with ", " to match the expected strings.
        Return String.Join(", ", objList.Mailboxes.Select(Function(m) If(m.Name = "", m.Address, m.Name & " <" & m.Address & ">")))
    End Function

    Private Shared Function Subjects(ByVal objMails As MimeMessage()) As String()
        ' Sorted so that mail arrival order cannot change the comparison.
        Return objMails.Select(Function(m) m.Subject).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub RequesterEntry_IsMailedWithItsCopyAttachmentAndFooter()
        Dim objMail As MimeMessage = Assert.Single(objPass.Mails("jane@example.com"))
        Assert.Equal("Your printer", objMail.Subject)
        Assert.Equal("Helpdesk <helpdesk@localhost>", Names(objMail.From))
        Assert.Equal("boss@example.com", Names(objMail.Cc))
        ' The stored CRLF comes back as <br> and a line feed, and the notes are followed by an
        ' <HR.
        Assert.StartsWith("We have ordered a new drum.<br>" & vbLf & "Regards<HR", objMail.HtmlBody)
        Assert.Contains(strFooter, objMail.HtmlBody)
        Dim objAttachment As MimePart = Assert.Single(objMail.Attachments.OfType(Of MimePart)())
        Assert.Equal("invoice.txt", objAttachment.FileName)
        Dim objBytes As New MemoryStream
        objAttachment.Content.DecodeTo(objBytes)
        Assert.Equal("Hello world", Encoding.ASCII.GetString(objBytes.ToArray()))
        ' No entry is left pending, including 9003 and 9007, which had no address.
        Assert.Equal(0, CInt(ServicePass.Sql("SELECT COUNT(*) FROM tbl_CallAudit WHERE SendMail = 1")))
    End Sub

    <Fact>
    Public Sub ToEntry_GoesToItsListOrWithoutAddressToTheErrorAddress()
        Dim objMail As MimeMessage = Assert.Single(objPass.Mails("jim@example.com"))
        Assert.Equal("Jim <jim@example.com>, ann@example.com", Names(objMail.To))
        Assert.StartsWith("<p>Toner is on its way.</p><HR", objMail.HtmlBody)
        Assert.Single(objPass.Mails("ann@example.com"))
        Assert.Contains("No To: Address Specified - Lost reply", Subjects(objPass.Mails("admin@localhost")))
    End Sub

    <Fact>
    Public Sub OwnerAlerts_DueDateEstimateAndAssignmentGoToTheOwner()
        ' Call-watch notices from queue Watched also reach this owner, so they are filtered out
        ' here and checked in the watcher test.
        Assert.Equal({"Call assigned to you", "Due: Slow laptop", "Estimate passed: Slow laptop"}, Subjects(objPass.Mails("user@localhost")).Where(Function(s) Not s.StartsWith("Call watch")).ToArray())
        Assert.Equal(1, CInt(ServicePass.Sql("SELECT DueDateNotification FROM tbl_Calls WHERE CallID = 102")))
        Assert.Equal(1, CInt(ServicePass.Sql("SELECT EstSolDateNotification FROM tbl_Calls WHERE CallID = 102")))
        Assert.Equal("Call due date notification", ServicePass.Sql("SELECT Description FROM tbl_CallAudit WHERE CallID = 102 AND ActionID = 23"))
        Assert.Equal(0, CInt(ServicePass.Sql("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = 101 AND ActionID IN (23, 24)")))
    End Sub

    <Fact>
    Public Sub FaxEntry_GoesToTheGatewayAddressOfItsNumber()
        Dim objMail As MimeMessage = Assert.Single(objPass.Mails("01234567@fax.localhost"))
        Assert.Equal("Repair order", objMail.Subject)
        ' Only trailing whitespace may follow the notes; no <HR or footer.
        Assert.Equal("Repair order for call 101", objMail.HtmlBody.TrimEnd())
    End Sub

    <Fact>
    Public Sub NegativeActionEntry_IsSentFromItsOwnAddress()
        Dim objMail As MimeMessage = Assert.Single(objPass.Mails("partner@example.com"))
        Assert.Equal("Service Desk <desk@example.com>", Names(objMail.From))
        Assert.Equal("Forwarded", objMail.Subject)
        Assert.Contains("No To: Address Specified - Orphan", Subjects(objPass.Mails("admin@localhost")))
    End Sub

    <Fact>
    Public Sub WatcherNotices_GoToNewCallQueueGroupCallWatchersAndOwnerWithoutFooter()
        Assert.Equal({"Queue watch 201: Call Logged"}, Subjects(objPass.Mails("newcalls@example.com")))
        Assert.Equal({"Queue watch 201: E-mail Update", "Queue watch 201: Updated By E-mail"}, Subjects(objPass.Mails("queuewatch@example.com")))
        Assert.Equal({"Group watch 201: E-mail Update", "Group watch 201: Updated By E-mail"}, Subjects(objPass.Mails("groupwatch@example.com")))
        Assert.Equal({"Call watch 201: E-mail Update", "Call watch 201: Updated By E-mail"}, Subjects(objPass.Mails("callwatch@example.com")))
        ' The owner hears only of the e-mail update from the requester (action 19).
        Dim objOwner As MimeMessage = Assert.Single(objPass.Mails("user@localhost").Where(Function(m) m.Subject.StartsWith("Call watch")))
        Assert.Equal("Call watch 201: Updated By E-mail", objOwner.Subject)
        Assert.Equal("Back up.", objOwner.HtmlBody)
        Assert.Equal("Watched <watched@localhost>", Names(objOwner.From))
    End Sub

    <Fact>
    Public Sub Escalations_CallAndTaskAlertsAreMailedAndMarked()
        ' Once, though the service passes again.
        objPass.NextPass()
        Dim objCall As MimeMessage = Assert.Single(objPass.Mails("escalate@example.com"))
        Assert.Equal("Level 1: Printer on fire", objCall.Subject)
        Assert.StartsWith("Call 301 is due soon.", objCall.HtmlBody)
        Assert.Equal(1, CInt(ServicePass.Sql("SELECT Trigger1 FROM tbl_CallEscalations WHERE CallID = 301")))
        Assert.Equal("Call escalation notification - level 1", ServicePass.Sql("SELECT Description FROM tbl_CallAudit WHERE CallID = 301 AND ActionID = 29"))
        Dim objTask As MimeMessage = Assert.Single(objPass.Mails("taskescalate@example.com"))
        Assert.Equal("Task Replace toner level 1", objTask.Subject)
        Assert.StartsWith("Task 31 of call 301 is late.", objTask.HtmlBody)
        Assert.Equal(1, CInt(ServicePass.Sql("SELECT TriggerStatus1 FROM tbl_ActionEscalations WHERE CallActionID = 31")))
    End Sub

    <Fact>
    Public Sub Heartbeat_IsStampedAfterThePass()
        Dim datStamp As Date = CDate(ServicePass.Sql("SELECT BelroLorMailOut FROM tbl_ServiceState WHERE RecID = 1"))
        ' Allows a stamp up to five minutes old or up to a minute ahead of this clock.
        Assert.InRange(datStamp, Now.AddMinutes(-5), Now.AddMinutes(1))
        Assert.Contains("Branding Enabled", objPass.Log())
    End Sub
End Class

''' <summary>Mail to an SMTP port where nothing listens, with a stored licence key that does not enable escalations.</summary>
Public Class FailingPass
    Inherits ServicePass

    Public Sub New()
        Setting("codebase", "0")
        ' A key that the test expects to be logged as disabling system escalations.
        Sql("UPDATE tbl_SystemSettings SET LicenseKey = 'NOT-A-LICENCE-KEY' WHERE RecNum = 1")
        NewCall(401, 1, "Mouse broken", DBNull.Value, DBNull.Value)
        Entry(9101, 401, 26, "Mail to contact", "", "jim@example.com", "", "Undeliverable", "Nobody listens.")
        Dim intQueueID As Integer = NewQueue("Gated", "gated@localhost")
        Sql("UPDATE tbl_Queues SET ESubject = 'Level [EscalationLevel]', EMessage = 'Call [CALLID] is due soon.' WHERE QueueID = @p0", intQueueID)
        Sql("INSERT INTO tbl_QueueEscalations (QueueID, EscalationLevel, AlertTime, Recipients) VALUES (@p0, 1, 60, 'gated@example.com')", intQueueID)
        NewCall(402, intQueueID, "Keyboard on fire", Now.AddMinutes(30), DBNull.Value)
        ' Trigger1 starts at 0; the test checks that it is still 0 afterwards.
        Sql("INSERT INTO tbl_CallEscalations (CallID, Trigger1) VALUES (402, 0)")
        Try
            ' Nothing listens on this port, so SMTP delivery of entry 9101 fails.
            Run(StandIn.FreePort())
        Finally
            ' Runs even if Run throws, so the shared database does not keep the key; MailingPass
            ' clears it as well.
            Sql("UPDATE tbl_SystemSettings SET LicenseKey = NULL WHERE RecNum = 1")
        End Try
    End Sub
End Class

Public Class MailOutFailureTests
    Implements IClassFixture(Of FailingPass)

    Private ReadOnly objPass As FailingPass

    Public Sub New(ByVal objFixture As FailingPass)
        objPass = objFixture
    End Sub

    <Fact>
    Public Sub FailedDelivery_LeavesAMailDeliveryErrorEntry()
        ' A failed delivery is expected to add an ActionID 19 row that copies To and Subject, ends
        ' with the original notes after a rule, and has SendMail 0; entry 9101 itself must be
        ' cleared.
        Dim objRow As DataRow = Assert.Single(StandIn.Rows(ServicePass.strConnect, "SELECT Description, MailTo, Subject, Notes, SendMail FROM tbl_CallAudit WHERE CallID = 401 AND ActionID = 19").Cast(Of DataRow)())
        Assert.Equal("Mail Delivery Error", objRow("Description"))
        Assert.Equal("jim@example.com", objRow("MailTo"))
        Assert.Equal("Undeliverable", objRow("Subject"))
        Assert.EndsWith("<br><hr><br>Nobody listens.", CStr(objRow("Notes")))
        Assert.Equal(0, CInt(objRow("SendMail")))
        Assert.Equal(0, CInt(ServicePass.Sql("SELECT SendMail FROM tbl_CallAudit WHERE ActionCount = 9101")))
        Assert.Empty(objPass.Mails("jim@example.com"))
    End Sub

    <Fact>
    Public Sub LicenceKeyWithoutTheEscalationModule_TurnsEscalationsOff()
        Assert.Contains("License Check - System Escalations Disabled", objPass.Log())
        Assert.Equal(0, CInt(ServicePass.Sql("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = 402")))
        Assert.Equal(0, CInt(ServicePass.Sql("SELECT Trigger1 FROM tbl_CallEscalations WHERE CallID = 402")))
    End Sub
End Class
