Imports System.Linq
Imports Xunit

''' <summary>
''' Stores the schedules, templates and dormant calls of the tests below, then starts the scheduler service (009)
''' under mono-service against the stand-in, once for them all. Every schedule's NextDate is the last whole minute (the
''' weekly one's on the last Saturday), so the first tick (5 s, the servicerefresh setting) finds them all due, and the
''' next dates it writes are in the future.
''' </summary>
Public Class SchedulerRun
    Implements IDisposable

    ''' <summary>
    ''' Shared by the service start and every query the tests make through this fixture.
    ''' </summary>
    Public ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    Public ReadOnly datBase As Date
    Private ReadOnly objService As ServiceRun

    Public Sub New()
        Dim datNow As Date = Now
        ' The current time cut to the whole minute, then one minute back: 14:37:25 gives 14:36:00.
        datBase = New Date(datNow.Year, datNow.Month, datNow.Day, datNow.Hour, datNow.Minute, 0).AddMinutes(-1)
        objService = New ServiceRun("009_BelroLorScheduler/src/bin/Debug", "BelroLorScheduler.exe", strConnect)
        RunSql("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = 'servicerefresh'", "5")
        RunSql("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = 'fctdsn'", "127.0.0.1," & StandIn.Port())
        ' The service folder with a trailing slash, so that names appended to it land inside it.
        RunSql("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = 'tempfolder'", objService.Folder & "/")
        ' Queue 2 gives priority 2 a due date 90 minutes after the call is logged.
        RunSql("INSERT INTO tbl_Queues (QueueName, OpenConfirmationOnAutoLog, CAASubject, CAAMessage, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays) " &
               "VALUES ('Servers', 1, 'Assigned to you', 'Please look at [SUBJECT].', 8, 0, 17, 0, 0)")
        ' The row for priority 2, the priority the Daily template is given below.
        RunSql("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (2, 2, 90, 1)")
        ' Expected to produce the ActionID 21 entry "Logged: Daily check [Call #id]".
        RunSql("INSERT INTO tbl_OpenConfirmation (QueueID, Subject, Message) VALUES (2, 'Logged: [SUBJECT]', 'We have logged it.')")
        Dim intDaily As Integer = NewTemplate("Daily check", 2)
        ' The template was written long before: its call is still entered when it is logged.
        RunSql("UPDATE tbl_CallTemplates SET PriorityID = 2, UserID = 2, Key1 = 1, Key2 = 2, Key3 = 1, DateEntered = @p1 WHERE TemplateID = @p0", intDaily, datBase.AddYears(-1))
        ' The template action rows below name ActionTemplateID 1 and 2 literally, so these two
        ' must be the first action templates stored.
        RunSql("INSERT INTO tbl_ActionTemplates (TemplateName, ActionTitle, ActionStatusID) VALUES ('Read', 'Read the log', 2)")
        RunSql("INSERT INTO tbl_ActionTemplates (TemplateName, ActionTitle, ActionStatusID) VALUES ('Report', 'Report back', 2)")
        ' Relative to 1 with 3600 gives a task due an hour after the call is entered; relative to
        ' 2 with -600 gives one due ten minutes before the call's due date.
        RunSql("INSERT INTO tbl_RecordTemplatesActions (TemplateID, ActionTemplateID, InstanceID, RelativeToID, RelativeToValue) VALUES (@p0, 1, 1, 1, 3600)", intDaily)
        RunSql("INSERT INTO tbl_RecordTemplatesActions (TemplateID, ActionTemplateID, InstanceID, RelativeToID, RelativeToValue) VALUES (@p0, 2, 1, 2, -600)", intDaily)
        ' The daily test expects this form in the VFCT database, joined to its status row.
        RunSql("INSERT INTO tbl_RecordTemplatesForms (TemplateID, RecordTypeID, FormID, InstanceID) VALUES (@p0, 1, 1, 1)", intDaily)

        ' Frequency 1, every 2, so the expected next date is two days on.
        NewSchedule("Daily", intDaily, 1, 2, 1, datBase)
        ' Steps back to the latest Saturday: (DayOfWeek + 1) Mod 7 is 0 on a Saturday and 4 on a
        ' Wednesday (3), which goes back to the Saturday four days earlier.
        Dim datSaturday As Date = datBase.AddDays(-((datBase.DayOfWeek + 1) Mod 7))
        NewSchedule("Weekly", NewTemplate("Weekly check", 1), 2, 2, 2, datSaturday)
        ' Repeat 1 with RepeatCount 0: the test expects a count of 1 and the schedule switched off
        ' after this run.
        RunSql("UPDATE tbl_CallSchedules SET Tue = 1, Sat = 1, Repeat = 1, RepeatCount = 0 WHERE ScheduleName = 'Weekly'")
        NewSchedule("Monthly day", NewTemplate("Monthly day check", 1), 3, 1, 3, datBase)
        ' The end date is the same as the next date, so this run is the schedule's last.
        RunSql("UPDATE tbl_CallSchedules SET DayNum = @p0, EndDate = @p1 WHERE ScheduleName = 'Monthly day'", datBase.Day, MonthlyDayNext())
        NewSchedule("Monthly nth", NewTemplate("Monthly nth check", 1), 3, 1, 1, datBase)
        ' Week 2, day 3 (Tuesday, as with VB's Weekday, where Sunday is 1), which SecondTuesday
        ' mirrors in the test.
        RunSql("UPDATE tbl_CallSchedules SET WeekOfMonth = 2, DayOfWeek = 3 WHERE ScheduleName = 'Monthly nth'")
        ' No template: the test expects no call, though the next date still moves a day on.
        NewSchedule("No template", DBNull.Value, 1, 1, 1, datBase)
        ' Without an interval there is no next date: the daily one has no weekday flag, the monthly one is due on its day.
        NewSchedule("No interval", NewTemplate("No interval check", 1), 1, 0, 1, datBase)
        NewSchedule("Monthly no interval", NewTemplate("Monthly no interval check", 1), 3, 0, 1, datBase)
        ' The first occurrence of base's own weekday; the test expects NextDate to stay at
        ' datBase.
        RunSql("UPDATE tbl_CallSchedules SET WeekOfMonth = 1, DayOfWeek = @p0 WHERE ScheduleName = 'Monthly no interval'", Weekday(datBase))
        NewSchedule("Ended", NewTemplate("Ended check", 1), 1, 1, 3, datBase)
        ' The end date is an hour after base. This must stay the last schedule stored, because
        ' Schedule waits for it to be switched off.
        RunSql("UPDATE tbl_CallSchedules SET EndDate = @p0 WHERE ScheduleName = 'Ended'", datBase.AddHours(1))

        ' Status 8 is the dormant status; call 900 was entered a day ago and is expected to wake.
        RunSql("INSERT INTO tbl_Calls (CallID, CallStatusID, Subject, QueueID, DateEntered) VALUES (900, 8, 'Wake me', 1, @p0)", datBase.AddDays(-1))
        ' Entered a day ahead, so it is expected to stay dormant with no audit entry.
        RunSql("INSERT INTO tbl_Calls (CallID, CallStatusID, Subject, QueueID, DateEntered) VALUES (901, 8, 'Not yet', 1, @p0)", Now.AddDays(1))
        ' Started only after every row exists, so the first tick sees them all.
        objService.Start()
    End Sub

    Public Function RunSql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    ''' <summary>The rows of a query on one database (BelroLor or VFCT).</summary>
    Public Function Rows(ByVal strDatabase As String, ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRowCollection
        ' The database name picks the connection string, so VFCT rows can be read as well as
        ' BelroLor ones.
        Return StandIn.Rows(StandIn.ConnectionString(strDatabase), strSQL, objValues)
    End Function

    ''' <summary>
    ''' The schedule's row once the first tick has written the schedules back (in ScheduleID order, after all their
    ''' calls): the last one stored, "Ended", is then switched off.
    ''' </summary>
    Public Function Schedule(ByVal strName As String) As DataRow
        Const strSQL As String = "SELECT NextDate, ScheduleStatus, RepeatCount FROM tbl_CallSchedules WHERE ScheduleName = @p0"
        ' If "Ended" is never switched off, the wait fails after 60 with "the first tick".
        WaitFor(Function() Not CBool(Rows("BelroLor", strSQL, "Ended")(0)("ScheduleStatus")), "the first tick")
        Return Rows("BelroLor", strSQL, strName)(0)
    End Function

    Public Sub WaitFor(ByVal objCondition As Func(Of Boolean), ByVal strWhat As String)
        objService.WaitFor(objCondition, 60, strWhat)
    End Sub

    Public Function CallsWithSubject(ByVal strSubject As String) As DataRowCollection
        Return Rows("BelroLor", "SELECT CallID, CallStatusID, QueueID, PriorityID, UserID, DateEntered, DueDate FROM tbl_Calls WHERE Subject = @p0", strSubject)
    End Function

    Public Function MonthlyDayNext() As Date
        Dim datMonth As Date = New Date(datBase.Year, datBase.Month, 1).AddMonths(1)
        ' The same day next month, capped at that month's length, with base's time: Jan 31 10:05
        ' gives Feb 1 plus 27 days, Feb 28 10:05 (in a non-leap year).
        Return datMonth.AddDays(Math.Min(datBase.Day, Date.DaysInMonth(datMonth.Year, datMonth.Month)) - 1) + datBase.TimeOfDay
    End Function

    Private Function NewTemplate(ByVal strSubject As String, ByVal intQueueID As Integer) As Integer
        ' The name is stored as the subject too, so CallsWithSubject finds a template's calls by
        ' its name; the id is read back by that name, which must be unique.
        RunSql("INSERT INTO tbl_CallTemplates (TemplateName, HDUserID, CallType, CallStatusID, Subject, PriorityID, QueueID) VALUES (@p0, 1, 1, 1, @p0, 4, @p1)", strSubject, intQueueID)
        Return CInt(RunSql("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", strSubject))
    End Function

    Private Sub NewSchedule(ByVal strName As String, ByVal objTemplateID As Object, ByVal intFrequency As Integer, ByVal intEvery As Integer, ByVal intEndDateStatus As Integer, ByVal datNext As Date)
        ' Every schedule starts active (status 1); the arguments bind in the order they are
        ' passed, so datNext is @p2.
        RunSql("INSERT INTO tbl_CallSchedules (ScheduleName, TemplateID, ScheduleStatus, NextDate, Frequency, Every, EndDateStatus) VALUES (@p0, @p1, 1, @p2, @p3, @p4, @p5)",
               strName, objTemplateID, datNext, intFrequency, intEvery, intEndDateStatus)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objService.Dispose()
    End Sub
End Class

''' <summary>
''' The scheduler service (009) as it runs: due schedules create calls from their templates, dormant calls wake.
''' </summary>
Public Class SchedulerTests
    Implements IClassFixture(Of SchedulerRun)

    Private ReadOnly objRun As SchedulerRun

    Public Sub New(ByVal objFixture As SchedulerRun)
        objRun = objFixture
    End Sub

    <Fact>
    Public Sub DailySchedule_LogsTheCallWithItsEntriesFormsAndTasks()
        CheckSchedule("Daily", objRun.datBase.AddDays(2), True, "Daily check", 1)
        Dim objCalls As DataRowCollection = objRun.CallsWithSubject("Daily check")
        Dim intCallID As Integer = CInt(objCalls(0)("CallID"))
        Dim datEntered As Date = CDate(objCalls(0)("DateEntered"))
        Dim datDue As Date = CDate(objCalls(0)("DueDate"))
        Assert.InRange(datEntered, objRun.datBase, Now)
        ' Status, queue, priority and user come from the Daily template's update, not from
        ' NewTemplate's defaults.
        Assert.Equal({1, 2, 2, 2}, {CInt(objCalls(0)("CallStatusID")), CInt(objCalls(0)("QueueID")), CInt(objCalls(0)("PriorityID")), CInt(objCalls(0)("UserID"))})
        ' Due 90 minutes after entry, with up to 10 seconds short allowed.
        Assert.InRange((datDue - datEntered).TotalSeconds, 90 * 60 - 10, 90 * 60)

        Dim objAudit As DataRowCollection = objRun.Rows("BelroLor", "SELECT ActionID, Subject, Description, SendMail FROM tbl_CallAudit WHERE CallID = @p0 ORDER BY ActionCount", intCallID)
        ' Logged, open confirmation, then assignment alert, in ActionCount order.
        Assert.Equal({20, 21, 25}, {CInt(objAudit(0)("ActionID")), CInt(objAudit(1)("ActionID")), CInt(objAudit(2)("ActionID"))})
        Assert.Contains("Problem: Daily check" & vbCrLf, CStr(objAudit(0)("Description")))
        Assert.Contains("Sub-Category: Server" & vbCrLf, CStr(objAudit(0)("Description")))
        Assert.Equal("Logged: Daily check [Call #" & intCallID & "]", CStr(objAudit(1)("Subject")))
        Assert.Equal("Assigned to you [Call #" & intCallID & "]", CStr(objAudit(2)("Subject")))
        Assert.All(objAudit.Cast(Of DataRow), Sub(objRow) Assert.Equal(1, CInt(objRow("SendMail"))))

        ' A form counts only if a status row matches it on form, record and instance.
        Dim objForms As DataRowCollection = objRun.Rows("VFCT", "SELECT f.FormID, f.RecordTypeID, f.InstanceID FROM tbl_RecordForms f INNER JOIN tbl_VFCTFormStatus s ON s.FormID = f.FormID AND s.ResponseID = f.RecordID AND s.InstanceID = f.InstanceID WHERE f.RecordID = @p0", intCallID)
        Assert.Equal(1, objForms.Count)
        Assert.Equal({1, 1, 1}, {CInt(objForms(0)("FormID")), CInt(objForms(0)("RecordTypeID")), CInt(objForms(0)("InstanceID"))})

        Dim objTasks As DataRowCollection = objRun.Rows("BelroLor", "SELECT a.ActionTitle, a.DueDate FROM tbl_Actions a INNER JOIN tbl_ActionEscalations e ON e.CallActionID = a.CallActionID WHERE a.CallID = @p0 ORDER BY a.ActionTitle", intCallID)
        Assert.Equal(2, objTasks.Count)
        Assert.Equal("Read the log", CStr(objTasks(0)("ActionTitle")))
        Assert.Equal(datEntered.AddSeconds(3600), CDate(objTasks(0)("DueDate")))
        Assert.Equal("Report back", CStr(objTasks(1)("ActionTitle")))
        ' The second task is due relative to the call's due date, not its entry.
        Assert.Equal(datDue.AddSeconds(-600), CDate(objTasks(1)("DueDate")))
    End Sub

    <Fact>
    Public Sub WeeklySchedule_LastRepeat_LogsItsCallAndSwitchesOff()
        ' Tuesday and Saturday every 2 weeks, from a Saturday (the last chosen day): the Tuesday 2 weeks on, 10 days later.
        Dim datSaturday As Date = objRun.datBase.AddDays(-((objRun.datBase.DayOfWeek + 1) Mod 7))
        ' RepeatCount moves from 0 to 1 on this run.
        Assert.Equal(1, CInt(CheckSchedule("Weekly", datSaturday.AddDays(10), False, "Weekly check", 1)("RepeatCount")))
    End Sub

    <Fact>
    Public Sub MonthlyByDayNumber_OnItsEndDate_LogsTheLastCall()
        CheckSchedule("Monthly day", objRun.MonthlyDayNext(), False, "Monthly day check", 1)
    End Sub

    <Fact>
    Public Sub MonthlyByNthWeekday_MovesToTheNextSecondTuesday()
        Dim datExpected As Date = SecondTuesday(objRun.datBase)
        ' If the second Tuesday of base's month is not after base's day, next month's is expected.
        If datExpected.Date <= objRun.datBase.Date Then datExpected = SecondTuesday(objRun.datBase.AddMonths(1))
        CheckSchedule("Monthly nth", datExpected, True, "Monthly nth check", 1)
    End Sub

    <Fact>
    Public Sub SchedulesWithoutTemplateIntervalOrPastTheirEnd_LogNoCall()
        CheckSchedule("No template", objRun.datBase.AddDays(1), True, "", 0)
        ' Without an interval, the test expects NextDate to stay at datBase and no call.
        CheckSchedule("No interval", objRun.datBase, True, "No interval check", 0)
        CheckSchedule("Monthly no interval", objRun.datBase, True, "Monthly no interval check", 0)
        CheckSchedule("Ended", objRun.datBase, False, "Ended check", 0)
        ' CallID < 900 leaves out the dormant calls; the four are Daily, Weekly, Monthly day and
        ' Monthly nth.
        Assert.Equal(4, CInt(objRun.RunSql("SELECT COUNT(*) FROM tbl_Calls WHERE CallID < 900")))
    End Sub

    <Fact>
    Public Sub DormantCall_ReopensWhenItsDateHasCome()
        ' Waits for the wake-up entry, since the schedule wait says nothing about dormant calls.
        objRun.WaitFor(Function() CInt(objRun.RunSql("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = 900")) > 0, "call 900 to wake")
        Assert.Equal(1, CInt(objRun.RunSql("SELECT CallStatusID FROM tbl_Calls WHERE CallID = 900")))
        Dim objAudit As DataRowCollection = objRun.Rows("BelroLor", "SELECT ActionID, Description, SendMail FROM tbl_CallAudit WHERE CallID = 900")
        Assert.Equal(1, objAudit.Count)
        Assert.Equal(17, CInt(objAudit(0)("ActionID")))
        Assert.Equal("Call Status changed from Dormant to New", CStr(objAudit(0)("Description")))
        Assert.Equal(1, CInt(objAudit(0)("SendMail")))

        Assert.Equal(8, CInt(objRun.RunSql("SELECT CallStatusID FROM tbl_Calls WHERE CallID = 901")))
        Assert.Equal(0, CInt(objRun.RunSql("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = 901")))
        ' The scheduler's heartbeat column is expected to hold a date.
        Assert.IsType(Of Date)(objRun.RunSql("SELECT BelroLorScheduler FROM tbl_ServiceState WHERE RecID = 1"))
    End Sub

    ''' <summary>Checks the schedule's row after the first tick, and the number of calls with its template's subject.</summary>
    Private Function CheckSchedule(ByVal strName As String, ByVal datNext As Date, ByVal blnActive As Boolean, ByVal strSubject As String, ByVal intCalls As Integer) As DataRow
        Dim objSchedule As DataRow = objRun.Schedule(strName)
        ' Exact match, seconds included, so the expected dates keep datBase's time of day.
        Assert.Equal(datNext, CDate(objSchedule("NextDate")))
        Assert.Equal(blnActive, CBool(objSchedule("ScheduleStatus")))
        Assert.Equal(intCalls, objRun.CallsWithSubject(strSubject).Count)
        Return objSchedule
    End Function

    Private Shared Function SecondTuesday(ByVal datInMonth As Date) As Date
        Dim datFirst As Date = New Date(datInMonth.Year, datInMonth.Month, 1) + datInMonth.TimeOfDay
        ' Days to the first Tuesday, plus a week: a month beginning on a Friday (5) gives (2 - 5 +
        ' 7) Mod 7 = 4, the 5th, so the 12th.
        Return datFirst.AddDays((DayOfWeek.Tuesday - datFirst.DayOfWeek + 7) Mod 7 + 7)
    End Function
End Class
