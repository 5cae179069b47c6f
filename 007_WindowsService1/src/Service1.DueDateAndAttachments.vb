' Computes task due dates from per-queue working hours and per-priority response times, stores
' inbound email attachments against a call, updates and reads call status, and splits a
' requester's name into first and last parts. Database work goes through the Enterprise Library
' SqlDatabase helper, built from the class-level connection string strConnect. Get_DueDate reads
' tbl_Queues and tbl_QueueDueDates, then either spreads the response time over weekday working
' minutes, formatting times with MinsToTime, or adds a flat number of minutes. Process_Attachments
' cleans each attachment name with Correct_Filename, saves the part to a temporary file, reads it
' back as bytes and hands them to Add_Attachment, which inserts a row into tbl_CallAuditAttach.
' Every method writes progress lines to the debug log named by strDebugLogFileName.
Imports AlreRen.belroLor.Library
Imports Quiksoft.EasyMail.Parse
Imports System.IO
Imports System.Net.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Class-level variables.."

#End Region

    ''' <summary>
    ''' Returns the due date for a call made at datCallDate. If the queue hours, the priority row or
    ''' a positive relative response time is missing, no due string is built and the result is the
    ''' current time moved by intTimeShift. The shift affects only that fallback, never the date
    ''' calculated from datCallDate.
    ''' </summary>
    Public Function Get_DueDate(ByVal intQueueID As Integer, ByVal intPriority As Integer, ByVal intTimeShift As Integer, ByVal datCallDate As DateTime) As DateTime

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Determining the due date of the task")

        'Declare variables.

        Dim intResponseTime As Integer
        Dim blnPassedPriority As Boolean
        Dim intEndTime As Integer
        Dim intStartTime As Integer
        Dim intNumDays As Integer
        Dim intDay As Integer
        Dim intWorkingDayMins As Integer
        Dim intWorkHour As Integer
        Dim intWorkMin As Integer
        Dim intWorkDayMins As Integer
        Dim intTotalMins As Integer
        Dim intAdjustedResponseTime As Integer
        Dim intDueDateMins As Integer
        Dim objDR As SqlClient.SqlDataReader
        Dim strReturn As String = ""
        Dim blnAvailable As Boolean
        Dim intDays As Integer
        Dim strQuerySQL As String = String.Empty
        Dim intQueueStartHour As Integer
        Dim intQueueStartMin As Integer
        Dim intQueueEndHour As Integer
        Dim intQueueEndMin As Integer
        Dim blnWeekdaysOnly As Boolean
        Dim intNumMins As Integer
        Dim blnAbsolute As Boolean
        Dim datTempDueWork As Date

        'Initialize variables.

        intResponseTime = 0
        intNumDays = 0
        intDay = 0
        intWorkingDayMins = 0       'This is used to mark how many minutes of work occur in the working day.
        intEndTime = 0              'This is the weighted business day end time (i.e minutes past midnight)
        intStartTime = 0            'This is the weighted business day start time (i.e. number of minutes past midnight)
        blnPassedPriority = False
        intWorkHour = 0
        intWorkMin = 0
        intWorkDayMins = 0
        intTotalMins = 0
        intAdjustedResponseTime = 0
        intDueDateMins = 0
        blnAvailable = False
        intDays = 0
        intQueueStartHour = -1
        intQueueStartMin = -1
        intQueueEndHour = -1
        intQueueEndMin = -1
        blnWeekdaysOnly = False
        intNumMins = -1
        blnAbsolute = False

        'Adjust date if a time shift is applicable.

        datTempDueWork = Now()

        ' A positive or negative intTimeShift moves the fallback result by that many minutes, e.g.
        ' -60 gives one hour before now.
        If intTimeShift <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Time Shift Applied: " & intTimeShift & " min")
            datTempDueWork = DateAdd(DateInterval.Minute, intTimeShift, datTempDueWork)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "No Time Shift")
        End If


        'Lets determine the start time and number of days applicable to the queue ID..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Determine the queue settings")

        ' The queue ID is concatenated into the SQL text as an integer. Only the first row read is
        ' used.
        strQuerySQL = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues " & _
            "WHERE QueueID = " & intQueueID.ToString

        ' The same SqlDatabase instance also runs the priority query further down.
        Dim oDB2 As New SqlDatabase(strConnect)
        objDR = oDB2.ExecuteReader(CommandType.Text, strQuerySQL)

        ' Any column that is NULL, or a missing queue row, leaves that setting at its -1 or False
        ' default.
        If objDR.Read Then
            If Not IsDBNull(objDR("StartHour")) Then intQueueStartHour = CInt(objDR("StartHour"))
            If Not IsDBNull(objDR("StartMin")) Then intQueueStartMin = CInt(objDR("StartMin"))
            If Not IsDBNull(objDR("EndHour")) Then intQueueEndHour = CInt(objDR("EndHour"))
            If Not IsDBNull(objDR("EndMin")) Then intQueueEndMin = CInt(objDR("EndMin"))
            If Not IsDBNull(objDR("OnlyWeekdays")) Then blnWeekdaysOnly = CBool(objDR("OnlyWeekdays"))
        End If
        objDR.Close()


        ' All four time parts must be present; if any is still -1, no due string is built and the
        ' fallback time is returned.
        If Not intQueueStartHour = -1 And Not intQueueStartMin = -1 And Not intQueueEndHour = -1 And Not intQueueEndMin = -1 Then

            'Lets determine the queue's response time..

            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Determine the queue's response times for system priorities")

            ' Looks up the response time for this priority on this queue. AbsoluteMins chooses
            ' between plain elapsed minutes and working minutes.
            strQuerySQL = "SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates WHERE PriorityID = " & intPriority.ToString & " AND QueueID = " & intQueueID.ToString
            objDR = oDB2.ExecuteReader(CommandType.Text, strQuerySQL)
            If objDR.Read Then
                If Not IsDBNull(objDR("NumMins")) Then intNumMins = CInt(objDR("NumMins"))
                If Not IsDBNull(objDR("AbsoluteMins")) Then blnAbsolute = CBool(objDR("AbsoluteMins"))
            End If
            objDR.Close()

            ' NumMins still -1 means there is no usable priority row, so strReturn stays empty.
            If Not intNumMins = -1 Then
                Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Queue data available to calculate due date based on priority")
                intResponseTime = intNumMins

                ' Relative mode counts only minutes inside the queue's daily window on Monday to
                ' Friday. It always skips weekends, whatever OnlyWeekdays says; that flag is read
                ' only in the absolute branch.
                If Not blnAbsolute Then
                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Not an absolute response time")

                    'Convert times to minutes past midnight.

                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Convert time to minutes past midnight")

                    ' For example, a 09:00 to 17:00 queue gives a start of 540, an end of 1020 and
                    ' 480 working minutes a day.
                    intStartTime = (intQueueStartHour * 60) + intQueueStartMin
                    intEndTime = (intQueueEndHour * 60) + intQueueEndMin

                    'Find the total minutes in the working day.

                    intWorkingDayMins = intEndTime - intStartTime

                    'Determine the start day.

                    intDay = Weekday(datCallDate, FirstDayOfWeek.Sunday)
                    ' With Sunday as the first day, Weekday returns 1 for Sunday, 2 to 6 for
                    ' Monday to Friday and 7 for Saturday.
                    intNumDays = intDay

                    ' A response time of zero or less builds no due string here, so the fallback
                    ' time is returned.
                    If intResponseTime > 0 Then
                        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Determines minutes left in a working day")
                        intWorkDayMins = 0

                        ' On a Saturday or Sunday call, intWorkDayMins and intTotalMins stay 0, so
                        ' the whole response time is carried to later weekdays.
                        If intDay >= 2 And intDay <= 6 Then
                            blnPassedPriority = False
                            intWorkHour = Hour(datCallDate)
                            intWorkMin = Minute(datCallDate)

                            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Convert call time to number of minutes past midnight")

                            intTotalMins = 0

                            ' Subtracting 12 hours and adding 720 minutes gives the same total as
                            ' hour times 60, e.g. 14:30 gives 2*60+30+720 = 870. Hours 0 to 12
                            ' pass through unchanged.
                            If intWorkHour > 12 Then
                                intWorkHour = intWorkHour - 12
                                intTotalMins = 720
                            End If

                            intTotalMins = intTotalMins + (intWorkHour * 60) + intWorkMin

                            ' The start bound is inclusive and the end bound strict, so a call at
                            ' the exact end time, or outside the window, leaves zero minutes today
                            ' and the whole response time goes to the following weekdays.
                            If intTotalMins >= intStartTime And intTotalMins < intEndTime Then
                                ' Minutes left today run from the call time to the queue end, e.g.
                                ' a call at 16:00 (960) on a queue ending at 1020 leaves 60.
                                intWorkDayMins = intEndTime - intTotalMins
                            End If
                        End If

                        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Calculate adjusted response time")

                        ' A negative or zero result means the task fits into what is left of
                        ' today; a positive result is the amount still owed on later days.
                        intAdjustedResponseTime = intResponseTime - intWorkDayMins

                        'If the response time today is insufficient to place on later days.

                        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Calculate the due date and time")

                        ' Same-day example: a call at 10:00 (600) with 60 response minutes and 420
                        ' minutes left gives -360, so the due time is 660, which is 11:00.
                        If intAdjustedResponseTime <= 0 Then
                            'Calculate the due date time.

                            intDueDateMins = intTotalMins + intResponseTime
                            ' The date is assembled as yyyy-MM-dd text followed by the MinsToTime
                            ' string, so that CDate can parse it at the end.
                            strReturn = Year(datCallDate) & "-" & Month(datCallDate).ToString("00") & "-" & Day(datCallDate).ToString("00") & " " & MinsToTime(intDueDateMins)

                        End If

                        ' Next-day example: a Monday 16:00 call with 120 minutes leaves 60 owed.
                        ' Tuesday takes 60-480 = -420, 480 is added back to give 60, and the due
                        ' time is 540+60 = 600, Tuesday 10:00.
                        If intAdjustedResponseTime > 0 Then

                            ' intDays counts calendar days moved, weekends included, so it can be
                            ' added straight to the call date.
                            blnAvailable = False
                            intDays = 0

                            'Lets move on to the following days..

                            Do Until blnAvailable = True

                                'Go to the next day.

                                intDays = intDays + 1

                                ' intDay wraps from Saturday (7) back to Sunday (1). For example,
                                ' from Friday the walk is Saturday, Sunday, Monday, giving intDays
                                ' = 3.
                                intDay = intDay + 1
                                If intDay = 8 Then intDay = 1

                                'Is this day available ?

                                If intDay >= 2 And intDay <= 6 Then

                                    'The day is available, determine the number of available minutes..

                                    intAdjustedResponseTime = intAdjustedResponseTime - intWorkingDayMins

                                    'If all the workload fits in this day then make it available.

                                    If intAdjustedResponseTime <= 0 Then
                                        ' Adding one working day back turns the overshoot into
                                        ' minutes past the start of this day. The loop ends only
                                        ' if intWorkingDayMins is positive, that is, if the end
                                        ' time is later than the start time.
                                        intAdjustedResponseTime = intAdjustedResponseTime + intWorkingDayMins
                                        blnAvailable = True
                                    End If

                                End If
                            Loop

                            ' The due time of day is the queue start plus the minutes used on the
                            ' final day, and it never goes past the queue end time.
                            intDueDateMins = intStartTime + intAdjustedResponseTime
                            ' The day offset is applied to datCallDate, not to the shifted current
                            ' time.
                            datTempDueWork = DateAdd("d", intDays, datCallDate)
                            strReturn = Year(datTempDueWork) & "-" & Month(datTempDueWork).ToString("00") & "-" & Day(datTempDueWork).ToString("00") & " " & MinsToTime(intDueDateMins)

                        End If
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "An absolute response time")

                    ' Absolute mode adds the minutes as elapsed time, ignoring the queue's daily
                    ' window, e.g. 90 minutes after Friday 16:00 gives Friday 17:30.
                    datTempDueWork = DateAdd(DateInterval.Minute, intResponseTime, datCallDate)

                    ' When OnlyWeekdays is set, a due time on a weekend is pushed forward one
                    ' whole day at a time, keeping its time of day. Saturday becomes Monday by way
                    ' of Sunday.
                    If blnWeekdaysOnly = True Then

                        blnAvailable = False

                        Do
                            intDay = Weekday(datTempDueWork, FirstDayOfWeek.Sunday)

                            If intDay >= 2 And intDay <= 6 Then
                                blnAvailable = True
                            Else
                                datTempDueWork = DateAdd("d", 1, datTempDueWork)
                            End If
                        Loop Until blnAvailable = True
                    End If

                    ' The 24-hour format round-trips through CDate below without needing AM or PM.
                    strReturn = Format(datTempDueWork, "yyyy-MM-dd HH:mm:ss")
                End If
            End If
        End If


        objDR = Nothing
        oDB2 = Nothing

        ' An empty or unparsable strReturn keeps datTempDueWork, which is the fallback time or, in
        ' absolute mode, the computed date.
        If IsDate(strReturn) Then datTempDueWork = CDate(strReturn)
        Return datTempDueWork

    End Function

    ''' <summary>
    ''' Converts minutes past midnight to text with seconds fixed at 00. When intRegionID is zero or
    ''' more it uses a 12-hour clock with AM or PM; otherwise it uses the 24-hour clock followed by
    ''' a trailing space and no suffix.
    ''' </summary>
    Public Function MinsToTime(ByVal intNumMins As Integer) As String

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Converting number of minutes past midnight to actual time")

        'Declare variables.

        Dim intWorkHour As Integer
        Dim intWorkMin As Integer
        Dim intTotalMins As Integer
        Dim strMinsToTime As String
        Dim strFinalText As String
        Dim strAMPM As String = ""

        'Initialize variables.

        strMinsToTime = ""
        intWorkHour = 0
        intWorkMin = 0
        intTotalMins = 0

        'This section is used to convert minutes past midnight to hr:min AM/PM format.

        intWorkHour = Int(intNumMins / 60)
        ' The remainder after whole hours, e.g. 870 gives 14 hours and 30 minutes.
        intWorkMin = intNumMins - (intWorkHour * 60)

        ' Only hours above 12 are reduced, so 12:xx shows as 12 PM and 0:xx as 00 AM, e.g. 870
        ' becomes 02:30:00 PM.
        If intRegionID >= 0 Then
            If intWorkHour >= 12 Then
                strAMPM = "PM"
                If intWorkHour > 12 Then intWorkHour = intWorkHour - 12
            Else
                strAMPM = "AM"
            End If
        End If

        strMinsToTime = intWorkHour.ToString("00") & ":" & intWorkMin.ToString("00") & ":00 " & strAMPM
        strFinalText = strMinsToTime

        MinsToTime = strFinalText

    End Function

    ''' <summary>
    ''' Stores every attachment of objMail against the call and action. Any exception is logged and
    ''' stops the remaining attachments. The value returned is the loop counter: 0 when there are no
    ''' attachments, Count+1 once all of them have been processed, or the number of the attachment
    ''' that failed.
    ''' </summary>
    Public Function Process_Attachments(ByVal objMail As EmailMessage, ByVal intSiteID As Integer, ByVal intCallID As Integer, ByVal intActionCount As Integer, ByVal strTempAttFolder As String) As Integer

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Checking for email attachments")

        '***********************************************************************************************************
        ' Local variables.
        '***********************************************************************************************************

        Dim intNumAtt, intSequence As Integer
        Dim blnProblem As Boolean
        Dim objAttachment As Quiksoft.EasyMail.Parse.Attachment

        Dim strFilename As String
        Dim strTempFilename As String
        Dim strExtension As String = String.Empty

        Dim intFileLen As Long
        Dim objFileStream As FileStream
        Dim objBinaryReader As BinaryReader
        Dim bytearray As Array

        '***********************************************************************************************************
        ' Initialize variables.
        '***********************************************************************************************************

        blnProblem = False
        intSequence = 0

        '***********************************************************************************************************
        ' Save attachments.
        '***********************************************************************************************************

        Try

            intNumAtt = 0

            'Read through attachments.
            If objMail.Attachments.Count > 0 Then

                ' Sequence numbers are 1-based and are used in both the file name and the SeqNum
                ' column, while the collection index is 0-based.
                For intSequence = 1 To objMail.Attachments.Count

                    'Write to the log file..

                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Process attachment number " & intSequence.ToString)

                    intNumAtt = intSequence

                    objAttachment = objMail.Attachments(intSequence - 1)

                    'Note: Filename could contain invalid characters; we must remove them.

                    If intAttMode = 0 Then
                        ' intAttMode picks between the raw Filename and the library's
                        ' GetValidFileName; both are still passed through Correct_Filename.
                        strFilename = Correct_Filename(objAttachment.Filename)
                    Else
                        strFilename = Correct_Filename(objAttachment.GetValidFileName)
                    End If

                    ' A name made only of characters that Correct_Filename removes ends up empty,
                    ' so a default such as Msg_42_Att_1.txt is used instead.
                    If strFilename = "" Then
                        strFilename = "Msg_" & intCallID & "_Att_" & intSequence & ".txt"
                    End If

                    'Proceed to download the attachment and add it to the database.

                    strExtension = ".tmp"

                    ' The folder string is joined directly to the file name, so strTempAttFolder
                    ' must end with a path separator. Example: call 42, action 3, attachment 1
                    ' gives folder\HD42_3_1.tmp.
                    strTempFilename = strTempAttFolder & "HD" & intCallID.ToString & "_" & intActionCount.ToString & "_" & intNumAtt.ToString & strExtension

                    'Write to the log file..

                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Generated attachment file path " & strTempFilename)

                    ' The part is written to disk first so that it can be read back as raw bytes
                    ' for the database insert.
                    objAttachment.Save(strTempFilename, True, True)


                    '**************************************************************************************************************
                    '* This section converts the recent email file to a byte array that will be added to the database.
                    '**************************************************************************************************************


                    objFileStream = New FileStream(strTempFilename, FileMode.Open, FileAccess.Read)
                    objBinaryReader = New BinaryReader(objFileStream)
                    ' The whole file is read in one call, so its length sets both the byte array
                    ' size and the FileSize stored.
                    bytearray = objBinaryReader.ReadBytes(objFileStream.Length)
                    intFileLen = objFileStream.Length
                    objBinaryReader.Close()
                    objFileStream.Close()

                    '******************************************************************************************************
                    '* Add the attachment now.
                    '******************************************************************************************************

                    Add_Attachment(intSiteID, strFilename, intFileLen, bytearray, intCallID, intActionCount, intNumAtt)

                    'Delete the temp file.

                    'Write to the log file..

                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Attempt to close the file " & strTempFilename)

                    ' Deletion is repeated while the file still exists; the loop does not exit
                    ' until a delete succeeds.
                    Do While IO.File.Exists(strTempFilename)
                        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "File " & strTempFilename & " still exists")
                        IO.File.Delete(strTempFilename)
                    Loop

                    'Write to the log file..

                    Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Temporary file has been deleted")

                Next

            End If

        Catch ex As Exception

            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Process_Attachments Failed: " & ex.Source & " - " & ex.Message)

            ' blnProblem is set here, but the return value stays the loop counter.
            blnProblem = True

        End Try

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Finished checking attachments")

        Process_Attachments = intSequence


    End Function

    ''' <summary>
    ''' Inserts one attachment row and returns the number of rows affected. Every value is passed as
    ''' a command parameter, with the bytes sent as an Image column.
    ''' </summary>
    Public Function Add_Attachment(ByVal intSiteID As Integer, ByVal strFilename As String, ByVal intFileLen As Integer, ByVal bytearray As System.Array, ByVal intCallID As Integer, ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As Integer

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Proceed to add the attachment")

        '***********************************************************************************************************
        ' Declare variables.
        '***********************************************************************************************************

        Dim intRows As Integer = 0

        ' SysReplication is 2 raised to the site ID, e.g. site 3 gives 8. CInt overflows from site
        ' 31 upwards.
        Dim intSysReplication As Integer = 0

        'These are used to mark the database entry date history of the record.

        Dim strUpdateGUID As String = "BelroLorMailIn"

        'Declare the db variables.
        Dim strTableFields As String
        Dim strSQLValue As String

        '***********************************************************************************************************
        ' Initialise variables.
        '***********************************************************************************************************

        intSysReplication = CInt(Math.Pow(2, intSiteID))


        '***********************************************************************************************************
        ' Add the record.
        '***********************************************************************************************************

        Dim oDB As New SqlDatabase(strConnect)
        strTableFields = "(CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
        strSQLValue = "(@CallID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
        ' strSQL is not declared in this method, so it is shared with other code in the class.
        strSQL = "INSERT INTO tbl_CallAuditAttach " & strTableFields & " VALUES " & strSQLValue

        Dim cmdInsert As DbCommand = oDB.GetSqlStringCommand(strSQL)

        oDB.AddInParameter(cmdInsert, "@CallID", SqlDbType.Int, intCallID)
        oDB.AddInParameter(cmdInsert, "@ActionCount", SqlDbType.Int, intActionCount)
        oDB.AddInParameter(cmdInsert, "@SeqNum", SqlDbType.Int, intSeqNum)
        oDB.AddInParameter(cmdInsert, "@FileName", SqlDbType.NVarChar, strFilename)
        oDB.AddInParameter(cmdInsert, "@FileSize", SqlDbType.Int, intFileLen)
        ' The byte array read back from the temporary file is stored as the attachment content.
        oDB.AddInParameter(cmdInsert, "@FileObject", SqlDbType.Image, bytearray)
        oDB.AddInParameter(cmdInsert, "@UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
        oDB.AddInParameter(cmdInsert, "@SiteID", SqlDbType.Int, intSiteID)
        oDB.AddInParameter(cmdInsert, "@SysReplication", SqlDbType.Int, intSysReplication)

        ' The row count from the INSERT is what the method returns. Any exception is not caught
        ' here, so it reaches Process_Attachments' handler.
        intRows = oDB.ExecuteNonQuery(cmdInsert)

        cmdInsert.Dispose()
        cmdInsert = Nothing
        oDB = Nothing

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Finished adding the attachment")

        'Return the state of affairs.

        Add_Attachment = intRows

    End Function

    ''' <summary>
    ''' Removes the characters / \ : * ? " &lt; &gt; | and keeps everything else, e.g. a/b:c.txt
    ''' becomes abc.txt. This keeps directory parts out of the stored name.
    ''' </summary>
    Public Function Correct_Filename(ByVal strFilename As String) As String

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Remove special characters from the filename")

        'We will check for unwanted characters in a file name which could compromise arbitrary file reading..

        strFilename = Replace(strFilename, "/", "")
        strFilename = Replace(strFilename, "\", "")
        strFilename = Replace(strFilename, ":", "")
        strFilename = Replace(strFilename, "*", "")
        strFilename = Replace(strFilename, "?", "")
        strFilename = Replace(strFilename, """", "")
        strFilename = Replace(strFilename, "<", "")
        strFilename = Replace(strFilename, ">", "")
        strFilename = Replace(strFilename, "|", "")

        Return strFilename

    End Function

    ''' <summary>
    ''' Sets the call's status, its SysReplication flag (2 to the site ID) and LastUpdated to now.
    ''' It returns True only when at least one row was changed; an error is logged and gives False.
    ''' </summary>
    Public Function Update_CallStatus(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intCallStatusID As Integer) As Boolean

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Update the call status")

        '***********************************************************************************************************
        '* Local variables.
        '***********************************************************************************************************

        Dim intRows As Integer
        Dim blnReturn As Boolean
        Dim intSysReplication As Integer
        Dim strSQLUpdate As String
        Dim strSQLParameters As String

        '***********************************************************************************************************
        '* Initialize variables.
        '***********************************************************************************************************

        blnReturn = False
        strSQLParameters = String.Empty

        intRows = 0
        intSysReplication = 0
        intSysReplication = CInt(Math.Pow(2, intSiteID))

        '***********************************************************************************************************
        '* Proceed to update the call status.
        '***********************************************************************************************************

        strSQLUpdate = "UPDATE tbl_Calls " & _
            "Set CallStatusID = " & intCallStatusID.ToString & ", SysReplication = " & intSysReplication.ToString & ", " & _
            "LastUpdated = '" & DBTools.DBDateWriteFormat(Now()) & "' WHERE " & _
            "CallID = " & intCallID.ToString

        ' The three IDs are integers concatenated into the SQL text; the date text comes from
        ' DBTools.DBDateWriteFormat.
        Try

            Dim oDB As New SqlDatabase(strConnect)
            intRows = oDB.ExecuteNonQuery(CommandType.Text, strSQLUpdate)
            oDB = Nothing

        Catch ex As Exception

            'An error has ocurred. Writing this to the log file via the stream writer.

            Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Update_CallStatus Failed: " & ex.Source & " - " & ex.Message)

        End Try

        'If affected then return true, else return false.

        If intRows > 0 Then blnReturn = True

        Update_CallStatus = blnReturn

    End Function

    ''' <summary>
    ''' Returns the title for a status ID, or an empty string when no row matches.
    ''' </summary>
    Public Function Get_CallStatus(ByVal intCallStatusID As Integer) As String

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Determining the callstatustitle")

        '***********************************************************************************************************
        '* Local variables.
        '***********************************************************************************************************

        Dim objDR As SqlClient.SqlDataReader
        Dim strQuerySQL As String = String.Empty
        Dim strStatusTitle As String = String.Empty
        Dim intStatusID As Integer = 0

        '***********************************************************************************************************
        '* Initialize variables.
        '***********************************************************************************************************

        strStatusTitle = ""

        'Obtain the call status title.

        strQuerySQL = "SELECT CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID = " & intCallStatusID.ToString
        Dim oDB2 As New SqlDatabase(strConnect)
        objDR = oDB2.ExecuteReader(CommandType.Text, strQuerySQL)

        If objDR.Read Then
            ' Concatenating with an empty string turns a NULL title into an empty string instead
            ' of raising an error.
            strStatusTitle = "" & objDR("CallStatusTitle")
        End If

        objDR.Close()
        objDR = Nothing
        oDB2 = Nothing

        Get_CallStatus = strStatusTitle

    End Function

    ''' <summary>
    ''' Cleans the display name passed in strFirstName and splits it, writing both ByRef arguments.
    ''' The incoming strLastName is never read.
    ''' </summary>
    Public Sub ProcessReqName(ByRef strFirstName As String, ByRef strLastName As String)

        'Write to the log file..

        Logging.WriteToLogFile(strDebugLogFileName, CStr(Now) & ">> " & "Process the requestor's name appropriately")

        '***********************************************************************************************************
        '* Local variables.
        '***********************************************************************************************************

        'This section is used to strip off the details we do not want from the user's name.

        Dim intKey1 As Integer
        Dim strSourceString As String

        '***********************************************************************************************************
        '* Initialize variables.
        '***********************************************************************************************************

        strSourceString = strFirstName

        'Cut off everything on and after a (.
        If Len(strSourceString) <> 0 Then
            ' Truncation happens in order at the first "(", then "[", then "\", e.g. "Smith, John
            ' (IT)" becomes "Smith, John ".
            intKey1 = InStr(strSourceString, "(")
            If intKey1 <> 0 Then
                strSourceString = Mid(strSourceString, 1, intKey1 - 1)
            End If

            'Cut off everything on and after a [.

            intKey1 = InStr(strSourceString, "[")
            If intKey1 <> 0 Then
                strSourceString = Mid(strSourceString, 1, intKey1 - 1)
            End If

            intKey1 = InStr(strSourceString, "\")
            If intKey1 <> 0 Then
                strSourceString = Mid(strSourceString, 1, intKey1 - 1)
            End If

            'Strip spaces.
            strSourceString = Trim(strSourceString)

            'Lets proceed to strip the first and last names if any.

            intKey1 = InStr(strSourceString, ",")

            ' With a comma the order is treated as Last, First: "Smith, John" gives first name
            ' John and last name Smith.
            If intKey1 <> 0 Then
                strFirstName = Trim(Mid(strSourceString, intKey1 + 1, Len(strSourceString) - intKey1))
                strLastName = Trim(Mid(strSourceString, 1, intKey1 - 1))
            Else
                ' Without a comma, the text is split at the first space only, so "Mary Ann Lee"
                ' gives Mary and Ann Lee. If there is no space either, both arguments keep their
                ' original values and the trimmed text is discarded.
                intKey1 = InStr(strSourceString, " ")
                If intKey1 <> 0 Then
                    strLastName = Trim(Mid(strSourceString, intKey1 + 1, Len(strSourceString) - intKey1))
                    strFirstName = Trim(Mid(strSourceString, 1, intKey1 - 1))
                End If
            End If
        End If

    End Sub

End Class
