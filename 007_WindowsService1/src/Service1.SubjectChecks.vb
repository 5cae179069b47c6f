' Pulls ticket (call) and action numbers out of email subject lines, checks subjects for a
' redirect tag, requests new call and action counters, and loads lookup tables into DataSets. The
' subject parsers strip all spaces, look for the configured prefix case-insensitively and read the
' number up to the suffix. When nothing is found and blnEnableDefaultTags is set, they retry with
' the built-in "[Ticket #" or "[Action #" tags. Every method logs to strDebugLogFileName and
' relies on class-level state: strConnect, oGlobalSettings and oSystemTools. The Get_ methods also
' share the strSQL field, which each overwrites before running its query.
Option Explicit On

Imports System.Data.SqlClient
Imports Parse.Net.Parse
Imports Parse.Net.ParseOutlook
Imports AlreRen
Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library
Imports OutlookMessageSmall = AlreRen.belroLor.OutlookMessageSmall
Imports POP3.Net


Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    'Shared variable to reduce database query performance


#Region "Check Message Subject"

    Public Function New_CallID() As Integer

        ' Sets the connection string on the shared oSystemTools right before each request, so the
        ' counter call always uses the current strConnect. The UseMasterCounters setting is passed
        ' straight through; how the number is produced is left to Get_NewCall.
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Determining the next available CallID")
        oSystemTools.ConnectionString = strConnect

        Dim intCallID As Integer = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> New Call Number: " & intCallID.ToString)
        Return intCallID

    End Function

    ''' <summary>
    ''' Mirrors New_CallID but asks oSystemTools for the next action counter, passing the same
    ''' UseMasterCounters flag.
    ''' </summary>
    Public Function New_ActionCount() As Integer

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Determining the next available ActionCount")
        oSystemTools.ConnectionString = strConnect

        Dim intActionCount As Integer = oSystemTools.Get_NewActionCount(oGlobalSettings.UseMasterCounters)

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> New ActionCount: " & intActionCount.ToString)
        Return intActionCount

    End Function

    ''' <summary>
    ''' Older character-by-character ticket parser; 0 means no ticket was found. Example with the
    ''' prefix "[Ticket #" and suffix "]": "RE: [Ticket # 12a3] x" becomes "RE:[Ticket#12a3]x". The
    ''' scan keeps only the characters IsNumeric accepts and stops at "]", so it yields 123.
    ''' </summary>
    Public Function Check_Subject_Orig(ByVal strSubject As String) As Integer

        Dim intStartPosition As Integer
        Dim intCount As Integer
        Dim intCallID As Integer
        Dim strTempCallID As String

        Dim strPrefix As String
        Dim strSuffix As String

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Ticket #")

        ' Spaces are removed from both subject and prefix so "[Ticket # 5]" and "[Ticket#5]" match
        ' alike.
        strSubject = Replace(strSubject, " ", "")

        strPrefix = Replace(oGlobalSettings.CallTagPrefix(), " ", "") '"[Ticket #"
        ' Unlike the prefix, the suffix keeps its spaces. Each subject character is compared to
        ' the whole suffix, so a suffix longer than one character never matches, and the result
        ' stays 0.
        strSuffix = oGlobalSettings.CallTagSuffix() '"]"

        'Initialize Variables
        intCallID = 0
        strTempCallID = ""

        ' CompareMethod.Text makes the prefix search case-insensitive; InStr returns 0 when the
        ' prefix is absent, which skips the scan.
        intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

        Try
            If Not (intStartPosition = 0) Then
                For intCount = intStartPosition + Len(strPrefix) To Len(strSubject)
                    If Mid(strSubject, intCount, 1).ToUpper <> strSuffix.ToUpper Then
                        'IF THE CHARACTER IS NO T A NUMBER, DOES NOT TRY TO GRAB INFO INCLUDES " # " 
                        If IsNumeric(Mid(strSubject, intCount, 1)) Then
                            strTempCallID &= Mid(strSubject, intCount, 1)
                        End If
                    Else
                        ' IsNumeric fails on an empty string, so a tag with no digits, such as
                        ' "[Ticket#]", leaves the result at 0. A digit string too long for Integer
                        ' makes CInt throw; the Catch logs this and the method still returns 0.
                        If IsNumeric(strTempCallID) Then
                            intCallID = CInt(strTempCallID)
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex.Source & " - " & ex.Message)
        End Try

        If intCallID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call ID Is " & intCallID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> A Ticket # Was Not Found")
        End If
        Return intCallID

    End Function

    ''' <summary>
    ''' Current ticket parser. It takes the text between the configured prefix and suffix as a whole
    ''' instead of filtering digits, and returns 0 when no ticket is found. Example:
    ''' "RE:[Ticket#42]" with "[Ticket#" at position 4 (8 characters) gives an ID start of 12. "]"
    ''' at 14 gives a length of 2, so the result is 42.
    ''' </summary>
    Public Function Check_Subject(ByVal strSubject As String) As Integer

        Dim intStartPosition As Integer = 0
        Dim intReplyPosit As Integer = 0
        Dim intIDLength As Integer = 0
        Dim intIDStartPosit As Integer = 0
        Dim intCallID As Integer = 0

        Dim strLetter As String = ""
        Dim strPrefix As String = ""
        Dim strSuffix As String = ""

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Ticket #")

        strSubject = Replace(strSubject, " ", "")

        ' Both tags are space-stripped here, matching the subject, which has already lost its
        ' spaces.
        strPrefix = Replace(oGlobalSettings.CallTagPrefix, " ", "")
        strSuffix = Replace(oGlobalSettings.CallTagSuffix, " ", "")

        'Initialize Variables
        intCallID = 0
        strLetter = ""

        'Used to Locate the Custom Ticket Syntax Instead of the Default Syntax
        If Not (strPrefix = "") And Not (strSuffix = "") Then

            intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

            Try
                If Not (intStartPosition = 0) Then
                    ' The suffix search starts at the prefix position, so a suffix earlier in the
                    ' subject is ignored. The check below also requires the suffix to come after
                    ' the prefix start.
                    intReplyPosit = InStr(intStartPosition, strSubject, strSuffix, CompareMethod.Text)
                    If intReplyPosit > intStartPosition Then
                        intIDStartPosit = intStartPosition + strPrefix.Length
                        intIDLength = intReplyPosit - intIDStartPosit
                        strLetter = Mid(strSubject, intIDStartPosit, intIDLength)
                    Else
                        ' A missing suffix skips straight to the default-tag pass; intCallID is
                        ' still 0 there, so that pass runs when enabled.
                        GoTo next_step_Ticket
                    End If
                    'Make sure we have a string that can be converted to a number
                    If IsNumeric(strLetter) Then
                        intCallID = CInt(strLetter)
                    Else
                        GoTo next_step_Ticket
                    End If
                End If
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex.Source & " - " & ex.Message)
            End Try
        End If

' Reached by the GoTo jumps and by normal fall-through. A parsed value of 0 is indistinguishable
' from "not found" and also triggers the default pass.
next_step_Ticket:

        'Used to Locate the Default Syntax Instead of the Custom Ticket Syntax
        If intCallID = 0 And blnEnableDefaultTags Then

            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Default Ticket Syntax Enabled")

            'Set the Prefix & Suffix to the Default Tags
            strPrefix = Replace("[Ticket #", " ", "")
            strSuffix = Replace("]", " ", "")

            'Initialize Variables
            intCallID = 0
            strLetter = ""
            intIDStartPosit = 0
            intIDLength = 0

            ' The default tags are literals, so this check always passes; it keeps the block's
            ' shape identical to the custom pass.
            If Not (strPrefix = "") And Not (strSuffix = "") Then

                intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

                Try
                    If Not (intStartPosition = 0) Then
                        intReplyPosit = InStr(intStartPosition, strSubject, strSuffix, CompareMethod.Text)
                        If intReplyPosit > intStartPosition Then
                            intIDStartPosit = intStartPosition + strPrefix.Length
                            intIDLength = intReplyPosit - intIDStartPosit
                            strLetter = Mid(strSubject, intIDStartPosit, intIDLength)
                            'Make sure we have a string that can be converted to a number
                            If IsNumeric(strLetter) Then
                                ' A failed parse in this pass leaves intCallID at 0, which the
                                ' caller receives as "no ticket".
                                intCallID = CInt(strLetter)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex.Source & " - " & ex.Message)
                End Try
            End If

        End If

        If intCallID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call ID Is " & intCallID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> A Ticket # Was Not Found")
        End If
        Return intCallID

    End Function

    ''' <summary>
    ''' Reports whether strRedirectTag occurs anywhere in the subject, ignoring case. Spaces are not
    ''' stripped here, so the tag must appear exactly as configured apart from letter case. An empty
    ''' tag always yields False.
    ''' </summary>
    Public Function Check_SubjectForRedirectTag(ByVal strSubject As String, ByVal strRedirectTag As String) As Boolean

        Dim blnRedirectTagFound As Boolean = False
        Dim intStartPosition As Integer = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field For Redirect Tag: " & strRedirectTag)

        If Not (strRedirectTag = "") Then

            Try
                intStartPosition = InStr(strSubject, strRedirectTag, CompareMethod.Text)
                If Not (intStartPosition = 0) Then
                    blnRedirectTagFound = True
                End If
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForRedirectTag - Error when processing subject " & ex.Source & " - " & ex.Message)
            End Try
        End If

        If blnRedirectTagFound Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Redirect Tag Detected")
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Redirect Tag Was Not Detected")
        End If

        Return blnRedirectTagFound
    End Function

    ''' <summary>
    ''' Older action parser using the same digit-filtering scan as Check_Subject_Orig, with the task
    ''' tag settings. It returns -99 rather than 0 when no action is found, so an action number of 0
    ''' can be reported.
    ''' </summary>
    Public Function Check_SubjectForCallAction_Orig(ByVal strSubject As String) As Integer

        Dim intStartPosition As Integer
        Dim intCount As Integer
        Dim intCallActionID As Integer
        Dim strTempCallActionID As String

        Dim strPrefix As String
        Dim strSuffix As String

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Call Action")

        strSubject = Replace(strSubject, " ", "")

        strPrefix = Replace(oGlobalSettings.TaskTagPrefix(), " ", "") '"[Action #"
        ' As in the older ticket parser, the suffix is not space-stripped and is compared one
        ' character at a time, so only a single-character suffix can end the scan.
        strSuffix = oGlobalSettings.TaskTagSuffix() '"]"

        'Initialize Variables
        intCallActionID = -99
        strTempCallActionID = ""

        intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

        Try
            If Not (intStartPosition = 0) Then
                For intCount = intStartPosition + Len(strPrefix) To Len(strSubject)
                    If Mid(strSubject, intCount, 1).ToUpper <> strSuffix.ToUpper Then
                        'IF THE CHARACTER IS NO T A NUMBER, DOES NOT TRY TO GRAB INFO INCLUDES " # " 
                        If IsNumeric(Mid(strSubject, intCount, 1)) Then
                            strTempCallActionID &= Mid(strSubject, intCount, 1)
                        End If
                    Else
                        ' With no digits before the suffix, or a value too large for Integer
                        ' (caught below), the -99 sentinel is kept.
                        If IsNumeric(strTempCallActionID) Then
                            intCallActionID = CInt(strTempCallActionID)
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForCallAction - Error when processing subject " & ex.Source & " - " & ex.Message)
        End Try

        If intCallActionID <> -99 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call Action ID Is " & intCallActionID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Action Update Was Not Detected")
        End If
        Return intCallActionID

    End Function

    ''' <summary>
    ''' Current action parser. It follows Check_Subject step for step but reads the TaskTag
    ''' settings, uses "[Action #" as its default, and uses -99 as the "not found" value. Example:
    ''' "RE:[Action#7]" with "[Action#" at 4 (8 characters) gives a slice starting at 12 with length
    ''' 1, so the result is 7.
    ''' </summary>
    Public Function Check_SubjectForCallAction(ByVal strSubject As String) As Integer

        Dim intStartPosition As Integer = 0
        Dim intReplyPosit As Integer = 0
        Dim intIDLength As Integer = 0
        Dim intIDStartPosit As Integer = 0
        ' The 0 assigned here is replaced by -99 below before any parsing, so the sentinel is -99
        ' throughout.
        Dim intCallActionID As Integer = 0

        Dim strLetter As String = ""
        Dim strPrefix As String = ""
        Dim strSuffix As String = ""

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Call Action / Task")

        strSubject = Replace(strSubject, " ", "")

        strPrefix = Replace(oGlobalSettings.TaskTagPrefix, " ", "")
        strSuffix = Replace(oGlobalSettings.TaskTagSuffix, " ", "")

        'Initialize Variables
        intCallActionID = -99
        strLetter = ""

        'Used to Locate the Call Action / Task Syntax Instead of the Default Syntax
        If Not (strPrefix = "") And Not (strSuffix = "") Then

            intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

            Try
                If Not (intStartPosition = 0) Then
                    intReplyPosit = InStr(intStartPosition, strSubject, strSuffix, CompareMethod.Text)
                    If intReplyPosit > intStartPosition Then
                        intIDStartPosit = intStartPosition + strPrefix.Length
                        intIDLength = intReplyPosit - intIDStartPosit
                        strLetter = Mid(strSubject, intIDStartPosit, intIDLength)
                    Else
                        ' Suffix missing or not after the prefix: skip to the default pass, which
                        ' runs because the ID is still -99.
                        GoTo next_step_Action
                    End If
                    'Make sure we have a string that can be converted to a number
                    If IsNumeric(strLetter) Then
                        intCallActionID = CInt(strLetter)
                    Else
                        ' A non-numeric slice such as "[Action#x]" also falls through to the
                        ' default syntax.
                        GoTo next_step_Action
                    End If
                End If
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForCallAction - Error when processing subject " & ex.Source & " - " & ex.Message)
            End Try
        End If

next_step_Action:

        'Used to Locate the Default Syntax Instead of the Custom Call Action / Task Syntax
        If intCallActionID = -99 And blnEnableDefaultTags Then

            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Default Action / Task Syntax Enabled")

            strPrefix = Replace("[Action #", " ", "")
            strSuffix = Replace("]", " ", "")

            intCallActionID = -99
            strLetter = ""
            intIDStartPosit = 0
            intIDLength = 0

            If Not (strPrefix = "") And Not (strSuffix = "") Then

                intStartPosition = InStr(strSubject, strPrefix, CompareMethod.Text)

                Try
                    If Not (intStartPosition = 0) Then
                        intReplyPosit = InStr(intStartPosition, strSubject, strSuffix, CompareMethod.Text)
                        If intReplyPosit > intStartPosition Then
                            intIDStartPosit = intStartPosition + strPrefix.Length
                            intIDLength = intReplyPosit - intIDStartPosit
                            strLetter = Mid(strSubject, intIDStartPosit, intIDLength)
                            'Make sure we have a string that can be converted to a number
                            If IsNumeric(strLetter) Then
                                ' If the default tag is also absent or malformed, -99 is returned
                                ' to the caller.
                                intCallActionID = CInt(strLetter)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForCallAction - Error when processing subject " & ex.Source & " - " & ex.Message)
                End Try
            End If
        End If

        If intCallActionID <> -99 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call Action / Task ID Is " & intCallActionID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Action / Task Update Was Not Detected")
        End If
        Return intCallActionID

    End Function

#End Region

#Region "Populate DataSets"

    ''' <summary>
    ''' Loads every queue row, with its addresses, signature, defaults and message templates, into a
    ''' table named "SysQueues". On any failure the Catch only logs, and the new DataSet with no
    ''' tables is returned.
    ''' </summary>
    Public Function Get_SystemQueues() As DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Populating the System Queues dataset")
        Dim objDataSet As New DataSet
        strSQL = "SELECT QueueID, QueueName, QueueDesc, PrimaryDisplayName, PrimaryAddress, " & _
            "SecondaryDisplayName, SecondaryAddress, QueueSignature, PriorityStart, " & _
            "DefaultGroupID, DefaultUserID, TimeShift, QueueStatus, " & _
            "OpenConfirmationOnAutoLog, QWSubject, QWMessage, GWSubject, GWMessage, CWSubject, CWMessage, " & _
            "DDSubject, DDMessage, DDAlert, ESDSubject, ESDMessage, ESDAlert, CAASubject, CAAMessage, ESubject, EMessage " & _
            "From tbl_Queues ORDER BY QueueID"

        Try
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Callers can find the table by this name rather than relying on the default "Table"
            ' name from ExecuteDataSet.
            objDataSet.Tables(0).TableName = "SysQueues"
            db = Nothing
        Catch
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load System Queues DataSet")
        End Try
        Return objDataSet
    End Function

    ''' <summary>
    ''' Loads all skill groups into a table named "SkillGroup"; on failure an empty DataSet without
    ''' tables is returned after logging.
    ''' </summary>
    Public Function Get_SkillGroup() As DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Populating the Skill Group dataset")
        Dim objDataSet As New DataSet
        Try
            ' strSQL is the shared class field, so its value after this call is this query; any
            ' other method reading strSQL sees it.
            strSQL = "SELECT GroupID, GroupName, GroupDesc, GroupStatus From tbl_Groups ORDER BY GroupID"

            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "SkillGroup"
            db = Nothing


        Catch
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load System Skill Group DataSet")
        End Try
        Return objDataSet
    End Function

    ''' <summary>
    ''' Loads the received-by lookup into a table named "ReceivedBy", ordered by ID; failures are
    ''' logged and yield an empty DataSet.
    ''' </summary>
    Public Function Get_ReceivedBy() As DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Populating the Received By dataset")
        Dim objDataSet As New DataSet
        Try
            strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy ORDER BY ReceivedByID"

            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "ReceivedBy"
            db = Nothing
        Catch
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Received By DataSet")
        End Try
        Return objDataSet
    End Function

    ''' <summary>
    ''' Loads call types into a table named "CallType"; same failure handling as the other lookup
    ''' loaders.
    ''' </summary>
    Public Function Get_CallType() As DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Populating the Call Type dataset")
        Dim objDataSet As New DataSet
        Try
            strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType ORDER BY CallTypeID"

            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "CallType"
            db = Nothing
        Catch
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load CallTypes DataSet")
        End Try
        Return objDataSet
    End Function


    ''' <summary>
    ''' Loads only the POP3 accounts whose Status is 1, ordered by POP3ID, into a table named
    ''' "POP3Accounts". Each row carries the server, port, SSL flag, credentials and target QueueID.
    ''' </summary>
    Public Function Get_POP3Accounts() As DataSet

        Dim objDataSet As New DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Populating the POP3 Accounts dataset")

        Try
            strSQL = "SELECT POP3ID, POP3Server, POP3Profile, POP3Password, POP3Port, POP3SSL, POP3QueueID " & _
                "FROM tbl_POP3 WHERE Status = 1 ORDER BY POP3ID"

            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "POP3Accounts"
            db = Nothing
        Catch
            ' A load failure leaves the caller with a DataSet that has no tables, not an empty
            ' POP3Accounts table.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load POP3 Accounts DataSet")
        End Try

        Return objDataSet

    End Function

#End Region

End Class
