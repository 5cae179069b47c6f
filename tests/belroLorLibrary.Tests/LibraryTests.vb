Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports AlreRen.belroLor.Library
Imports Xunit

''' <summary>
''' The helpdesk library (010) against the helpdesk database on the SQL Server stand-in, used as the
''' services use it.
''' </summary>
Public Class LibraryTests
    ''' <summary>
    ''' The database facts all share this connection string and its database. They therefore create
    ''' their own calls and compare counters against values read just before, never against fixed
    ''' numbers.
    ''' </summary>
    Private Shared ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    ''' <summary>
    ''' This points at port 1 on the local host with a two-second connect timeout. The failure-path
    ''' facts use it so that opening a connection fails quickly and the library's error result can
    ''' be checked.
    ''' </summary>
    Private Const strNoDatabase As String = "Server=127.0.0.1,1;Database=BelroLor;User Id=sa;Password=sa;Connect Timeout=2"

    Private Shared Function RunSql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    ''' <summary>
    ''' Takes the next call number from Get_NewCall(True) and saves a call with fixed lookup IDs.
    ''' Those IDs must exist in the seeded lookup tables, because the save-and-load fact reads their
    ''' names back as "Support", "Request", "Software" and "System Administrator".
    ''' </summary>
    Private Shared Function NewCall(ByVal strProblem As String) As CallDetails
        Dim oSystemTools As New SystemTools With {.ConnectionString = strConnect}
        Dim oCall As New CallDetails With {.ConnectionString = strConnect, .CallID = oSystemTools.Get_NewCall(True), .Problem = strProblem,
            .QueueID = 1, .CallStatusID = 1, .CallTypeID = 2, .UserID = 1, .Key1 = 2, .ReqEmail = "jane@example.com",
            .DueDate = #12/25/2026 2:30:00 PM#, .OpenNotificationOnLog = True}
        ' Asserting the save here makes a failed insert show up in the helper, not later as a
        ' missing call.
        Assert.True(oCall.SetCallDetails())
        Return oCall
    End Function

    <Fact>
    Public Sub GlobalSettings_LoadsSettingsAndLabels()
        ' Gives one label a custom text and clears another, so that both the custom text and the
        ' fallback for a NULL custom label are exercised.
        RunSql("UPDATE tbl_SystemLabels SET CustomLabel = 'Ticket' WHERE SystemLabel = 'SysLabel1'")
        RunSql("UPDATE tbl_SystemLabels SET CustomLabel = NULL WHERE SystemLabel = 'SysLabel3'")
        Dim oSettings As New GlobalSettings With {.ConnectionString = strConnect}

        ' Each setting is converted to its own type: MaxLogFileSize stays a string, Region is
        ' numeric and CallEscalation is boolean.
        Assert.True(oSettings.LoadGlobalSettings())
        Assert.Equal("/tmp/BelroLor/", oSettings.TempFolder)
        Assert.Equal("[Call #", oSettings.CallTagPrefix)
        Assert.Equal("4096", oSettings.MaxLogFileSize)
        Assert.Equal(1, oSettings.Region)
        Assert.True(oSettings.CallEscalation)
        Assert.Equal("Server=127.0.0.1,14330;Database=VFCT;uid=sa;pwd=sa", oSettings.FCTDSN)
        Assert.Equal("Ticket", oSettings.SysLabels("SysLabel1"))
        ' With its custom label NULL, SysLabel3 still comes back as "Problem", so the loader falls
        ' back to a non-custom text.
        Assert.Equal("Problem", oSettings.SysLabels("SysLabel3"))
        ' The count of 19 includes SysLabel3, so a label is kept in the dictionary whether or not
        ' it has a custom text.
        Assert.Equal(19, oSettings.SysLabels.Count)
    End Sub

    <Fact>
    Public Sub GlobalSettings_ReportsADatabaseItCannotRead()
        Dim oSettings As New GlobalSettings With {.ConnectionString = strNoDatabase}
        Try
            ' Against an unreachable server, LoadGlobalSettings is expected to return False rather
            ' than throw.
            Assert.False(oSettings.LoadGlobalSettings())
        Finally
            ' Puts the working connection string back whether or not the assertion passed.
            oSettings.ConnectionString = strConnect
        End Try
    End Sub

    <Fact>
    Public Sub CallDetails_SavesACallAndLoadsItBackWithItsNames()
        Dim oCall As CallDetails = NewCall("Printer jam")
        ' The second save reuses the same CallID. The COUNT(*) check at the end proves that it
        ' updated the existing row and added none.
        oCall.CallStatusID = 7
        Assert.True(oCall.SetCallDetails())

        ' Only the ID is set on this object, so every value asserted below must come from the
        ' database and not from the instance that saved it.
        Dim oLoaded As New CallDetails With {.ConnectionString = strConnect, .CallID = oCall.CallID}
        Assert.True(oLoaded.GetCallDetails())
        Assert.Equal("Printer jam", oLoaded.Problem)
        Assert.Equal(#12/25/2026 2:30:00 PM#, oLoaded.DueDate)
        Assert.True(oLoaded.OpenNotificationOnLog)
        ' Status 7, set before the second save, loads by its name. This shows the update reached
        ' the stored row.
        Assert.Equal("Re-Opened", oLoaded.CallStatus)
        Assert.Equal("Support", oLoaded.QueueName)
        Assert.Equal("Request", oLoaded.CallType)
        Assert.Equal("Software", oLoaded.Key1Text)
        Assert.Equal("System Administrator", oLoaded.UserFullName)
        Assert.Equal(1, CInt(RunSql("SELECT COUNT(*) FROM tbl_Calls WHERE CallID = @p0", oCall.CallID)))
    End Sub

    <Fact>
    Public Sub CallDetails_FindsNoCallThatIsNotThere()
        ' No row is expected under 999999. GetCallDetails reports the miss by returning False, not
        ' by throwing.
        Dim oCall As New CallDetails With {.ConnectionString = strConnect, .CallID = 999999}
        Assert.False(oCall.GetCallDetails())
    End Sub

    <Fact>
    Public Sub ActionDetails_AddsAnAuditEntryAndReturnsItsActionCount()
        Dim oCall As CallDetails = NewCall("Audit")
        Dim oActionDetails As New ActionDetails With {.ConnectionString = strConnect}

        ' Each write returns the ActionCount given to the new audit row.
        Dim intFirst As Integer = oActionDetails.Update_AuditLog(oCall.CallID, 0, 0, 21, 1, "Call open confirmation", "", "jane@example.com", "", "", "Logged", "Body", "", 0, 0, 1, 1)
        Dim intSecond As Integer = oActionDetails.Update_AuditLog(oCall.CallID, 0, 0, 5, 1, "Due date updated", "", "", "", "", "", "", "", 0, 0, 0, 1)

        Assert.True(intFirst > 0)
        ' A second entry for the same call gets exactly the next number after the first.
        Assert.Equal(intFirst + 1, intSecond)
        ' Finds the first row by its returned ActionCount. It checks that action 21 was stored
        ' with its mail address and the send-mail flag set.
        Assert.Equal("jane@example.com", RunSql("SELECT MailTo FROM tbl_CallAudit WHERE ActionCount = @p0 AND ActionID = 21 AND SendMail = 1", intFirst))
    End Sub

    <Fact>
    Public Sub ActionDetails_ReturnsMinusOneWhenTheEntryCannotBeWritten()
        Dim oActionDetails As New ActionDetails With {.ConnectionString = strNoDatabase}
        ' With no reachable server the method returns -1 instead of throwing. Callers can tell
        ' this apart from a real count, which is above zero.
        Assert.Equal(-1, oActionDetails.Update_AuditLog(1, 0, 0, 20, 1, "", "", "", "", "", "", "", "", 0, 0, 1, 1))
    End Sub

    <Fact>
    Public Sub SystemTools_HandsOutTheNextCallAndTaskNumbers()
        Dim oSystemTools As New SystemTools With {.ConnectionString = strConnect}

        Dim intCall As Integer = oSystemTools.Get_NewCall(True)
        Dim intTask As Integer = oSystemTools.Get_NewCallAction(True)
        ' On the master site (SiteID 0) the local counters are the master ones.
        Assert.Equal(intCall + 1, oSystemTools.Get_NewCall(False))
        ' True draws from the master counter and False from the local one. Because both are the
        ' same counter on the master site, the False call continues one past the number the True
        ' call returned.
        Assert.Equal(intTask + 1, oSystemTools.Get_NewCallAction(False))
        ' Counter row 1 holds intTask + 1, the last task number handed out, so each of the two
        ' calls advanced it by one.
        Assert.Equal(intTask + 1, CInt(RunSql("SELECT CallActionID FROM tbl_Counters WHERE RecID = 1")))
    End Sub

    <Fact>
    Public Sub MailUtil_ReplacesTheTagsWithTheCallsValues()
        Dim oCall As CallDetails = NewCall("Screen flicker")
        Dim oMailUtil As New MailUtil With {.ConnectionString = strConnect}
        ' The task object is never saved and has no connection string; ParseActionMailText only
        ' reads its fields in memory.
        Dim oTask As New CallActionDetails With {.CallActionID = 12, .ActionTitle = "Replace cable"}

        Assert.True(oMailUtil.GetCallDetails(oCall.CallID))
        ' Tags match without regard to case: [SUBJECT] and [subject] both become the problem text,
        ' [UNKNOWN] is left as it is, and with argument 2 the due date is written day-first.
        Assert.Equal("Call " & oCall.CallID & ": Screen flicker (Re: Screen flicker) in Support, due 25/12/2026 2:30:00 PM. [UNKNOWN]",
            oMailUtil.ParseMailText("Call [CallID]: [SUBJECT] (Re: [subject]) in [QueueName], due [DUEDATE]. [UNKNOWN]", 2))
        ' The ID and title come from the task, and the escalation level 3 comes from the last
        ' argument.
        Assert.Equal("Task 12 Replace cable, level 3", oMailUtil.ParseActionMailText(oTask, "Task [ACTIONID] [ACTIONTITLE], level [ESCALATIONLEVEL]", 2, 3))
    End Sub

    <Fact>
    Public Sub MailUtil_PutsTextInsideTheHtmlBody()
        Dim oMailUtil As New MailUtil

        ' PrefixToHTML inserts its text just after the opening BODY tag and keeps the tag's
        ' attributes. AppendToHTML inserts its text just before the closing BODY tag.
        Assert.Equal("<html><BODY class=x>Error<hr>Hi<p>Footer</p></BODY></html>",
            oMailUtil.AppendToHTML(oMailUtil.PrefixToHTML("<html><BODY class=x>Hi</BODY></html>", "Error<hr>"), "<p>Footer</p>"))
        ' Without a BODY tag, both methods fall back to plainly prepending or appending the text.
        Assert.Equal("Error<hr>Hi<p>Footer</p>", oMailUtil.AppendToHTML(oMailUtil.PrefixToHTML("Hi", "Error<hr>"), "<p>Footer</p>"))
    End Sub

    <Fact>
    Public Sub Logging_RotatesALogPastItsSize()
        ' A folder with a unique name keeps separate runs apart; the Finally block deletes it with
        ' all its contents.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim strLog As String = Path.Combine(strFolder, "BelroLorMailInLog.txt")
        Directory.CreateDirectory(strFolder)
        Try
            Logging.CreateLogFile(strLog)
            ' Each write ends the line with vbCrLf, so these 1020 characters make 1022 bytes,
            ' still under a 1 KB limit.
            Logging.WriteToLogFile(strLog, New String("x"c, 1020))
            ' Below the limit, Check_LogFile returns False and leaves the log untouched.
            Assert.False(Logging.Check_LogFile(strLog, 1))

            Logging.WriteToLogFile(strLog, "past one kilobyte")
            ' Once the file passes 1024 bytes, the check returns True, moves the contents to a
            ' .bak file with the same base name and leaves an empty log behind.
            Assert.True(Logging.Check_LogFile(strLog, 1))
            Assert.Equal("", File.ReadAllText(strLog))
            Assert.EndsWith("past one kilobyte" & vbCrLf, File.ReadAllText(Path.Combine(strFolder, "BelroLorMailInLog.bak")))
        Finally
            Directory.Delete(strFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub DBTools_WritesDatesInTheDatabaseFormatWhateverTheCulture()
        Dim objCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Under de-DE, a plain ToString would turn each "/" in the format into the culture's
        ' separator ".". The expected "2026/12/15" therefore shows the formatter ignores the
        ' thread culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            ' DBDateFormat is set through the class name, so it is shared and applies to every
            ' later caller in the process.
            DBTools.DBDateFormat = "yyyy/MM/dd HH:mm:ss"
            Assert.Equal("2026/12/15 14:05:09", DBTools.DBDateWriteFormat(#12/15/2026 2:05:09 PM#))
        Finally
            ' Restores the thread's culture even when the assertion fails, so later tests on this
            ' thread see their usual formatting.
            Thread.CurrentThread.CurrentCulture = objCulture
        End Try
    End Sub

    <Fact>
    Public Sub ApplicationLicense_EnablesNoModuleWithoutAStoredKey()
        Dim oLicense As New ApplicationLicense With {.ConnectionString = strConnect}

        ' With no key stored in the seeded database, GetLicenseKey returns False, and no module is
        ' enabled either.
        Assert.False(oLicense.GetLicenseKey())
        Assert.False(oLicense.CheckModule(7))
    End Sub
End Class
