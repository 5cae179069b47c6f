Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Security.Cryptography
Imports System.IO
Imports System.Xml
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Configuration.ConfigurationManager




''' <summary>
''' Exposes SOAP web methods that hand out sequence numbers, log new help-desk calls either from
''' explicit field values or from a stored template, and report user call load and background
''' service timestamps as XML. The constructor fills a shared GlobalSettings once per process. Its
''' labels, site, region, call tag and form connection are then read by the call-logging methods.
''' LogNewCall checks its inputs against negative error codes, saves through CallDetails, then
''' writes an audit entry and a billing row through ReplicationService. LogNewCallByTemplate copies
''' a CallTemplateDetails record into a new call and computes a due date with Get_DueDate unless the
''' caller supplies one, then records audit and notification entries and attaches the template's
''' forms and tasks.
''' </summary>
<WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class SystemService
    Inherits System.Web.Services.WebService


#Region " Component Designer generated code "

    ''' <summary>
    ''' The shared settings object is loaded only while its ConnectionString is still empty, so the
    ''' first instance created in the application domain loads it and every later instance reuses
    ''' it; ReLoadGlobalSettings is the way to refresh it afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call
        If oGlobalSettings.ConnectionString = "" Then
            ' strConnect already holds the configured connection string here because Visual Basic
            ' runs instance field initializers right after MyBase.New, before the rest of the
            ' constructor body.
            oGlobalSettings.ConnectionString = strConnect
            oGlobalSettings.LoadGlobalSettings()
        End If

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Standard designer dispose pattern: the component container is released only on an explicit
    ''' dispose, and the base class is always given the call.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This method is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Shared by every instance and request in the application domain, so a change made through
    ''' ReLoadGlobalSettings is seen by all of them; the call-logging code reads SysLabels, SiteID,
    ''' Region, CallTagPrefix, CallTagSuffix and FCTDSN from it.
    ''' </summary>
    Private Shared oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Read from configuration for each instance; every data object and SqlDatabase created in this
    ''' class is pointed at this one connection string, apart from the form tables, which use
    ''' FCTDSN.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Path of the debug log that the failure handlers and the template steps append to; it is read
    ''' once per instance from the LogFile app setting.
    ''' </summary>
    Dim strDebugLogFileName As String = AppSettings.Item("LogFile")


#Region " Web Services "


    ''' <summary>
    ''' Returns whatever number SystemTools.Get_NewCall hands back. The SyncLock is taken on the
    ''' current instance, so it serialises callers that share this instance, such as LogNewCall and
    ''' LogNewCallByTemplate calling in from the same request.
    ''' </summary>
    <WebMethod(Description:="Get the next available Call number")> _
    Public Function Get_NewCall() As Integer
        Dim intCallID As Integer
        Dim oSystemTools As SystemTools

        ' The whole allocation runs inside the lock, and the Return inside the block releases it
        ' on the way out.
        SyncLock Me
            intCallID = 0

            oSystemTools = New SystemTools
            oSystemTools.ConnectionString = strConnect
            intCallID = oSystemTools.Get_NewCall(True)
            oSystemTools = Nothing


            Return intCallID
        End SyncLock
    End Function

    ''' <summary>
    ''' Same pattern as Get_NewCall, but for the audit log sequence; LogNewCall uses it to number
    ''' the audit entry it writes through ReplicationService.
    ''' </summary>
    <WebMethod(Description:="Get the next available audit log number")> _
    Public Function Get_NewActionCount() As Integer
        Dim intActionCount As Integer
        Dim oSystemTools As SystemTools

        SyncLock Me
            intActionCount = 0

            oSystemTools = New SystemTools
            oSystemTools.ConnectionString = strConnect
            intActionCount = oSystemTools.Get_NewActionCount(True)
            oSystemTools = Nothing


            Return intActionCount
        End SyncLock
    End Function

    ''' <summary>
    ''' Same pattern again, for task numbers; LogNewCallByTemplate calls it once for each template
    ''' task that gets added to the new call.
    ''' </summary>
    <WebMethod(Description:="Get the next available Action (Task) number")> _
    Public Function Get_NewCallAction() As Integer
        Dim intActionID As Integer
        Dim oSystemTools As SystemTools

        SyncLock Me
            intActionID = 0

            oSystemTools = New SystemTools
            oSystemTools.ConnectionString = strConnect
            intActionID = oSystemTools.Get_NewCallAction(True)
            oSystemTools = Nothing


            Return intActionID
        End SyncLock
    End Function

    ''' <summary>
    ''' Reads the LogFile setting afresh rather than using strDebugLogFileName, creates the file
    ''' only when the setting is non-empty, and reports True in both cases.
    ''' </summary>
    <WebMethod(Description:="Create a new log file")> _
    Public Function CreateNewLogFile() As Boolean
        Dim strLogFile As String
        strLogFile = AppSettings.Item("LogFile")
        If strLogFile <> "" Then
            BelroLorWebServices.AlreRen.Logging.CreateLogFile(strLogFile)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the call ID on success. Validation failures return -100 to -110, and a failed save,
    ''' audit or billing step or any exception returns -99. Every check below writes its own code,
    ''' so when several inputs are bad the last failing check wins. For example, intSiteID = 0
    ''' together with intPriorityID = 11 returns -107, not -101. Passing intCallID = -1 asks for a
    ''' new number, and any other value above -100 is used as the call ID as given.
    ''' </summary>
    <WebMethod(Description:="Log a new Call")> _
    Public Function LogNewCall(ByVal intCallID As Integer, _
                                ByVal intCallPID As Integer, _
                                ByVal intSiteID As Integer, _
                                ByVal intHDUserID As Integer, _
                                ByVal strClosed As String, _
                                ByVal intResUserID As String, _
                                ByVal intCallType As Integer, _
                                ByVal intReceivedBy As Integer, _
                                ByVal intCallStatusID As Integer, _
                                ByVal strSubject As String, _
                                ByVal strDescription As String, _
                                ByVal intSolutionTypeID As Integer, _
                                ByVal strSolution As String, _
                                ByVal intPriorityID As Integer, _
                                ByVal intKey1 As Integer, _
                                ByVal intKey2 As Integer, _
                                ByVal intKey3 As Integer, _
                                ByVal strDueDate As String, _
                                ByVal intQueueID As Integer, _
                                ByVal intGroupID As Integer, _
                                ByVal intUserID As Integer, _
                                ByVal strEstSolDate As String, _
                                ByVal intClosedOnCall As Integer, _
                                ByVal intOpenNotificationOnLog As Integer, _
                                ByVal intCloseNotificationOnLog As Integer, _
                                ByVal intCompanyID As Integer, _
                                ByVal intContactID As Integer, _
                                ByVal strCompanyIDGUID As String, _
                                ByVal strContactIDGUID As String, _
                                ByVal strCompanyName As String, _
                                ByVal strFirstName As String, _
                                ByVal strLastName As String, _
                                ByVal strEmail As String, _
                                ByVal strUsername As String, _
                                ByVal strPhone As String, _
                                ByVal strDivision As String, _
                                ByVal strDepartment As String, _
                                ByVal strLocation As String, _
                                ByVal strComputer As String, _
                                ByVal intReqCompanyID As Integer, _
                                ByVal intReqContactID As Integer, _
                                ByVal strReqCompanyIDGUID As String, _
                                ByVal strReqContactIDGUID As String, _
                                ByVal strReqCompanyName As String, _
                                ByVal strReqFirstName As String, _
                                ByVal strReqLastName As String, _
                                ByVal strReqEmail As String, _
                                ByVal strReqUsername As String, _
                                ByVal strReqPhone As String, _
                                ByVal strReqDivision As String, _
                                ByVal strReqDepartment As String, _
                                ByVal strReqLocation As String, _
                                ByVal strReqComputer As String) As Integer

        ' All four detail objects share strConnect; the queue, group and user objects are only
        ' used after a successful save, to turn IDs into names for the audit text.
        Dim oCallDetails As New CallDetails
        Dim oQueueDetails As New QueueDetails
        Dim oGroupDetails As New GroupDetails
        Dim oUserDetails As New UserDetails
        Dim intAuditLogID As Integer = 0
        Dim strEventDetail As String = ""

        oCallDetails.ConnectionString = strConnect
        oQueueDetails.ConnectionString = strConnect
        oGroupDetails.ConnectionString = strConnect
        oUserDetails.ConnectionString = strConnect

        ' A positive ID that already loads as an existing call is rejected with -100, so this
        ' method never overwrites a stored call.
        If intCallID > 0 Then
            oCallDetails.CallID = intCallID
            If oCallDetails.GetCallDetails = True Then
                intCallID = -100
            End If
        End If

        ' The site, logging user, call type and receiving user are required; any value below 1
        ' sets codes -101 to -104 in that order.
        If intSiteID < 1 Then
            intCallID = -101
        End If
        If intHDUserID < 1 Then
            intCallID = -102
        End If
        If intCallType < 1 Then
            intCallID = -103
        End If
        If intReceivedBy < 1 Then
            intCallID = -104
        End If

        '---CallStatusID---
        '1=Open
        '2 =In Progress
        '3 =Unassigned
        '4=On Hold
        '5=Resolved
        '6=Closed
        '7=Reopened
        '8=Completed
        Select Case intCallStatusID
            ' The empty arm accepts the eight listed status IDs; anything else, including 0, sets
            ' -105.
            Case 1, 2, 3, 4, 5, 6, 7, 8

            Case Else
                intCallID = -105
        End Select

        Select Case intSolutionTypeID
            '---Solution ID---
            '1 = Permanent Fix
            '2 = Work Around
            '3 = Temporary Fix
            Case 1, 2, 3

            ' Only solution types 1 to 3 are accepted; anything else sets -106.
            Case Else
                intCallID = -106
        End Select

        Select Case intPriorityID
            '---Priority ID---
            '1 = CRITICAL Outage
            '2 = CRITICAL Work Halted
            '3 = Urgent Work Impaired
            '4 = Significant Work Impaired
            '5 = Non-Critical Work Impaired
            '6 = Single User Work Impaired
            '7 = Not Work Impaired
            '8 = High
            '9 = Medium
            '10 = Low
            Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 10

            ' Priorities 1 to 10 are accepted; anything else sets -107. The same priority ID later
            ' drives Get_DueDate in the template path.
            Case Else
                intCallID = -107
        End Select

        ' The optional key, queue, group and user IDs are normalised rather than rejected: values
        ' below 1 become 0, except the queue, which falls back to queue 1.
        If intKey1 < 1 Then
            intKey1 = 0
        End If
        If intKey2 < 1 Then
            intKey2 = 0
        End If
        If intKey3 < 1 Then
            intKey3 = 0
        End If
        If intQueueID < 1 Then
            intQueueID = 1
        End If
        If intGroupID < 1 Then
            intGroupID = 0
        End If
        If intUserID < 1 Then
            intUserID = 0
        End If
        ' The three flag parameters must be exactly 0 or 1; -108, -109 and -110 flag the first,
        ' second and third respectively.
        If intClosedOnCall <> 0 And intClosedOnCall <> 1 Then
            intCallID = -108
        End If
        If intOpenNotificationOnLog <> 0 And intOpenNotificationOnLog <> 1 Then
            intCallID = -109
        End If
        If intCloseNotificationOnLog <> 0 And intCloseNotificationOnLog <> 1 Then
            intCallID = -110
        End If

        ' Every validation code is -100 or lower, so this test lets through only inputs that
        ' passed every check.
        If intCallID > -100 Then
            Try
                ' -1 is the request for a fresh number; it is taken from the same sequence that
                ' Get_NewCall serves to other callers.
                If intCallID = -1 Then
                    '---Get the next available Call Number
                    intCallID = Get_NewCall()
                End If

                oCallDetails.CallID = intCallID
                oCallDetails.CallPID = intCallPID
                oCallDetails.SiteID = intSiteID
                oCallDetails.HDUserID = intHDUserID
                ' Date strings are stored only when IsDate accepts them; an empty or unparseable
                ' string leaves the field as Nothing, which is the default Date value.
                If IsDate(strClosed) = True Then
                    oCallDetails.Closed = strClosed
                Else
                    oCallDetails.Closed = Nothing
                End If
                oCallDetails.ResUserID = intResUserID
                ' A new call starts with no elapsed time and no hot-news link, whatever the caller
                ' sent.
                oCallDetails.ElapsedTime = 0
                oCallDetails.CallTypeID = intCallType
                oCallDetails.ReceivedByID = intReceivedBy
                oCallDetails.CallStatusID = intCallStatusID
                oCallDetails.Problem = strSubject
                oCallDetails.Description = strDescription
                oCallDetails.HotNewsID = 0
                oCallDetails.SolutionTypeID = intSolutionTypeID
                oCallDetails.Solution = strSolution
                oCallDetails.PriorityID = intPriorityID
                oCallDetails.Key1 = intKey1
                oCallDetails.Key2 = intKey2
                oCallDetails.Key3 = intKey3
                If IsDate(strDueDate) = True Then
                    oCallDetails.DueDate = strDueDate
                Else
                    oCallDetails.DueDate = Nothing
                End If
                oCallDetails.QueueID = intQueueID
                oCallDetails.SkillGroupID = intGroupID
                oCallDetails.UserID = intUserID
                If IsDate(strEstSolDate) = True Then
                    oCallDetails.EstSolDate = strEstSolDate
                Else
                    oCallDetails.EstSolDate = Nothing
                End If
                ' Notification is the numeric form of the open-notification flag, and
                ' OpenNotificationOnLog below holds the same choice as a Boolean.
                If intOpenNotificationOnLog = 1 Then
                    oCallDetails.Notification = 1
                Else
                    oCallDetails.Notification = 0
                End If
                oCallDetails.EmailNotification = False
                If intOpenNotificationOnLog = 1 Then
                    oCallDetails.OpenNotificationOnLog = True
                Else
                    oCallDetails.OpenNotificationOnLog = False
                End If
                ' ClosedOnCall becomes True only for an input of exactly 1; the earlier check has
                ' already rejected anything other than 0 or 1.
                If intClosedOnCall = 1 Then
                    oCallDetails.ClosedOnCall = True
                Else
                    oCallDetails.ClosedOnCall = False
                End If
                oCallDetails.DueDateNotification = False
                oCallDetails.EstSolDateNotification = False
                oCallDetails.CompanyID = intCompanyID
                oCallDetails.ContactID = intContactID
                oCallDetails.CompanyIDGUID = strCompanyIDGUID
                oCallDetails.ContactIDGUID = strContactIDGUID
                oCallDetails.CompanyName = strCompanyName
                oCallDetails.FirstName = strFirstName
                oCallDetails.LastName = strLastName
                oCallDetails.Email = strEmail
                oCallDetails.Username = strUsername
                oCallDetails.Phone = strPhone
                oCallDetails.Division = strDivision
                oCallDetails.Department = strDepartment
                oCallDetails.Location = strLocation
                oCallDetails.Computer = strComputer

                oCallDetails.ReqCompanyID = intReqCompanyID
                oCallDetails.ReqContactID = intReqContactID
                oCallDetails.ReqCompanyIDGUID = strReqCompanyIDGUID
                oCallDetails.ReqContactIDGUID = strReqContactIDGUID
                oCallDetails.ReqCompanyName = strReqCompanyName
                oCallDetails.ReqFirstName = strReqFirstName
                oCallDetails.ReqLastName = strReqLastName
                oCallDetails.ReqEmail = strReqEmail
                oCallDetails.ReqUsername = strReqUsername
                oCallDetails.ReqPhone = strReqPhone
                oCallDetails.ReqDivision = strReqDivision
                oCallDetails.ReqDepartment = strReqDepartment
                oCallDetails.ReqLocation = strReqLocation
                oCallDetails.ReqComputer = strReqComputer

                ' The follow-up steps run only when the call row was written. The queue, group and
                ' user lookups copy names onto oCallDetails so the audit text shows names rather
                ' than bare IDs.
                If oCallDetails.SetCallDetails = True Then
                    oQueueDetails.QueueID = oCallDetails.QueueID
                    oQueueDetails.GetQueueDetails()
                    oCallDetails.QueueName = oQueueDetails.QueueName

                    oGroupDetails.GroupID = oCallDetails.SkillGroupID
                    oGroupDetails.SetGroupDetails()
                    oCallDetails.SkillGroupName = oGroupDetails.GroupName

                    oUserDetails.UserID = oCallDetails.UserID
                    oUserDetails.GetUserDetails()
                    oCallDetails.UserFirstName = oUserDetails.UserFirstName
                    oCallDetails.UserLastName = oUserDetails.UserLastName

                    ' Builds the audit text as CRLF-separated "label: value" lines. Most labels
                    ' come from the shared SysLabels collection, so renaming a label in settings
                    ' changes this text without any code change.
                    strEventDetail = ""
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel2") & ": " & CStr(oCallDetails.CallID) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Logged By: " & CStr(oCallDetails.HDUserFullName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel3") & ": " & CStr(oCallDetails.Problem) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel4") & ": " & CStr(oCallDetails.CallType) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Received By: " & CStr(oCallDetails.ReceivedBy) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel5") & ": " & CStr(oCallDetails.Description) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel6") & ": " & CStr(oCallDetails.SolutionType) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel7") & ": " & CStr(oCallDetails.Solution) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel8") & ": " & CStr(oCallDetails.QueueName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel9") & ": " & CStr(oCallDetails.SkillGroupName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel10") & ": " & CStr(oCallDetails.UserFirstName) & " " & CStr(oCallDetails.UserLastName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel11") & ": " & CStr(oCallDetails.PriorityID) & Chr(13) & Chr(10)
                    ' GetKey turns each stored key ID into its display text, giving "Unassigned"
                    ' when the ID is 0 or no matching row is found.
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel12") & ": " & GetKey(1, oCallDetails.Key1) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel13") & ": " & GetKey(2, oCallDetails.Key2) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel14") & ": " & GetKey(3, oCallDetails.Key3) & Chr(13) & Chr(10)
                    ' Comparing with Nothing tests for the default Date value, which is what an
                    ' unparsed due date was set to above; the label is then written with an empty
                    ' value.
                    If oCallDetails.DueDate <> Nothing Then
                        strEventDetail = strEventDetail & "Due Date: " & CStr(oCallDetails.DueDate) & Chr(13) & Chr(10)
                    Else
                        strEventDetail = strEventDetail & "Due Date: " & Chr(13) & Chr(10)
                    End If
                    If oCallDetails.EstSolDate <> Nothing Then
                        strEventDetail = strEventDetail & "Est Soln Date: " & CStr(oCallDetails.EstSolDate) & Chr(13) & Chr(10)
                    Else
                        strEventDetail = strEventDetail & "Est Soln Date: " & Chr(13) & Chr(10)
                    End If
                    strEventDetail = strEventDetail & "Primary Requestor " & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Company: " & CStr(oCallDetails.CompanyName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "First Name: " & CStr(oCallDetails.FirstName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Last Name: " & CStr(oCallDetails.LastName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Email: " & CStr(oCallDetails.Email) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel15") & ": " & CStr(oCallDetails.Division) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel16") & ": " & CStr(oCallDetails.Department) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel17") & ": " & CStr(oCallDetails.Location) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel18") & ": " & CStr(oCallDetails.Computer) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel19") & ": " & CStr(oCallDetails.Username) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Secondary Requestor " & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Company: " & CStr(oCallDetails.ReqCompanyName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "First Name: " & CStr(oCallDetails.ReqFirstName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Last Name: " & CStr(oCallDetails.ReqLastName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Email: " & CStr(oCallDetails.ReqEmail) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel15") & ": " & CStr(oCallDetails.ReqDivision) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel16") & ": " & CStr(oCallDetails.ReqDepartment) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel17") & ": " & CStr(oCallDetails.ReqLocation) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel18") & ": " & CStr(oCallDetails.ReqComputer) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel19") & ": " & CStr(oCallDetails.ReqUsername) & Chr(13) & Chr(10)

                    ' The audit number is allocated only after the call has been saved, so failed
                    ' validations and failed saves do not use up audit numbers.
                    intAuditLogID = Get_NewActionCount()
                    Dim oRepSrv As New ReplicationService

                    ' Both timestamps use the "yyyy/MM/dd hh:mm:ss tt" pattern, a 12-hour clock
                    ' with an AM/PM marker. The fixed numeric arguments are passed through as they
                    ' stand.
                    If oRepSrv.Set_AuditLog(intAuditLogID, intCallID, intCallPID, intSiteID, _
                                    20, Format(Now(), "yyyy/MM/dd hh:mm:ss tt"), Format(Now(), "yyyy/MM/dd hh:mm:ss tt"), 0, intHDUserID, _
                                    strEventDetail, "", "", "", "", "", "", oCallDetails.Problem, intResUserID, 1, 0) = False Then
                        ' An audit failure turns the result into -99, and the check below then
                        ' skips the billing step.
                        intCallID = -99
                    End If

                    If intCallID <> -99 Then
                        ' The billing row for the new call is created with zero and empty values;
                        ' if it fails, the result is -99 even though the call and its audit entry
                        ' remain.
                        If oRepSrv.Set_Billing(intCallID, intSiteID, 0, 0, 0, "", 0, "", 0, "", "", "", "") = False Then
                            intCallID = -99
                        End If
                    End If

                    oRepSrv = Nothing
                Else
                    ' The save itself failed, so nothing else was written for this call.
                    intCallID = -99
                End If
            Catch ex As Exception
                ' Any exception gives -99, whichever step raised it, including steps that ran
                ' after the call row was already written.
                intCallID = -99
            End Try
        End If

        ' The references are cleared on every path before the result code is returned.
        oCallDetails = Nothing
        oQueueDetails = Nothing
        oGroupDetails = Nothing
        oUserDetails = Nothing

        Return intCallID

    End Function

    ''' <summary>
    ''' Passes Nothing, which for a Date is its default value, so LogNewCallByTemplate takes the
    ''' branch that computes the due date from the queue. MessageName gives the two template methods
    ''' distinct SOAP operation names.
    ''' </summary>
    <WebMethod(Description:="Log a new Call by template", MessageName:="LogNewCallByTemplate_DefaultDueDate")> _
    Public Function LogNewCallByTemplateID(ByVal intTemplateID As Integer) As Integer

        Return LogNewCallByTemplate(intTemplateID, Nothing)

    End Function

    ''' <summary>
    ''' Returns the new call ID, or -1 when the template does not load, the call save fails or an
    ''' exception escapes. Failures in the audit, form or task steps do not change the result: audit
    ''' results are stored but not tested, form results are ignored, and each task failure is logged
    ''' and skipped.
    ''' </summary>
    <WebMethod(Description:="Log a new Call by template, override default Due Date", MessageName:="LogNewCallByTemplate")> _
    Public Function LogNewCallByTemplate(ByVal intTemplateID As Integer, ByVal datReqDueDate As Date) As Integer

        Dim bSuccessful As Boolean = False
        Dim i As Integer
        Dim intCallID As Integer = -1
        Dim intQueueID As Integer = 0
        Dim intPriorityID As Integer = 0
        Dim datDueDate As Date
        ' The call is logged under this service's own site and region from the shared settings,
        ' not under values from the template.
        Dim intLoggedSiteID As Integer = oGlobalSettings.SiteID
        Dim intLoggedRegion As Integer = oGlobalSettings.Region
        Dim strMailText As String = ""
        Dim strMailSubject As String = ""
        Dim strMailTo As String = ""
        Dim strEventDetail As String = ""
        Dim strNotificationText As String = ""
        Dim intSendOpenNotification As Integer = 0
        Dim intNotificationType As Integer = 0
        Dim intAuditLogResult As Integer = 0

        Dim oCallTemplateDetails As New CallTemplateDetails
        Dim oQueueDetails As New QueueDetails
        Dim oOpenConfirmation As New OpenConfirmation
        Dim oCallDetails As New CallDetails
        Dim oMU As New MailUtil
        Dim oCallActionDetails As New ActionDetails

        ' Resets the working strings and the due date before use; datDueDate keeps the default
        ' Date value until one of the branches below assigns it.
        datDueDate = Nothing
        strMailSubject = ""
        strMailText = ""
        strMailTo = ""
        strEventDetail = ""

        oCallTemplateDetails.ConnectionString = strConnect
        oQueueDetails.ConnectionString = strConnect
        oOpenConfirmation.ConnectionString = strConnect
        oCallDetails.ConnectionString = strConnect
        oMU.ConnectionString = strConnect
        oCallActionDetails.ConnectionString = strConnect

        Try
            oCallTemplateDetails.TemplateID = intTemplateID
            ' A call number is taken only after the template loads, so an unknown template ID uses
            ' up no number and returns -1.
            If oCallTemplateDetails.GetCallTemplateDetails = True Then

                '---Get the next available Call Number
                intCallID = Get_NewCall()
                intQueueID = oCallTemplateDetails.QueueID
                intPriorityID = oCallTemplateDetails.PriorityID

                oQueueDetails.QueueID = intQueueID
                oQueueDetails.GetQueueDetails()

                ' Any supplied date other than the default value overrides the queue rules.
                ' Otherwise Get_DueDate works from the template's queue and priority, counting
                ' from the current time.
                If datReqDueDate <> Nothing Then
                    datDueDate = datReqDueDate
                Else
                    datDueDate = Get_DueDate(intQueueID, intPriorityID, Now())
                End If

                '---Log new call
                oCallDetails.CallID = intCallID
                ' Everything below is copied from the template except the site, the due date and
                ' the estimated solution date; the estimated solution date is cleared so the new
                ' call starts without one.
                oCallDetails.SiteID = intLoggedSiteID
                oCallDetails.CallStatus = oCallTemplateDetails.CallStatus
                oCallDetails.CallStatusID = oCallTemplateDetails.CallStatusID
                oCallDetails.CallType = oCallTemplateDetails.CallType
                oCallDetails.CallTypeID = oCallTemplateDetails.CallTypeID
                oCallDetails.CompanyName = oCallTemplateDetails.CompanyName
                oCallDetails.CompanyID = oCallTemplateDetails.CompanyID
                oCallDetails.ContactID = oCallTemplateDetails.ContactID
                oCallDetails.CompanyIDGUID = oCallTemplateDetails.CompanyIDGUID
                oCallDetails.ContactIDGUID = oCallTemplateDetails.ContactIDGUID
                oCallDetails.Computer = oCallTemplateDetails.Computer
                oCallDetails.DateEntered = oCallTemplateDetails.DateEntered
                oCallDetails.Department = oCallTemplateDetails.Department
                oCallDetails.Description = oCallTemplateDetails.Description
                oCallDetails.Division = oCallTemplateDetails.Division
                oCallDetails.DueDate = datDueDate
                oCallDetails.EstSolDate = Nothing
                oCallDetails.Email = oCallTemplateDetails.Email
                oCallDetails.FirstName = oCallTemplateDetails.FirstName
                oCallDetails.HDUserFirstName = oCallTemplateDetails.HDUserFirstName
                oCallDetails.HDUserFullName = oCallTemplateDetails.HDUserFullName
                oCallDetails.HDUserID = oCallTemplateDetails.HDUserID
                oCallDetails.HDUserLastName = oCallTemplateDetails.HDUserLastName
                oCallDetails.Key1 = oCallTemplateDetails.Key1
                oCallDetails.Key1Text = oCallTemplateDetails.Key1Text
                oCallDetails.Key2 = oCallTemplateDetails.Key2
                oCallDetails.Key2Text = oCallTemplateDetails.Key2Text
                oCallDetails.Key3 = oCallTemplateDetails.Key3
                oCallDetails.Key3Text = oCallTemplateDetails.Key3Text
                oCallDetails.LastName = oCallTemplateDetails.LastName
                oCallDetails.Location = oCallTemplateDetails.Location
                oCallDetails.Phone = oCallTemplateDetails.Phone
                oCallDetails.PriorityID = oCallTemplateDetails.PriorityID
                oCallDetails.Problem = oCallTemplateDetails.Problem
                oCallDetails.QueueID = oCallTemplateDetails.QueueID
                oCallDetails.QueueName = oCallTemplateDetails.QueueName
                oCallDetails.ReceivedBy = oCallTemplateDetails.ReceivedBy
                oCallDetails.ReceivedByID = oCallTemplateDetails.ReceivedByID
                oCallDetails.ReqCompanyName = oCallTemplateDetails.ReqCompanyName
                oCallDetails.ReqCompanyID = oCallTemplateDetails.ReqCompanyID
                oCallDetails.ReqContactID = oCallTemplateDetails.ReqContactID
                oCallDetails.ReqCompanyIDGUID = oCallTemplateDetails.ReqCompanyIDGUID
                oCallDetails.ReqContactIDGUID = oCallTemplateDetails.ReqContactIDGUID
                oCallDetails.ReqComputer = oCallTemplateDetails.ReqComputer
                oCallDetails.ReqDepartment = oCallTemplateDetails.ReqDepartment
                oCallDetails.ReqDivision = oCallTemplateDetails.ReqDivision
                oCallDetails.ReqEmail = oCallTemplateDetails.ReqEmail
                oCallDetails.ReqFirstName = oCallTemplateDetails.ReqFirstName
                oCallDetails.ReqLastName = oCallTemplateDetails.ReqLastName
                oCallDetails.ReqLocation = oCallTemplateDetails.ReqLocation
                oCallDetails.ReqPhone = oCallTemplateDetails.ReqPhone
                oCallDetails.ReqUsername = oCallTemplateDetails.ReqUsername
                oCallDetails.SkillGroupID = oCallTemplateDetails.SkillGroupID
                oCallDetails.SkillGroupName = oCallTemplateDetails.SkillGroupName
                oCallDetails.Solution = oCallTemplateDetails.Solution
                oCallDetails.SolutionType = oCallTemplateDetails.SolutionType
                oCallDetails.SolutionTypeID = oCallTemplateDetails.SolutionTypeID
                oCallDetails.UserFirstName = oCallTemplateDetails.UserFirstName
                oCallDetails.UserFullName = oCallTemplateDetails.UserFullName
                oCallDetails.UserID = oCallTemplateDetails.UserID
                oCallDetails.UserLastName = oCallTemplateDetails.UserLastName
                oCallDetails.Username = oCallTemplateDetails.Username
                ' The new call is never closed on logging. Whether an open confirmation is flagged
                ' follows the queue's OpenConfirmationOnAutoLog setting, and Notification is set
                ' to -1 here, unlike the 0 or 1 that LogNewCall writes.
                oCallDetails.ClosedOnCall = False
                oCallDetails.CloseNotificationOnLog = False
                oCallDetails.OpenNotificationOnLog = oQueueDetails.OpenConfirmationOnAutoLog
                oCallDetails.Notification = -1
                oCallDetails.EmailNotification = False
                oCallDetails.CallLocked = 0

                ' Every later step needs the saved call, so a failed save skips straight to
                ' returning -1.
                If oCallDetails.SetCallDetails = True Then
                    bSuccessful = True

                    ' Same layout as the audit text in LogNewCall, with three differences: key
                    ' values come from the template's KeyNText fields instead of GetKey lookups,
                    ' phone lines are included, and the due date is formatted "dd-MM-yyyy
                    ' HH:mm:ss".
                    strEventDetail = ""
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel2") & ": " & oCallDetails.CallID.ToString & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Logged By: " & CStr(oCallDetails.HDUserFullName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel3") & ": " & CStr(oCallDetails.Problem) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel4") & ": " & CStr(oCallDetails.CallType) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Received By: " & CStr(oCallDetails.ReceivedBy) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel5") & ": " & CStr(oCallDetails.Description) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel6") & ": " & CStr(oCallDetails.SolutionType) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel7") & ": " & CStr(oCallDetails.Solution) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel8") & ": " & CStr(oCallDetails.QueueName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel9") & ": " & CStr(oCallDetails.SkillGroupName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel10") & ": " & CStr(oCallDetails.UserFullName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel11") & ": " & CStr(oCallDetails.PriorityID.ToString) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel12") & ": " & CStr(oCallDetails.Key1Text) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel13") & ": " & CStr(oCallDetails.Key2Text) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel14") & ": " & CStr(oCallDetails.Key3Text) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Due Date: " & CStr(Format(oCallDetails.DueDate, "dd-MM-yyyy HH:mm:ss")) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Est Soln Date: " & "" & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Primary Requestor " & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Company: " & CStr(oCallDetails.CompanyName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "First Name: " & CStr(oCallDetails.FirstName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Last Name: " & CStr(oCallDetails.LastName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Email: " & CStr(oCallDetails.Email) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Phone: " & CStr(oCallDetails.Phone) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel15") & ": " & CStr(oCallDetails.Division) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel16") & ": " & CStr(oCallDetails.Department) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel17") & ": " & CStr(oCallDetails.Location) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel18") & ": " & CStr(oCallDetails.Computer) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel19") & ": " & CStr(oCallDetails.Username) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Secondary Requestor " & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Company: " & CStr(oCallDetails.ReqCompanyName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "First Name: " & CStr(oCallDetails.ReqFirstName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Last Name: " & CStr(oCallDetails.ReqLastName) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Email: " & CStr(oCallDetails.ReqEmail) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & "Phone: " & CStr(oCallDetails.ReqPhone) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel15") & ": " & CStr(oCallDetails.ReqDivision) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel16") & ": " & CStr(oCallDetails.ReqDepartment) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel17") & ": " & CStr(oCallDetails.ReqLocation) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel18") & ": " & CStr(oCallDetails.ReqComputer) & Chr(13) & Chr(10)
                    strEventDetail = strEventDetail & oGlobalSettings.SysLabels("SysLabel19") & ": " & CStr(oCallDetails.ReqUsername) & Chr(13) & Chr(10)

                    '---Actions Auditlog for new call---
                    intAuditLogResult = oCallActionDetails.Update_AuditLog(intCallID, 0, intLoggedSiteID, 20, 1, _
                                                                            strEventDetail, "", "", "", "", oCallDetails.Problem, _
                                                                            "", "", 0, 0, 1, 1)

                    '---Set Open Confirmation---
                    oOpenConfirmation.QueueID = intQueueID
                    ' After this call, the Subject and Message read from oOpenConfirmation for the
                    ' queue are used to build the open-confirmation mail.
                    oOpenConfirmation.SetOpenConfirmation()

                    ' Falls back to an empty recipient when the queue has no primary address.
                    If oQueueDetails.PrimaryAddress <> "" Then
                        strMailTo = oQueueDetails.PrimaryAddress
                    Else
                        strMailTo = ""
                    End If

                    ' Adds the call tag to the subject. For example, subject "Call opened" with
                    ' prefix "[", suffix "]" and call 1234 gives "Call opened [1234]". When the
                    ' stored subject is empty, the subject stays empty and gets no tag.
                    If oOpenConfirmation.Subject <> "" Then
                        strMailSubject = oOpenConfirmation.Subject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                    Else
                        strMailSubject = ""
                    End If

                    strMailText = oOpenConfirmation.Message
                    ' The queue signature, when set, is appended directly after the message text
                    ' with no separator added.
                    If oQueueDetails.QueueSignature <> "" Then
                        strMailText = strMailText & oQueueDetails.QueueSignature
                    End If
                    ' Placeholders in the subject and body are expanded only when MailUtil can
                    ' load the new call; otherwise the raw template text is stored.
                    If oMU.GetCallDetails(intCallID) = True Then
                        strMailSubject = oMU.ParseMailText(strMailSubject, intLoggedRegion)
                        strMailText = oMU.ParseMailText(strMailText, intLoggedRegion)
                    End If

                    ' The numeric notification type is passed through to Update_AuditLog as it
                    ' stands, together with a text built from SysLabel1.
                    intNotificationType = 21
                    strNotificationText = CStr(oGlobalSettings.SysLabels("SysLabel1") & " open confirmation")

                    ' The notification entry is written either way; the queue's auto-log
                    ' confirmation setting only decides the send flag passed with it.
                    If oQueueDetails.OpenConfirmationOnAutoLog = True Then
                        intSendOpenNotification = 1
                    Else
                        intSendOpenNotification = 0
                    End If
                    intAuditLogResult = oCallActionDetails.Update_AuditLog(intCallID, 0, intLoggedSiteID, intNotificationType, 1, _
                                        strNotificationText, "", "", "", "", strMailSubject, strMailText, _
                                        "", 0, 0, intSendOpenNotification, 1)

                    '---Assigned User notification---
                    If oCallDetails.UserID <> 0 Then
                        ' This block runs only when the template assigns a user. It builds the
                        ' assignment subject and body from the queue's CAA fields in the same way
                        ' as the confirmation, and always passes a send flag of 1.
                        If oQueueDetails.CAASubject <> "" Then
                            strMailSubject = oQueueDetails.CAASubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                        Else
                            strMailSubject = ""
                        End If

                        strMailText = oQueueDetails.CAAMessage
                        If oQueueDetails.QueueSignature <> "" Then
                            strMailText = strMailText & oQueueDetails.QueueSignature
                        End If
                        If oMU.GetCallDetails(intCallID) = True Then
                            strMailSubject = oMU.ParseMailText(strMailSubject, intLoggedRegion)
                            strMailText = oMU.ParseMailText(strMailText, intLoggedRegion)
                        End If

                        ' A different notification type from the open confirmation, passed through
                        ' as it stands.
                        intNotificationType = 25
                        strNotificationText = CStr(oGlobalSettings.SysLabels("SysLabel1") & " assignment alert")
                        intSendOpenNotification = 1
                        intAuditLogResult = oCallActionDetails.Update_AuditLog(intCallID, 0, intLoggedSiteID, intNotificationType, 1, _
                                            strNotificationText, "", "", "", "", strMailSubject, strMailText, _
                                            "", 0, 0, intSendOpenNotification, 1)
                    End If
                    '---------------------------------

                    '---Add any Call forms---
                    BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Form Templates")
                    ' Each template form with a non-null FormID is attached to the new call as
                    ' record type 1, the same type Get_CallTemplateForms filters on. The Boolean
                    ' result of AddFormToCall is not checked, so a failed attachment does not
                    ' affect the returned call ID.
                    Dim objFormDs As New DataSet
                    Dim intFormID As Integer = 0

                    intFormID = 0
                    objFormDs = Get_CallTemplateForms(intTemplateID)
                    ' When the form query fails, Get_CallTemplateForms returns the empty DataSet
                    ' it created, so the table count is 0 and the loop is skipped.
                    If objFormDs.Tables.Count <> 0 Then
                        For i = 0 To objFormDs.Tables(0).Rows.Count - 1
                            intFormID = 0
                            If IsDBNull(objFormDs.Tables(0).Rows(i).Item("FormID")) = False Then
                                intFormID = CInt(objFormDs.Tables(0).Rows(i).Item("FormID"))
                                AddFormToCall(intCallID, 1, intFormID)
                            End If
                        Next
                    End If
                    ' The DataSet is disposed whether or not any rows were found.
                    objFormDs.Dispose()
                    objFormDs = Nothing
                    '------------------------


                    '---Add any Tasks---
                    BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Templates")
                    ' Each template task is added only when its template row resolves to a due
                    ' date and its action template loads. The task due date is an offset in
                    ' seconds from the call's entry date (RelativeToID 1) or from its due date
                    ' (RelativeToID 2).
                    Dim objTasksDs As New DataSet
                    Dim intActionTemplateID As Integer = 0
                    Dim intRelativeToID As Integer = 0
                    Dim intRelativeToValue As Integer = 0
                    Dim bOkToAdd As Boolean = False
                    Dim dtActionDueDate As Date = Nothing

                    objTasksDs = Get_CallTemplateTasks(intTemplateID)
                    If objTasksDs.Tables.Count <> 0 Then
                        For i = 0 To objTasksDs.Tables(0).Rows.Count - 1
                            ' All per-row values are reset so nothing carries over from the
                            ' previous task row.
                            bOkToAdd = False
                            dtActionDueDate = Nothing
                            intActionTemplateID = 0
                            intRelativeToID = 0
                            intRelativeToValue = 0

                            ' The try sits inside the loop, so one failing task is logged and the
                            ' remaining tasks are still attempted.
                            Try
                                If IsDBNull(objTasksDs.Tables(0).Rows(i).Item("ActionTemplateID")) = False Then
                                    intActionTemplateID = CInt(objTasksDs.Tables(0).Rows(i).Item("ActionTemplateID"))

                                    If IsDBNull(objTasksDs.Tables(0).Rows(i).Item("RelativeToID")) = False Then
                                        intRelativeToID = CInt(objTasksDs.Tables(0).Rows(i).Item("RelativeToID"))
                                    End If
                                    If IsDBNull(objTasksDs.Tables(0).Rows(i).Item("RelativeToValue")) = False Then
                                        intRelativeToValue = CInt(objTasksDs.Tables(0).Rows(i).Item("RelativeToValue"))
                                    End If

                                    '---Relative To Types---
                                    '0 = None
                                    '1 = Call Created
                                    '2 = Due Date
                                    Select Case intRelativeToID
                                        Case 1
                                            ' Example: RelativeToValue 3600 with RelativeToID 1
                                            ' gives a due date one hour after
                                            ' oCallDetails.DateEntered; a negative value moves the
                                            ' task earlier.
                                            dtActionDueDate = DateAdd(DateInterval.Second, intRelativeToValue, oCallDetails.DateEntered)
                                        Case 2
                                            ' Example: a call due at 10:00 with RelativeToValue
                                            ' 7200 gives a task due at 12:00 on the same day.
                                            dtActionDueDate = DateAdd(DateInterval.Second, intRelativeToValue, oCallDetails.DueDate)
                                    End Select

                                    ' RelativeToID 0, or any value other than 1 or 2, leaves the
                                    ' default Date value, so that task row is skipped entirely.
                                    If dtActionDueDate <> Nothing Then
                                        Dim objATD As New Global.AlreRen.belroLor.Library.ActionTemplateDetails
                                        objATD.ConnectionString = strConnect
                                        objATD.TemplateID = intActionTemplateID


                                        ' A task number is allocated only for action templates
                                        ' that load, so skipped rows use up no numbers.
                                        If objATD.GetActionTemplateDetails = True Then
                                            Dim intActionID As Integer = 0
                                            intActionID = 0

                                            '---Get a new action number
                                            intActionID = Get_NewCallAction()

                                            ' Copies the action template into a new task on this
                                            ' call; the entry time is now, the logging user is
                                            ' fixed at ID 1, the site is this service's site, and
                                            ' all five recipient lists are empty.
                                            Dim objCAD As New Global.AlreRen.belroLor.Library.CallActionDetails
                                            objCAD.ConnectionString = strConnect
                                            objCAD.CallID = intCallID
                                            objCAD.CallActionID = intActionID
                                            objCAD.ActionCustom1ID = objATD.ActionCustom1ID
                                            objCAD.ActionCustom2ID = objATD.ActionCustom2ID
                                            objCAD.ActionCustom3ID = objATD.ActionCustom3ID
                                            objCAD.ActionDescription = objATD.ActionDescription
                                            objCAD.ActionStatusID = objATD.ActionStatusID
                                            objCAD.ActionTitle = objATD.ActionTitle
                                            objCAD.ActionTypeID = objATD.ActionTypeID
                                            objCAD.AssignedToCompanyID = objATD.AssignedToCompanyID
                                            objCAD.AssignedToCompanyIDGUID = objATD.AssignedToCompanyIDGUID
                                            objCAD.AssignedToContactID = objATD.AssignedToContactID
                                            objCAD.AssignedToContactIDGUID = objATD.AssignedToContactIDGUID
                                            objCAD.AssignedToCompanyName = objATD.AssignedToCompanyName

                                            objCAD.AssignedToFirstName = objATD.AssignedToFirstName
                                            objCAD.AssignedToLastName = objATD.AssignedToLastName
                                            objCAD.AssignedToEmail = objATD.AssignedToEmail
                                            objCAD.AssignedToDivision = objATD.AssignedToDivision
                                            objCAD.AssignedToDepartment = objATD.AssignedToDepartment
                                            objCAD.AssignedToLocation = objATD.AssignedToLocation
                                            objCAD.AssignedToComputer = objATD.AssignedToComputer
                                            objCAD.AssignedToPhone = objATD.AssignedToPhone
                                            objCAD.AssignedToUsername = objATD.AssignedToUsername
                                            objCAD.DateEntered = Now()
                                            objCAD.DueDate = dtActionDueDate
                                            objCAD.HDUserID = 1
                                            objCAD.Notes = objATD.Notes
                                            objCAD.PercentComplete = objATD.PercentComplete
                                            objCAD.Resolution = objATD.Resolution
                                            objCAD.RiskID = objATD.RiskID
                                            objCAD.SiteID = intLoggedSiteID
                                            objCAD.Recipients1 = ""
                                            objCAD.Recipients2 = ""
                                            objCAD.Recipients3 = ""
                                            objCAD.Recipients4 = ""
                                            objCAD.Recipients5 = ""
                                            ' The task details are saved before its escalations
                                            ' are set, and both use the CallID and CallActionID
                                            ' assigned above.
                                            objCAD.SetCallActionDetails()
                                            objCAD.SetCallActionEscalations()

                                            objCAD = Nothing

                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Logs the source and message of the failure, then carries on with
                                ' the next task row.
                                BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Task to Call: " & ex.Source & " - " & ex.Message)
                            End Try
                        Next
                    End If
                    ' Disposed after the loop, whether or not any task was added.
                    objTasksDs.Dispose()
                    objTasksDs = Nothing
                    '-------------------


                Else
                    ' The call save failed, so -1 replaces the number that Get_NewCall had already
                    ' handed out.
                    intCallID = -1
                End If

            End If
        Catch ex As Exception
            ' An exception anywhere in the template path gives -1 and is logged, even when the
            ' call row was already written.
            intCallID = -1
            BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> LogNewCallByTemplate Failed: " & ex.Source & " - " & ex.Message)
        End Try

        ' Clears every detail object reference before returning the result.
        oCallActionDetails = Nothing
        oMU = Nothing
        oCallDetails = Nothing
        oOpenConfirmation = Nothing
        oQueueDetails = Nothing
        oCallTemplateDetails = Nothing

        Return intCallID

    End Function

    ''' <summary>
    ''' Resolves a key ID to its display text from the primary, secondary or tertiary key table
    ''' chosen by intKeyLevel. The result is "Unassigned" when the ID is 0 or no row matches. Any
    ''' failure is logged and also leaves "Unassigned", so callers always get a string.
    ''' </summary>
    Private Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strSQL As String = ""
        Dim strReturn As String = ""
        Dim strFieldName As String = ""

        strReturn = "Unassigned"

        ' An ID of 0 skips the database entirely; LogNewCall normalises missing keys to 0 before
        ' calling here.
        If intKeyID <> 0 Then
            Select Case intKeyLevel
                Case 1
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strFieldName = "PrimaryKey"
                Case 2
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strFieldName = "SecondaryKey"
                Case 3
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strFieldName = "TertiaryKey"
            End Select

            ' Enterprise Library SqlDatabase wrapper over strConnect; only the first row of the
            ' reader is used.
            Dim oSQLDB As New SqlDatabase(strConnect)
            Dim oDR As SqlClient.SqlDataReader = Nothing
            Try
                oDR = oSQLDB.ExecuteReader(CommandType.Text, strSQL)
                If oDR.Read = True Then strReturn = CStr(oDR.Item(strFieldName))
            Catch ex As Exception
                BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> GetKey Failed: " & ex.Source & " - " & ex.Message)
            Finally
                ' The reader is closed in Finally so its connection is released on both the
                ' success and the failure path.
                If oDR IsNot Nothing Then oDR.Close()
                oDR = Nothing
            End Try
            oSQLDB = Nothing

        End If

        Return strReturn

    End Function


    ''' <summary>
    ''' Returns one row per user that is not archived (Archived 0 or null), ordered by last name,
    ''' with a count of that user's calls in statuses 1, 2, 4 and 7. Failures are logged and
    ''' rethrown, so the client receives a SOAP fault rather than an empty document.
    ''' </summary>
    <WebMethod(Description:="Get the current Call load")> _
    Public Function Get_CallLoad() As Xml.XmlDocument
        Dim strSQL As String = ""
        Dim objXmlDoc As New Xml.XmlDocument
        Dim objXmlDs As New DataSet
        Dim oSQLDB As New SqlDatabase(strConnect)

        Try
            strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName AS UserFirstName, tbl_Users.LastName AS UserLastName, " & _
                        "(SELECT COUNT(CallID) FROM tbl_calls WHERE UserID = tbl_Users.UserID AND " & _
                        "(CallStatusID = 1 OR CallStatusID = 2 OR CallStatusID = 4 OR CallStatusID = 7)) AS UserCallLoad " & _
                        "FROM tbl_Users WHERE Archived = 0 OR Archived IS NULL ORDER BY LastName"

            objXmlDs.DataSetName = "CallLoad"
            objXmlDs = oSQLDB.ExecuteDataSet(CommandType.Text, strSQL)
            ' Tables(0).DataSet is the same DataSet, so GetXml serialises the whole result set
            ' into the returned document.
            objXmlDoc.LoadXml(objXmlDs.Tables(0).DataSet.GetXml())
        Catch ex As Exception
            BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Get_CallLoad Failed: " & ex.Source & " - " & ex.Message)
            Throw
        Finally
            ' Disposing in Finally is harmless to the result because LoadXml has already copied
            ' the data into the XmlDocument.
            objXmlDs.Dispose()
            objXmlDs = Nothing
        End Try
        oSQLDB = Nothing

        Return objXmlDoc

    End Function

    ''' <summary>
    ''' Returns four rows, one per background service name, each carrying that service's timestamp
    ''' column from the tbl_ServiceState row with RecID 1. When that row is missing, every branch of
    ''' the UNION is empty and the document holds no rows.
    ''' </summary>
    <WebMethod(Description:="Get the current System Windows Services state")> _
    Public Function Get_WindowsServiceStatus() As Xml.XmlDocument
        Dim strSQL As String = ""
        Dim objXmlDoc As New Xml.XmlDocument
        Dim objXmlDs As New DataSet
        Dim oSQLDB As New SqlDatabase(strConnect)

        Try
            strSQL = "SELECT 'belroLorMailIn' AS ServiceName, " & _
                    "(select BelroLorMailIn from tbl_ServiceState where RecID = 1) AS DateStamp FROM tbl_ServiceState " & _
                    "WHERE RecID = 1 " & _
                    "UNION " & _
                    "SELECT 'belroLorMailOut' AS ServiceName, " & _
                    "(select BelroLorMailOut from tbl_ServiceState where RecID = 1) AS DateStamp FROM tbl_ServiceState " & _
                    "WHERE RecID = 1 " & _
                    "UNION " & _
                    "SELECT 'belroLorScheduler' AS ServiceName, " & _
                    "(select BelroLorScheduler from tbl_ServiceState where RecID = 1) AS DateStamp FROM tbl_ServiceState " & _
                    "WHERE RecID = 1 " & _
                    "UNION " & _
                    "SELECT 'belroLorReplication' AS ServiceName, " & _
                    "(select BelroLorReplication from tbl_ServiceState where RecID = 1) AS DateStamp FROM tbl_ServiceState " & _
                    "WHERE RecID = 1"
            objXmlDs.DataSetName = "WindowsServiceStatus"
            objXmlDs = oSQLDB.ExecuteDataSet(CommandType.Text, strSQL)


            ' The document is built from the DataSet's XML, as in Get_CallLoad; errors are logged
            ' and rethrown as faults.
            objXmlDoc.LoadXml(objXmlDs.Tables(0).DataSet.GetXml())
        Catch ex As Exception
            BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Get_WindowsServiceStatus Failed: " & ex.Source & " - " & ex.Message)
            Throw
        Finally
            objXmlDs.Dispose()
            objXmlDs = Nothing
        End Try
        oSQLDB = Nothing

        Return objXmlDoc

    End Function

    ''' <summary>
    ''' Reloads the shared settings in place, so every instance sees the new labels and IDs from its
    ''' next use; the result is whatever LoadGlobalSettings reports.
    ''' </summary>
    <WebMethod(Description:="Reload the Global Settings for this Web service")> _
    Public Function ReLoadGlobalSettings() As Boolean

        Dim bSuccessful As Boolean = False


        bSuccessful = oGlobalSettings.LoadGlobalSettings()

        Return bSuccessful

    End Function

#End Region


#Region " Call Template Functions"

    ''' <summary>
    ''' Returns the template's task rows joined to their action templates, ordered by action title
    ''' and then instance. On any failure the error is logged and the empty DataSet created here is
    ''' returned, which callers detect through a table count of 0.
    ''' </summary>
    Private Function Get_CallTemplateTasks(ByVal intTemplateID As Integer) As DataSet
        Dim oSQLDB As New SqlDatabase(strConnect)
        Dim strSQL As String = ""
        Dim objDs As New DataSet

        strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID, " & _
                  "dbo.tbl_RecordTemplatesActions.RelativeToID, dbo.tbl_RecordTemplatesActions.RelativeToValue, dbo.tbl_ActionTemplates.TemplateName, " & _
                  "dbo.tbl_ActionTemplates.ActionTitle " & _
                  "FROM dbo.tbl_RecordTemplatesActions " & _
                  "INNER JOIN dbo.tbl_ActionTemplates ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID " & _
                  "WHERE dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & " " & _
                  "ORDER BY ActionTitle, InstanceID"
        Try
            objDs.DataSetName = "ActionTemplates"
            objDs = oSQLDB.ExecuteDataSet(CommandType.Text, strSQL)
        Catch ex As Exception
            BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Get_CallTemplateTasks Failed: " & ex.Source & " - " & ex.Message)
        Finally

        End Try
        oSQLDB = Nothing

        Return objDs

    End Function

    ''' <summary>
    ''' Returns the template's form links for record type 1 only, joined to the form names and
    ''' ordered by form name and then instance, descending. On failure it logs and returns an empty
    ''' DataSet, like Get_CallTemplateTasks.
    ''' </summary>
    Private Function Get_CallTemplateForms(ByVal intTemplateID As Integer) As DataSet
        Dim oSQLDB As New SqlDatabase(strConnect)
        Dim strSQL As String = ""
        Dim objDs As New DataSet

        strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, dbo.tbl_RecordTemplatesForms.FormID, " & _
                 "dbo.tbl_RecordTemplatesForms.InstanceID, dbo.tbl_VFCTForms.FormName " & _
                 "FROM dbo.tbl_RecordTemplatesForms " & _
                 "INNER JOIN dbo.tbl_VFCTForms ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID " & _
                 "WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = 1 And dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ") " & _
                 "ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"
        Try
            objDs.DataSetName = "CallForms"
            objDs = oSQLDB.ExecuteDataSet(CommandType.Text, strSQL)
        Catch ex As Exception
            BelroLorWebServices.AlreRen.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Get_CallTemplateForms Failed: " & ex.Source & " - " & ex.Message)
        Finally

        End Try
        oSQLDB = Nothing

        Return objDs

    End Function

    ''' <summary>
    ''' Attaches one form to a record in the database named by FCTDSN, not in strConnect. It takes
    ''' the form's next instance number, inserts the record link and then a status row with the same
    ''' instance number. It returns True when the two inserts together affected at least one row,
    ''' and False on any exception.
    ''' </summary>
    Private Function AddFormToCall(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intFormID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim bOK As Boolean = False

        bOK = False


        Try
            Dim oDb As New SqlDatabase(oGlobalSettings.FCTDSN)
            Dim intResponseRows As Integer = 0
            Dim intInstanceID As Integer = 0

            intResponseRows = 0
            intInstanceID = 0
            Dim oFD As New Global.AlreRen.belroLor.Library.FormDetails
            oFD.ConnectionString = oGlobalSettings.FCTDSN
            ' The instance number is taken before either insert, so both rows share it;
            ' FormDetails uses the same FCTDSN connection.
            intInstanceID = oFD.GetNextInstanceID(intFormID)
            oFD = Nothing

            strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intFormID.ToString & ", " & intInstanceID.ToString & ")"

            ' The two inserts run as separate statements with no enclosing transaction, so if the
            ' second one throws, the link row stays and the method returns False.
            intResponseRows = oDb.ExecuteNonQuery(CommandType.Text, strSQL)

            ' Both timestamps use the 24-hour pattern "yyyy/MM/dd HH:mm:ss", and the record ID is
            ' stored as the ResponseID.
            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) VALUES (" & intFormID.ToString & ", " & intRecordID & ", '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & intInstanceID.ToString & ")"

            intResponseRows = intResponseRows + oDb.ExecuteNonQuery(CommandType.Text, strSQL)

            ' Because the two row counts are summed, True means at least one insert affected a
            ' row, not necessarily both.
            If intResponseRows > 0 Then
                bOK = True
            Else
                bOK = False
            End If

            oDb = Nothing
        Catch ex As Exception
            bOK = False
        Finally

        End Try


        Return bOK

    End Function


    ''' <summary>
    ''' Computes a due date from the queue's business hours and the minutes configured for the given
    ''' priority. The result is Now() when the queue lacks any hour field, has no row for the
    ''' priority, or has a non-positive minute count in business-hours mode. Business-hours mode
    ''' counts only Monday to Friday inside the opening window. Absolute mode adds plain minutes and
    ''' can push the result off weekends.
    ''' </summary>
    Private Function Get_DueDate(ByVal intQueueID As Integer, _
                                ByVal intPriority As Integer, _
                                ByVal datCallDate As Date) As Date
        ' Weekday numbers as returned by Weekday with FirstDayOfWeek.Sunday, where Sunday is 1 and
        ' Saturday is 7.
        Const SUNDAY As Integer = 1
        Const MONDAY As Integer = 2
        Const TUESDAY As Integer = 3
        Const WEDNESDAY As Integer = 4
        Const THURSDAY As Integer = 5
        Const FRIDAY As Integer = 6
        Const SATURDAY As Integer = 7

        Dim intDueDateMins As Integer = 0
        Dim intCallMins As Integer = 0
        Dim intBusDayEndMins As Integer = 0
        Dim intBusDayMins As Integer = 0
        Dim intCallDateWeekday As Integer = 0
        Dim intCallDateWeekdayUpdated As Integer = 0
        Dim intCallHour As Integer = 0
        Dim intCallMinute As Integer = 0
        Dim intCallMinsUpdated As Integer = 0
        Dim intBusDayMinsUpdated As Integer = 0
        Dim intDayDueMins As Integer = 0
        Dim bDateFound As Boolean = False
        Dim intNumRows As Integer = 0
        Dim strQueueSQL As String = String.Empty
        Dim intNumDays As Integer = 0
        Dim strDueDate As String = String.Empty
        Dim intStartHour As Integer = -1
        Dim intStartMin As Integer = -1
        Dim intEndHour As Integer = -1
        Dim intEndMin As Integer = -1
        Dim bOnlyWeekdays As Boolean = False
        Dim intMinutes As Integer = -1
        Dim bAbsoluteMins As Boolean = False

        '----software defaults----
        Dim dtDueDate As Date = Now()
        '-------------------------


        Dim oSqlDb As New SqlDatabase(strConnect)

        '=================================================
        '----get everything we need from the Queue
        '=================================================
        strQueueSQL = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays " & _
                    "FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString
        ' There is no Try here, so a database error propagates to the caller; in
        ' LogNewCallByTemplate that leads to a -1 result.
        Dim dr As SqlClient.SqlDataReader = oSqlDb.ExecuteReader(CommandType.Text, strQueueSQL)
        If dr.Read = True Then
            If IsDBNull(dr.Item("StartHour")) = False Then
                intStartHour = CInt(dr.Item("StartHour"))
            End If
            If IsDBNull(dr.Item("StartMin")) = False Then
                intStartMin = CInt(dr.Item("StartMin"))
            End If
            If IsDBNull(dr.Item("EndHour")) = False Then
                intEndHour = CInt(dr.Item("EndHour"))
            End If
            If IsDBNull(dr.Item("EndMin")) = False Then
                intEndMin = CInt(dr.Item("EndMin"))
            End If
            If IsDBNull(dr.Item("OnlyWeekdays")) = False Then
                bOnlyWeekdays = CBool(dr.Item("OnlyWeekdays"))
            End If
        End If
        ' The first reader is closed before the same variable is reused for the priority query.
        dr.Close()

        ' All four hour and minute fields must be non-null; any missing field keeps -1 and skips
        ' straight to returning Now().
        If intStartHour <> -1 And intStartMin <> -1 And intEndHour <> -1 And intEndMin <> -1 Then
            '=================================================
            '----get the called for priority details
            '=================================================
            strQueueSQL = "SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates " & _
                        "WHERE PriorityID = " & intPriority.ToString & " " & _
                        "AND QueueID = " & intQueueID.ToString

            dr = oSqlDb.ExecuteReader(CommandType.Text, strQueueSQL)

            If dr.Read = True Then
                If IsDBNull(dr.Item("NumMins")) = False Then
                    intMinutes = CInt(dr.Item("NumMins"))
                End If
                If IsDBNull(dr.Item("AbsoluteMins")) = False Then
                    bAbsoluteMins = CBool(dr.Item("AbsoluteMins"))
                End If
            End If
            dr.Close()

            ' -1 means either no row exists for this queue and priority or NumMins is null; either
            ' way the Now() default is kept.
            If intMinutes <> -1 Then
                '=======================================================
                '----call the software using default in settings
                'page to set due date.
                '=======================================================
                intDueDateMins = intMinutes

                ' In this mode weekends are always skipped, whatever the queue's OnlyWeekdays
                ' value.
                If bAbsoluteMins = False Then       '----absolute minutes flag set to OFF

                    '=======================================================
                    '----convert start/end hours/mins to mins
                    '=======================================================
                    intBusDayEndMins = (intStartHour * 60) + intStartMin
                    ' intBusDayEndMins holds the opening time and intBusDayMins the closing time,
                    ' both as minutes since midnight; their difference is the length of one
                    ' business day. Example: 09:00 to 17:00 gives 540, 1020 and 480.
                    intBusDayMins = (intEndHour * 60) + intEndMin
                    intBusDayMinsUpdated = intBusDayMins - intBusDayEndMins
                    intCallDateWeekdayUpdated = Weekday(datCallDate, FirstDayOfWeek.Sunday)
                    intCallDateWeekday = intCallDateWeekdayUpdated

                    ' A zero or negative minute count leaves strDueDate empty, so Now() is
                    ' returned.
                    If intDueDateMins > 0 Then

                        intDayDueMins = 0

                        '=======================================================
                        '----is the day that you are calling this proc a valid
                        '    business day?
                        '=======================================================
                        If intCallDateWeekday >= MONDAY And intCallDateWeekday <= FRIDAY Then
                            bDateFound = False
                            ' Only weekday calls read the time of day; on a weekend intCallMins
                            ' stays 0 and no minutes are counted for the call day.
                            intCallHour = Hour(datCallDate)
                            intCallMinute = Minute(datCallDate)
                            intCallMins = 0

                            ' The split into 12 and the remainder still adds up to minutes since
                            ' midnight. Example: 14:05 gives 720 + 2*60 + 5 = 845.
                            If intCallHour > 12 Then
                                intCallHour = intCallHour - 12
                                intCallMins = 12 * 60
                            End If
                            intCallMins = intCallMins + (intCallHour * 60) + intCallMinute

                            ' Only a call inside the opening window counts today's remaining
                            ' minutes. Before opening, after closing or at a weekend,
                            ' intDayDueMins stays 0 and counting starts on the next business day.
                            If intCallMins >= intBusDayEndMins And intCallMins < intBusDayMins Then

                                intDayDueMins = intBusDayMins - intCallMins

                            End If

                        End If

                        ' intNumRows is the number of minutes still to place after today. Zero or
                        ' less means the due time falls today.
                        intNumRows = intDueDateMins - intDayDueMins

                        If intNumRows <= 0 Then
                            ' Example: hours 09:00 to 17:00, a Tuesday call at 10:30 (630) and 120
                            ' minutes give 390 remaining and -270 rows, so 750 minutes becomes
                            ' 12:30 PM the same day.
                            intCallMinsUpdated = intCallMins + intDueDateMins
                            strDueDate = Year(datCallDate) & "-" & Month(datCallDate).ToString("00") & _
                                        "-" & Day(datCallDate).ToString("00") & " " & MinsToTime(intCallMinsUpdated)
                        End If

                        If intNumRows > 0 Then

                            bDateFound = False
                            intNumDays = 0
                            ' Walks forward one day at a time, subtracting a full business day for
                            ' each weekday, until the remaining minutes fit inside one. Adding the
                            ' day back leaves the minutes past opening time on the due day.
                            Do
                                intCallDateWeekdayUpdated = intCallDateWeekdayUpdated + 1
                                intNumDays = intNumDays + 1
                                ' The counter wraps from Saturday back to Sunday, so runs over a
                                ' weekend or over several weeks keep going.
                                If intCallDateWeekdayUpdated = 8 Then intCallDateWeekdayUpdated = SUNDAY
                                If intCallDateWeekdayUpdated >= MONDAY And intCallDateWeekdayUpdated <= FRIDAY Then

                                    intNumRows = intNumRows - intBusDayMinsUpdated

                                    If intNumRows <= 0 Then
                                        intNumRows = intNumRows + intBusDayMinsUpdated
                                        bDateFound = True
                                    End If

                                End If

                            Loop While bDateFound = False

                            ' Example: a Friday call at 16:00 with 240 minutes and a 480-minute
                            ' day gives 60 today and 180 left. Saturday and Sunday are skipped,
                            ' and Monday yields 180, so the time is 540 + 180 = 720, which is
                            ' 12:00 PM Monday, three days on.
                            intCallMinsUpdated = intBusDayEndMins + intNumRows

                            ' Only the date part of dtDueDate is used; the time is taken from
                            ' intCallMinsUpdated when the string is built.
                            dtDueDate = DateAdd("d", intNumDays, datCallDate)
                            strDueDate = Year(dtDueDate) & "-" & Month(dtDueDate).ToString("00") & _
                                        "-" & Day(dtDueDate).ToString("00") & " " & MinsToTime(intCallMinsUpdated)

                        End If

                    End If

                Else        '----absolute minutes flag set to ON

                    '=======================================================
                    '----calculate based on absolute minutes
                    '=======================================================
                    dtDueDate = DateAdd(DateInterval.Minute, intDueDateMins, datCallDate)

                    ' Example: a Friday 15:00 call plus 2880 minutes lands on Sunday 15:00. The
                    ' loop pushes it one day at a time to Monday 15:00, keeping the time of day.
                    If bOnlyWeekdays = True Then
                        bDateFound = False

                        Do
                            intCallDateWeekday = Weekday(dtDueDate, FirstDayOfWeek.Sunday)
                            If intCallDateWeekday >= MONDAY And intCallDateWeekday <= FRIDAY Then
                                bDateFound = True
                            Else
                                dtDueDate = DateAdd("d", 1, dtDueDate)
                            End If
                        Loop While bDateFound = False
                    End If

                    ' Formatted so that both modes leave a string for the single parse below.
                    strDueDate = Format(dtDueDate, "yyyy-MM-dd HH:mm:ss")

                End If

            End If
        End If

        dr = Nothing
        oSqlDb = Nothing

        ' The built string is parsed back under the current culture. If it does not parse, the
        ' date computed above is returned: Now() in business-hours mode, or the shifted date in
        ' absolute mode.
        If IsDate(strDueDate) = True Then dtDueDate = CDate(strDueDate)

        Return dtDueDate

    End Function

    ''' <summary>
    ''' Turns minutes since midnight into "hh:mm:00" text. Example: 1000 gives 16 hours 40 minutes,
    ''' which becomes "04:40:00 PM" while Region is 0 or more; a negative Region gives "16:40:00 "
    ''' with a trailing space and no marker.
    ''' </summary>
    Private Function MinsToTime(ByVal intNumMins As Integer) As String
        Dim strReturn As String
        Dim strTemp As String
        Dim strAMPM As String = ""
        Dim intHours As Integer = 0
        Dim intMins As Integer = 0
        Dim intSecs As Integer = 0

        strReturn = ""
        strTemp = ""
        intHours = 0
        intMins = 0
        intSecs = 0


        ' Int floors the division, so 750 minutes gives 12 hours and 30 minutes.
        intHours = Int(intNumMins / 60)
        intMins = intNumMins - (intHours * 60)

        If oGlobalSettings.Region >= 0 Then


            ' Hour 12 stays 12 with PM, later hours drop by 12, and hours 0 to 11 keep their value
            ' with AM, so midnight comes out as "00".
            If intHours >= 12 Then
                strAMPM = "PM"
                If intHours > 12 Then intHours = intHours - 12
            Else
                strAMPM = "AM"
            End If
        End If
        ' The hour and minute are zero-padded to two digits, and the seconds are fixed at zero.
        strTemp = intHours.ToString("00") & ":" & intMins.ToString("00") & ":00 " & strAMPM

        strReturn = strTemp

        Return strReturn

    End Function

#End Region

End Class
