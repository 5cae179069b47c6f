' Runs as a Windows service that, on each tick of a timer, turns due call schedules into new call
' records and moves dormant calls back to an active status in a SQL Server database. The
' constructor finds the connection string through the registry, loads the shared global settings
' with it, prepares the debug log, and sets culture and the database date format. OnStart copies
' settings into fields and starts Timer1. Each tick runs Process_ScheduledCalls, which advances
' due schedules with the daily, weekly or monthly calculators and calls Log_Call, and then
' Process_DormantCalls. Log_Call copies a template into a new call, computes its due date from
' queue shift hours, writes audit entries and attaches template forms and tasks.
#Region " Name Spaces "

Imports System.Timers
Imports System.Configuration
Imports Microsoft.Win32
Imports System.Reflection

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

#End Region

''' <summary>
''' The service class. Every field except oGlobalSettings is per instance. The library helper
''' objects declared below are created once and then reused for every tick and every logged call, so
''' any property a method leaves on them stays there until something overwrites it.
''' </summary>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Windows Service Entry Point "

    ''' <summary>
    ''' Shared, so the settings loaded once in the constructor are what OnStart, Log_Call,
    ''' AddFormToCall and the audit text builders read later. It must have ConnectionString set and
    ''' LoadGlobalSettings called before any of those run, and the constructor guarantees that
    ''' order.
    ''' </summary>
    Shared oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' The order of steps matters. InitializeComponent must run first so Timer1 exists. The
    ''' registry lookup must come before LoadGlobalSettings, because the settings are read through
    ''' the DSN found there. The temp folder from those settings fixes the log path. The old log is
    ''' archived before CreateLogFile starts a new one. Main creates the service here, before the
    ''' service control manager calls OnStart.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim oSysKeys As RegistryKey
        'This call is required by the Windows.Forms Component Designer.
        '------------------------------------------------------------
        'GET PATH TO STORE BELROLOR SCHEDULER ENGINE'S TEMP FILES
        '------------------------------------------------------------
        InitializeComponent()
        ' AppSettingsReader.GetValue throws when the key is absent from the configuration file, so
        ' RegistryKeyName must exist in the config. Only an empty or blank value falls back to the
        ' built-in key path below. Culture and DBDateFormat, by contrast, are read inside Try
        ' blocks and may be missing.
        Dim AppReader As New System.Configuration.AppSettingsReader
        strRegistryKeyName = AppReader.GetValue("RegistryKeyName", GetType(System.String))
        If strRegistryKeyName.Trim = "" Then
            strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        End If
        ' CreateSubKey opens the key under HKEY_LOCAL_MACHINE, or creates it empty if it does not
        ' exist. A missing key therefore does not throw here. It just yields no DSN value.
        oSysKeys = Registry.LocalMachine.CreateSubKey(strRegistryKeyName)
        ' GetValue returns Nothing when the DSN value is absent. VB string comparison treats
        ' Nothing as equal to "", so Timer1_Elapsed then skips all processing for every tick while
        ' the service keeps running.
        strConnect = oSysKeys.GetValue("DSN")
        oSysKeys.Close()
        oGlobalSettings.ConnectionString = strConnect
        oGlobalSettings.LoadGlobalSettings()
        ' The temp folder comes from the database-backed global settings, not from the config
        ' file. If it is empty, strDebugLogFileName below becomes the bare file name, resolved
        ' against the process working directory.
        strTempFolder = oGlobalSettings.TempFolder
        '------------------------------------------------------------
        'GET PATH TO STORE BELROLOR SCHEDULER DEBUG FILE
        '------------------------------------------------------------
        If Len(strTempFolder) <> 0 Then
            ' Mid with a start of Len and a length of 1 reads the last character. A value such as
            ' C:\Temp gains a trailing backslash and the directory is created. A value that
            ' already ends in a backslash is used as it stands and is not created here.
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
                IO.Directory.CreateDirectory(strTempFolder)
            End If
        End If
        strDebugLogFileName = strTempFolder & "BelroLorScheduler.txt"
        '------------------------------------------------------------
        'ARCHIVE OLD DEBUG FILE
        '------------------------------------------------------------
        If IO.File.Exists(strDebugLogFileName) = True Then
            ' Len - 4 drops the ".txt" extension, so BelroLorScheduler.txt is kept as
            ' BelroLorScheduler.bak.
            If IO.File.Exists(Microsoft.VisualBasic.Left(strDebugLogFileName, (Len(strDebugLogFileName) - 4)) & ".bak") = True Then
                ' File.Move throws when the destination already exists, so any earlier backup is
                ' deleted first. Only one generation of the previous log is kept.
                IO.File.Delete(Microsoft.VisualBasic.Left(strDebugLogFileName, (Len(strDebugLogFileName) - 4)) & ".bak")
            End If
            IO.File.Move(strDebugLogFileName, Microsoft.VisualBasic.Left(strDebugLogFileName, (Len(strDebugLogFileName) - 4)) & ".bak")
        End If
        '------------------------------------------------------------
        'GET LANGUAGE SETTING
        '------------------------------------------------------------
        strCulture = ""
        ' Wrapped in Try because GetValue throws for a missing key. Any failure leaves strCulture
        ' empty, and ChangeCulture then leaves the thread culture unchanged.
        Try
            strCulture = CStr(AppReader.GetValue("Culture", GetType(System.String))).Trim
        Catch ex As Exception
            strCulture = ""
        End Try
        ' Runs before the log file exists, so a culture failure can't be written yet.
        ' ChangeCulture stores the error text in strCultureError, and the startup line written
        ' after CreateLogFile appends it.
        ChangeCulture(strCulture)
        '------------------------------------------------------------
        'GET DBDATEFORMAT SETTING
        '------------------------------------------------------------
        strAppDBDateFormat = ""
        ' Same pattern as Culture: a missing or failing key gives an empty string, and the default
        ' pattern below is used instead.
        Try
            strAppDBDateFormat = CStr(AppReader.GetValue("DBDateFormat", GetType(System.String))).Trim
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try
        If strAppDBDateFormat = "" Then
            strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        End If
        ' Sets the shared format on DBTools before any timer tick. UpdateDTStamp and AddFormToCall
        ' later build SQL date literals through DBTools.DBDateWriteFormat.
        DBTools.DBDateFormat = strAppDBDateFormat
        '------------------------------------------------------------
        'CREATE DEBUG FILE
        '------------------------------------------------------------
        Logging.CreateLogFile(strDebugLogFileName)
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLorScheduler Version " & Me.Version & " Starting ----")
        ' On success strCultureError is empty, so the line reads just "Setting Culture". On
        ' failure it carries the exception source, message and stack trace captured by
        ' ChangeCulture.
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)
    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Standard Dispose pattern. Designer components are released only on an explicit dispose,
        ' not from a finalizer, and the base ServiceBase always gets the call.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        ' ServiceBase.Run takes an array, so more than one service class could share this process.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Blocks until every service in the array has stopped. The service control manager drives
        ' OnStart and OnStop on this process.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so the Handles clause wires Timer1_Elapsed. System.Timers.Timer raises
    ''' Elapsed on thread-pool threads, not on the thread that ran the constructor. That is why the
    ''' handler re-applies the culture on every tick. The 60000 ms designer interval is always
    ''' replaced in OnStart.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer
    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Interval = 60000.0R
        '
        'Service1
        '
        Me.ServiceName = "BelroLorScheduler"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

#Region " Assembly Attribute Accessors "

    ''' <summary>
    ''' The accessors in this region read metadata from the executing assembly through reflection.
    ''' Each call repeats the lookup, and nothing is cached.
    ''' </summary>
    Public ReadOnly Property AsmName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
        End Get
    End Property
    Public ReadOnly Property AsmFQName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    ''' <summary>
    ''' Takes element 0 of the attribute array without checking its length, so it requires
    ''' AssemblyCopyrightAttribute to be present on the assembly. The same precondition holds for
    ''' Company, Description, Product and Title below.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim objType As Type = GetType(AssemblyCopyrightAttribute)
            Dim objArr() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(objType, False)
            Dim objInfo As AssemblyCopyrightAttribute = CType(objArr(0), AssemblyCopyrightAttribute)

            Return objInfo.Copyright
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Dim objType As Type = GetType(AssemblyCompanyAttribute)
            Dim objArr() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(objType, False)
            Dim objInfo As AssemblyCompanyAttribute = CType(objArr(0), AssemblyCompanyAttribute)

            Return objInfo.Company
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Dim objType As Type = GetType(AssemblyDescriptionAttribute)
            Dim objArr() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(objType, False)
            Dim objInfo As AssemblyDescriptionAttribute = CType(objArr(0), AssemblyDescriptionAttribute)

            Return objInfo.Description
        End Get
    End Property
    Public ReadOnly Property Product() As String
        Get
            Dim objType As Type = GetType(AssemblyProductAttribute)
            Dim objArr() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(objType, False)
            Dim objInfo As AssemblyProductAttribute = CType(objArr(0), AssemblyProductAttribute)

            Return objInfo.Product
        End Get
    End Property
    Public ReadOnly Property Title() As String
        Get
            Dim objType As Type = GetType(AssemblyTitleAttribute)
            Dim objArr() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(objType, False)
            Dim objInfo As AssemblyTitleAttribute = CType(objArr(0), AssemblyTitleAttribute)

            Return objInfo.Title
        End Get
    End Property
    ''' <summary>
    ''' Returns the four-part version string, major.minor.build.revision, taken from the assembly
    ''' name.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property
        
#End Region

#Region " Module Local Declarations "

    'Local strings for SQL Optimisation
    Dim strSQL As String = String.Empty

    'Local Variables for Properties
    Dim strConnect As String = String.Empty             'Local strong for store Database connection string
    ''' <summary>
    ''' Filled in OnStart from the global settings, defaulting to 0 when the setting is not numeric.
    ''' It is stamped onto every new call, every task and every audit entry written by this service.
    ''' </summary>
    Dim intSiteID As Integer = 0                        'Local integer for application Site ID
    ''' <summary>
    ''' Defaults to 1 in OnStart. It is passed to MailUtil.ParseMailText for both confirmation
    ''' texts, and MinsToTime tests it to choose between the 12-hour form with AM/PM and the 24-hour
    ''' form.
    ''' </summary>
    Dim intRegionID As Integer = 0                      'Local integer for setting application Region
    Dim strTempFolder As String = String.Empty          'Local string for storing the temp and debug files created by the Scheduler Engine
    Dim strRegistryKeyName As String = String.Empty     'Local string for application Registry key name
    Dim strCulture As String = String.Empty             'Local string for application Culture
    ''' <summary>
    ''' Cleared and filled only by ChangeCulture. It holds the last exception text from setting the
    ''' culture and is written to the log once, at startup.
    ''' </summary>
    Dim strCultureError As String = String.Empty        'Local string that is appended to Throw statement when application Culture fails to be set
    Dim strAppDBDateFormat As String = String.Empty     'Local string that stores the database datetimeformat      
    Dim strDebugLogFileName As String = String.Empty    'Local string for the location and filename for the Debug Log File
    Dim strProxyURL As String = String.Empty             'Local string for storing the Proxy URL
    Dim strProxyPort As String = String.Empty          'Local string for storing the Proxy Port
    Dim strProxyUserName As String = String.Empty
    Dim strProxyPassword As String = String.Empty
    Dim strProxyDomain As String = String.Empty
    Dim strSysServiceURL As String = String.Empty      'Local string for storing the System Services Web Services URL
    Dim strSysServiceUserName As String = String.Empty
    Dim strSysServicePassword As String = String.Empty
    Dim strSysServiceDomain As String = String.Empty
    Dim intSysServiceTimeout As Integer = 0
    ''' <summary>
    ''' The threshold passed to Logging.Check_LogFile at the start of each tick. OnStart replaces a
    ''' non-numeric, zero or negative setting with 4096.
    ''' </summary>
    Dim intMaxFileSize As Integer = 0                   'Local integer for maximum size of log files

    ''' <summary>
    ''' These helper objects live as long as the service. Timer1_Elapsed reassigns ConnectionString
    ''' on six of them before each processing pass. Log_Call depends on that, because it sets the
    ''' connection only on oSystemTools itself.
    ''' </summary>
    Dim oCallTemplateDetails As New AlreRen.belroLor.Library.CallTemplateDetails
    Dim oCallDetails As New AlreRen.belroLor.Library.CallDetails
    Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails
    Dim oOpenConfirmation As New AlreRen.belroLor.Library.OpenConfirmation
    Dim oMailUtil As New AlreRen.belroLor.Library.MailUtil
    Dim oQueueDetails As New AlreRen.belroLor.Library.QueueDetails
    Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
    ''' <summary>
    ''' Guards against overlapping ticks. A System.Timers.Timer can raise Elapsed again while an
    ''' earlier handler is still running on another thread, so a tick that finds the flag True does
    ''' nothing.
    ''' </summary>
    Dim blnProcessing As Boolean = False

#End Region

#Region " Local Startup / Shutdown Events "

#Region " On Start "
    ''' <summary>
    ''' Reads values that the constructor's LoadGlobalSettings has already placed in
    ''' oGlobalSettings, applies defaults, and starts the timer. Only the interval, site, region,
    ''' log size and system service timeout are range-checked. The proxy and system service strings
    ''' are copied as they stand.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        '--------------------------------------------
        'Set Time between to run service
        '--------------------------------------------
        Dim intScheduleTime As Integer
        ' IsNumeric lets a non-numeric or missing setting fall back to 60. The value is in
        ' seconds, converted to milliseconds below.
        If IsNumeric(oGlobalSettings.ServiceRefresh) = True Then
            intScheduleTime = oGlobalSettings.ServiceRefresh
        Else
            intScheduleTime = 60
        End If
        ' Enforces a floor of five seconds. For example, a setting of 2 becomes 5, giving a 5000
        ' ms interval.
        If intScheduleTime < 5 Then
            intScheduleTime = 5
        End If

        '--------------------------------------------
        'Get Site ID
        '--------------------------------------------
        If IsNumeric(oGlobalSettings.SiteID) = True Then
            intSiteID = oGlobalSettings.SiteID
        Else
            intSiteID = 0
        End If
        '-----------------------------------------------------
        'Get Region
        '-----------------------------------------------------
        If IsNumeric(oGlobalSettings.Region) = True Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        '--------------------------------------------
        'Get Maximum File Size
        '--------------------------------------------
        If IsNumeric(oGlobalSettings.MaxLogFileSize) = True Then
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If
        '-----------------------------------------------------
        'Get Proxy Server Details
        '-----------------------------------------------------
        strProxyURL = oGlobalSettings.ProxyURL
        strProxyPort = oGlobalSettings.ProxyPort
        strProxyUserName = oGlobalSettings.ProxyUsername
        strProxyPassword = oGlobalSettings.ProxyPassword
        strProxyDomain = oGlobalSettings.ProxyDomain

        '-----------------------------------------------------
        'Get System Service Details
        '-----------------------------------------------------
        strSysServiceURL = oGlobalSettings.SysServiceURL
        strSysServiceUserName = oGlobalSettings.SysServiceUserName
        strSysServicePassword = oGlobalSettings.SysServicePassword
        strSysServiceDomain = oGlobalSettings.SysServiceDomain
        ' Falls back to 5000 when the setting is not numeric. Unlike the log size, a numeric zero
        ' or negative value is kept.
        If IsNumeric(oGlobalSettings.SysServiceTimeout) = True Then
            intSysServiceTimeout = oGlobalSettings.SysServiceTimeout
        Else
            intSysServiceTimeout = 5000
        End If

        '-----------------------------------------------------
        'Start the BelroLor Scheduler
        '-----------------------------------------------------
        intScheduleTime = intScheduleTime * 1000
        ' Seconds become milliseconds, so the default 60 gives 60000. Timer.Interval must be
        ' greater than zero, which the five-second floor ensures.
        Timer1.Interval = intScheduleTime
        ' AutoReset is left at its default of True, so Elapsed fires repeatedly. The first run
        ' happens one full interval after start, not immediately.
        Timer1.Enabled = True
        blnProcessing = False
    End Sub

#End Region

#Region " On Stop "

    ''' <summary>
    ''' Disabling the timer stops further ticks, but a handler already running on a pool thread
    ''' finishes its pass. Clearing the flag means a later start begins unblocked.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Timer1.Enabled = False
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLorScheduler Stopping ----")
        blnProcessing = False
    End Sub

#End Region

#Region " Timer Event "

    ''' <summary>
    ''' One processing pass per tick. The steps run in a fixed order: reset culture, check the log
    ''' size, push the connection string into the helper objects, then run the scheduled calls
    ''' before the dormant calls. Any exception that escapes either pass stops the whole service.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        'Reset the desired culture setting
        ChangeCulture(strCulture)
        Try
            ' Setting the flag immediately narrows the window in which a second, concurrent tick
            ' could also enter the pass.
            If blnProcessing = False Then
                blnProcessing = True
                '-------------------------------------
                'Check size of Debug File
                '-------------------------------------
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
                Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)
                '-----------------------------------------------------------
                'ENSURE CONNECTION STRING HAS BEEN LOADED
                '-----------------------------------------------------------
                If strConnect = "" Then
                Else
                    ' Each pass re-pushes the connection string, so every database call made
                    ' through these shared helpers in Log_Call and Process_DormantCalls uses the
                    ' current DSN.
                    oQueueDetails.ConnectionString = strConnect
                    oOpenConfirmation.ConnectionString = strConnect
                    oCallDetails.ConnectionString = strConnect
                    oCallTemplateDetails.ConnectionString = strConnect
                    oMailUtil.ConnectionString = strConnect
                    oActionDetails.ConnectionString = strConnect
                    ' Process_ScheduledCalls has no Try of its own, so a database failure there
                    ' jumps straight to the Catch below and stops the service.
                    ' Process_DormantCalls catches and logs its own errors.
                    Process_ScheduledCalls()
                    Process_DormantCalls()
                End If
                ' Reached only on a normal pass. When an exception escapes, the Catch disables the
                ' timer instead, so no later tick depends on the flag.
                blnProcessing = False
            End If
        Catch Ex As Exception
            '-------------------------------------
            'Log Event & Stop Service
            '-------------------------------------
            Timer1.Enabled = False
            ' Logs the stop reason first and then the full exception with its stack trace, so the
            ' cause stays in the debug log after the service stops itself.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & Ex.Source & " - " & Ex.Message & System.Environment.NewLine & Ex.StackTrace)
            Try
                Dim services() As ServiceProcess.ServiceController
                ' GetServices returns every service installed on the machine, and the loop
                ' compares each one's display name with this service's name.
                services = ServiceProcess.ServiceController.GetServices
                Dim i As Integer = 0
                For i = 0 To (services.Length - 1)
                    ' The service is found by comparing each DisplayName, ignoring case, with
                    ' ServiceName, so it is stopped here only when its installed display name
                    ' equals BelroLorScheduler. Any failure while stopping is swallowed.
                    If services(i).DisplayName.ToUpper = ServiceName.ToUpper Then
                        services(i).Stop()
                    End If
                Next
                ' Any error while finding or stopping the service is swallowed. The timer is
                ' already disabled, so the service stays idle even if it keeps running.
                services = Nothing
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

#End Region

#End Region

#Region " Process Dormant Calls "

    ''' <summary>
    ''' Finds calls with status 8 whose DateEntered is not later than now and moves each one to
    ''' status 1. Each call is first loaded, then saved, and only after a successful save is an
    ''' audit entry with action status 17 written, whose text is built from the titles of the two
    ''' statuses. Any exception ends the loop and is logged, but the scheduler date/time stamp is
    ''' still updated afterwards.
    ''' </summary>
    Public Sub Process_DormantCalls()
        Dim intNumCalls As Integer = 0
        Dim intCtr As Integer
        Dim intCallID As Integer
        Dim intActionStatus As Integer
        Dim intActionID As Integer
        Dim strDateTimeNow As String = String.Empty
        Dim strActionDetails As String = String.Empty
        ' A local variable that hides the field of the same name. Each dormant call gets a fresh
        ' CallDetails object, so the field that Log_Call fills stays untouched.
        Dim oCallDetails As AlreRen.belroLor.Library.CallDetails
        intCallID = 0
        intCtr = 0
        intActionStatus = 0
        intActionID = 0
        Dim dstData As New Data.DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Dormant Calls")
        ' The current time is embedded as a string literal in the SQL and compared on the server.
        strDateTimeNow = Format(Now, "yyyy-MM-dd HH:mm:ss")
        Try
            ' SQL Server DATEDIFF counts minute boundaries crossed from now to DateEntered. With
            ' now at 10:30:20, a DateEntered of 10:30:50 gives 0 and is selected, while 10:31:05
            ' gives 1 and waits for a later tick.
            strSQL = "SELECT CallID FROM tbl_Calls WHERE ((DateDiff([Minute], '" & strDateTimeNow & "', DateEntered) <= 0) AND CallStatusID = 8) ORDER BY CallID"
            '-----------------------------------------------------
            'LOAD DORMANT CALLS DATATSET
            '-----------------------------------------------------
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            dstData = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' The first result table is renamed so rows can be read by name. A query returning no
            ' rows leaves intNumCalls at 0, and the loop does not run.
            dstData.Tables(0).TableName = "DormantCalls"
            intNumCalls = dstData.Tables("DormantCalls").Rows.Count
            For intCtr = 0 To (intNumCalls - 1)
                ' A null CallID maps to 0, and the If below skips it.
                If Not IsDBNull(dstData.Tables("DormantCalls").Rows(intCtr).Item("CallID")) Then
                    intCallID = dstData.Tables("DormantCalls").Rows(intCtr).Item("CallID")
                Else
                    intCallID = 0
                End If
                'Proceed with sending notification
                If intCallID <> 0 Then
                    'Create a new call object and populate it with Call Details
                    oCallDetails = New AlreRen.belroLor.Library.CallDetails
                    ' The new object has no connection string until this line, so it must be set
                    ' before GetCallDetails.
                    oCallDetails.ConnectionString = strConnect
                    oCallDetails.CallID = intCallID
                    ' The status change depends on loading the call, and the audit entry depends
                    ' on saving it. A failed load or save skips that call silently and moves on to
                    ' the next.
                    If oCallDetails.GetCallDetails = True Then
                        'Update the Call Status
                        oCallDetails.CallStatusID = 1
                        If oCallDetails.SetCallDetails = True Then
                            'Create a new Action
                            strActionDetails = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & Get_CallStatus(8) & " to " & Get_CallStatus(1)
                            intActionStatus = 17
                            ' Records the change against the call and this site with action status
                            ' 17.
                            intActionID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionStatus, 1, strActionDetails, "", "", "", "", "", "", "", 0, 0, 1, 1)
                        End If
                    End If
                    'Clean Up Variables
                    oCallDetails = Nothing
                End If
            Next
            ' The DataSet is cleared and disposed only on the success path. After an exception it
            ' is simply left to the garbage collector.
            dstData.Clear()
            dstData.Dispose()
            dstData = Nothing
            db = Nothing
            '-----------------------------------------------------
            'CLOSE CONNECTIONS TO DATABASE
            '-----------------------------------------------------
        Catch Ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed When Processing Dormant Calls: " & Ex.Source & " - " & Ex.Message)
        End Try
        'Update Date / Time Stamp
        UpdateDTStamp(3)
    End Sub

#End Region

#Region " Process Scheduled Calls "

    ''' <summary>
    ''' Loads every active schedule (ScheduleStatus = 1) whose NextDate is not later than now, at
    ''' minute granularity. For each one it computes the next date with the daily, weekly or monthly
    ''' calculator, applies the end rule, and edits the row in memory, calling Log_Call whenever the
    ''' schedule fires on this pass. All edited rows are written back in one UpdateDataSet at the
    ''' end. There is no Try block, so any database failure propagates to Timer1_Elapsed.
    ''' </summary>
    Public Sub Process_ScheduledCalls()
        Dim intNumCalls As Integer = 0
        Dim intCtr1 As Integer
        Dim datCurrentNextDate As Date
        Dim datNextDate As Date
        Dim blnStatus As Boolean
        Dim blnWeekdays As Boolean
        Dim blnCallIsLogged As Boolean
        Dim blnApplyRepeatCount As Boolean

        Dim intEvery As Integer                 'Local integer for storing the interval between repeat
        Dim intEndDateStatus As Integer         'Local integer for storing the ending criterion
        Dim intRepeat As Integer                'Local integer for storing the maximum repeat times
        Dim intRepeatCount As Integer           'Local integer for storing the actual repeat times
        Dim intDayNum As Integer                'Local integer for storing the day number
        Dim intWeekOfMonth As Integer           'Local integer for storing the week of month
        Dim intDayOfWeek As Integer             'Local integer for storing the day of week
        Dim intTemplateID As Integer            'Local integer for calling Template ID

        Dim strDateTimeNow As String = String.Empty

        Dim blnPattern() As Boolean
        Dim dstData As Data.DataSet

        intCtr1 = 0
        intEvery = 0
        intDayNum = 0
        intEndDateStatus = 0
        intRepeat = 0
        intRepeatCount = 0
        intWeekOfMonth = 0
        intDayOfWeek = 0
        intTemplateID = 0

        blnWeekdays = False
        blnCallIsLogged = False
        blnApplyRepeatCount = False
        blnStatus = False
        ' Eight slots, indexes 0 to 7. Index 0 is never set. Indexes 1 to 7 mean Sunday to
        ' Saturday, matching Weekday with FirstDayOfWeek.Sunday as used by
        ' Calculate_Weekly_NextDate.
        blnPattern = New Boolean(7) {}
        dstData = New Data.DataSet
        strDateTimeNow = Format(Now, "yyyy-MM-dd HH:mm:ss")

        'LOAD SCHEDULE DISPATCHER DATASET
        '------------------------------------------------------------------------------------
        strSQL = "SELECT ScheduleID, ScheduleName, TemplateID, DateEntered, ScheduleStatus, StartDate, EndDate, EndDateStatus, NextDate, Repeat, RepeatStatus, RepeatCount, Frequency, Every, Weekdays, Mon, Tue, Wed, Thu, Fri, Sat, Sun, DayNum, WeekOfMonth, DayOfWeek FROM tbl_CallSchedules WHERE ((DateDiff([Minute], '" & strDateTimeNow & "', NextDate) <= 0) AND ScheduleStatus = 1) ORDER BY ScheduleID"

        Dim dbScheduledCalls As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdLoad As Data.Common.DbCommand = dbScheduledCalls.GetSqlStringCommand(strSQL)
        dstData.AcceptChanges()
        ' LoadDataSet fills the table with rows in the Unchanged state. The edits made in the loop
        ' then mark them Modified, which is what lets UpdateDataSet send them through the update
        ' command.
        dbScheduledCalls.LoadDataSet(cmdLoad, dstData, "ScheduledCalls")

        'Prepare command to update the dataset for the Schedules DB and dataset
        '------------------------------------------------------------------------------------
        strSQL = "UPDATE tbl_CallSchedules SET ScheduleStatus = @ScheduleStatus, NextDate = @NextDate, RepeatCount = @RepeatCount WHERE ScheduleID = @ScheduleID"
        Dim updEmailMessage As Data.Common.DbCommand = dbScheduledCalls.GetSqlStringCommand(strSQL)
        ' Each parameter is bound to a source column with DataRowVersion.Current, so each modified
        ' row supplies its own edited values. ScheduleStatus is sent as a Boolean: True is stored
        ' as 1, which keeps the schedule in the load query's filter, and False drops it out.
        dbScheduledCalls.AddInParameter(updEmailMessage, "@ScheduleStatus", DbType.Boolean, "ScheduleStatus", DataRowVersion.Current)
        dbScheduledCalls.AddInParameter(updEmailMessage, "@NextDate", DbType.DateTime, "NextDate", DataRowVersion.Current)
        dbScheduledCalls.AddInParameter(updEmailMessage, "@RepeatCount", DbType.Int32, "RepeatCount", DataRowVersion.Current)
        dbScheduledCalls.AddInParameter(updEmailMessage, "@ScheduleID", DbType.Int32, "ScheduleID", DataRowVersion.Current)

        'REPLICATE PENDING SCHEDULED CALLS
        '------------------------------------------------------------------------------------
        intNumCalls = dstData.Tables("ScheduledCalls").Rows.Count
        ' The loop runs once per due schedule, in ScheduleID order, and does nothing when no
        ' schedule is due.
        For intCtr1 = 0 To (intNumCalls - 1)
            'ASSUMES CALL IS TO BE CREATED
            '------------------------------------------------------------------------------------
            blnCallIsLogged = True       'Assume that the schedule is still active
            blnApplyRepeatCount = False  'Assume that repeat count will not be applied
            blnStatus = True            'Assume that the schedule spawns a call
            intRepeat = 0               'Assume that the maximum repeats is zero
            intRepeatCount = 0          'Assume that the repeat count is zero

            '------------------------------------------------------------------------------------
            'DETERMINE SCHEDULE ATTRIBUTES
            '------------------------------------------------------------------------------------

            'GET CURRENT NEXT DATE FOR ORIGINAL SCHEDULE
            '------------------------------------------------------------------------------------
            If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("NextDate")) Then
                ' The stored NextDate is the base that every calculator advances from. The current
                ' occurrence is the one being fired now.
                datCurrentNextDate = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("NextDate")
            End If

            'FREQUENCY: DAILY
            '------------------------------------------------------------------------------------
            If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Frequency")) Then
                ' Frequency 1 is daily, 2 weekly and 3 monthly, as the section headings say. Each
                ' branch reads only the columns its calculator needs.
                Select Case CInt(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Frequency"))
                    Case 1

                        'GET INTERVALS BETWEEN REPEATS FOR DAILY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")) Then
                            intEvery = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")
                        Else
                            intEvery = 0
                        End If

                        'GET WEEKDAY INDICATOR FOR DAILY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Weekdays")) Then
                            blnWeekdays = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Weekdays")
                        Else
                            blnWeekdays = False
                        End If

                        ' Returns Nothing when Every is 0 and Weekdays is off. The write-back
                        ' below then leaves NextDate unchanged and logs no call.
                        datNextDate = Calculate_Daily_NextDate(datCurrentNextDate, intEvery, blnWeekdays)
                        ' Daily schedules count every firing as one repeat. For weekly and monthly
                        ' schedules, the calculator decides this through its ByRef argument.
                        blnApplyRepeatCount = True

                        'FREQUENCY: WEEKLY
                        '------------------------------------------------------------------------------------
                    Case 2

                        'GET INTERVALS BETWEEN REPEATS FOR WEEKLY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")) Then
                            intEvery = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")
                        Else
                            intEvery = 0
                        End If

                        'INITIALIZE DAY PATTERN ARRAY
                        '-----------------------------------------------------------------
                        blnPattern(1) = False
                        blnPattern(2) = False
                        blnPattern(3) = False
                        blnPattern(4) = False
                        blnPattern(5) = False
                        blnPattern(6) = False
                        blnPattern(7) = False

                        'GET DAY PATTERN FOR WEEKLY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Sun")) Then
                            ' Days map in Sunday-first order: Sun to 1, Mon to 2, and so on to Sat
                            ' at 7.
                            blnPattern(1) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Sun")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Mon")) Then
                            blnPattern(2) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Mon")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Tue")) Then
                            blnPattern(3) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Tue")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Wed")) Then
                            blnPattern(4) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Wed")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Thu")) Then
                            blnPattern(5) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Thu")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Fri")) Then
                            blnPattern(6) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Fri")
                        End If

                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Sat")) Then
                            blnPattern(7) = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Sat")
                        End If

                        'GET CURRENT OCCURRENCE / REPEAT COUNT
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("RepeatCount")) Then
                            ' Reading the stored count here means it is written back unchanged
                            ' whenever the end rule does not replace it. With the "ends after"
                            ' rule, a weekly schedule increments only on passes where the
                            ' calculator set blnApplyRepeatCount.
                            intRepeatCount = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("RepeatCount")
                        End If

                        ' Sets blnApplyRepeatCount to True only when the current date is the last
                        ' selected day of the week. One repeat therefore means one completed week
                        ' of the pattern, not one firing.
                        Calculate_Weekly_NextDate(datCurrentNextDate, datNextDate, intEvery, blnPattern, blnApplyRepeatCount)

                        'FREQUENCY: MONTHLY
                        '------------------------------------------------------------------------------------
                    Case 3

                        'GET INTERVALS BETWEEN REPEATS FOR MONTHLY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")) Then
                            intEvery = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Every")
                        Else
                            intEvery = 0
                        End If


                        'GET DAY NUMBER FOR MONTHLY SCHEDULES
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("DayNum")) Then
                            intDayNum = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("DayNum")
                        Else
                            intDayNum = 0
                        End If

                        'GET WEEK OF MONTH (IF SPECIFIED INSTEAD OF DAY NUMBER)
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("WeekOfMonth")) Then
                            intWeekOfMonth = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("WeekOfMonth")
                        Else
                            intWeekOfMonth = 0
                        End If

                        'GET DAY OF WEEK NUMBER (IF SPECIFIED INSTEAD OF DAY NUMBER)
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("DayOfWeek")) Then
                            intDayOfWeek = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("DayOfWeek")
                        Else
                            intDayOfWeek = 0
                        End If

                        ' Advances either to a fixed day number or to an ordinal weekday of a
                        ' later month, depending on whether DayNum is non-zero.
                        Calculate_Monthly_NextDate(datCurrentNextDate, datNextDate, intWeekOfMonth, intDayOfWeek, intEvery, intDayNum, blnApplyRepeatCount)
                End Select

                'CHECK FOR END SCHEDULE CONDITION
                '------------------------------------------------------------------------------------

                'GET END DATE STATUS FOR THE SCHEDULE
                '------------------------------------------------------------------------------------
                If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("EndDateStatus")) Then
                    intEndDateStatus = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("EndDateStatus")
                End If

                Select Case intEndDateStatus

                    ' End status 1 leaves the schedule active indefinitely.
                    Case 1  '"Schedule has no end date"

                        'NOOP

                    Case 2  '"Schedule ends after"

                        'GET MAXIMUM REPEATS FOR THE SCHEDULE
                        '-----------------------------------------------------------------
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Repeat")) Then
                            ' The maximum number of occurrences, compared below against the
                            ' incremented count.
                            intRepeat = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("Repeat")
                        End If

                        'CALCULATE CURRENT REPEAT COUNT
                        '-----------------------------------------------------------------
                        If blnApplyRepeatCount = True Then
                            If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("RepeatCount")) Then
                                intRepeatCount = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("RepeatCount")
                                'INCREMENT REPEAT COUNT FOR NEXT INSTANCE
                                '-----------------------------------------------------------------
                                intRepeatCount = intRepeatCount + 1
                            End If

                            'CHECK FOR CORRECT REPEAT COUNT
                            '-----------------------------------------------------------------
                            If intRepeat = intRepeatCount Then
                                blnCallIsLogged = False
                            End If
                        End If

                    Case 3  '"Schedule ends on"

                        'GET END DATE FOR THE SCHEDULE
                        '-----------------------------------------------------------------
                        Dim DateToCheckEndDate As Date = Nothing
                        If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("EndDate")) Then
                            DateToCheckEndDate = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("EndDate")
                        End If

                        'CHECK IF SCHEDULE IS TO BE POSTPONED BEYOND ITS END DATE
                        '-----------------------------------------------------------------
                        If Not IsNothing(DateToCheckEndDate) And Not IsNothing(datNextDate) Then
                            ' DateDiff returns 0 or less when the next date falls on or after the
                            ' end date, at minute granularity. Both cases deactivate the schedule.
                            ' When both fall in the same minute, the current occurrence still
                            ' fires and NextDate is set to the end minute. When the next date is
                            ' strictly after the end date, NextDate stays at the current value and
                            ' no call is logged on this pass.
                            If DateDiff(DateInterval.Minute, datNextDate, DateToCheckEndDate) <= 0 Then
                                blnCallIsLogged = False
                                'CHECK IF SCHEDULE ISNT DUE FOR A FINAL EXECUTION
                                '-----------------------------------------------------------------
                                If DateDiff(DateInterval.Minute, datNextDate, DateToCheckEndDate) < 0 Then
                                    datNextDate = datCurrentNextDate
                                    blnStatus = False
                                End If
                            End If
                        End If

                End Select
            End If

            'UPDATE PENDING SCHEDULED CALL VIA DATASET
            '------------------------------------------------------------------------------------
            dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("ScheduleStatus") = blnCallIsLogged
            dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("RepeatCount") = intRepeatCount
            ' Nothing for a Date is DateTime.MinValue, which the calculators return when there is
            ' no further occurrence. In that case NextDate keeps its stored value and no call is
            ' logged.
            If datNextDate <> Nothing Then
                dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("NextDate") = datNextDate
                If blnStatus = True Then
                    ' A schedule with a null TemplateID advances its date but spawns no call.
                    If Not IsDBNull(dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("TemplateID")) Then
                        intTemplateID = dstData.Tables("ScheduledCalls").Rows(intCtr1).Item("TemplateID")
                        'LOG THE CALL HERE
                        Log_Call(intTemplateID)
                    End If
                End If
            End If
        Next

        'Update the database with the table changes via dataset
        '------------------------------------------------------------------------------------
        Dim intFinalResult As Integer = 0
        ' Only an update command is supplied, because the loop only modifies rows and never adds
        ' or removes any. With UpdateBehavior.Standard, the first failing row ends the update, and
        ' the exception reaches Timer1_Elapsed. The return value is the number of rows updated.
        intFinalResult = dbScheduledCalls.UpdateDataSet(dstData, "ScheduledCalls", Nothing, updEmailMessage, Nothing, UpdateBehavior.Standard)

        dstData.Clear()
        dstData = Nothing

        updEmailMessage.Dispose()
        updEmailMessage = Nothing

        cmdLoad.Dispose()
        cmdLoad = Nothing

        ' Stamps the scheduler's last-run time after the write-back succeeds. If the update
        ' throws, the stamp is not written on that pass.
        UpdateDTStamp(3)
        '-----------------------------------------------------
        'CLOSE CONNECTIONS TO DATABASE
        '-----------------------------------------------------
        dbScheduledCalls = Nothing
    End Sub
#End Region

#Region " Calculate Next Dates "

    ''' <summary>
    ''' Keeps the time of day and changes only the date. With Every 0 and Weekdays on, it steps one
    ''' day at a time to the next Monday to Friday, so from Friday 09:00 it passes Saturday (7) and
    ''' Sunday (1) and returns Monday (2) 09:00. With Every of n, it adds n days regardless of the
    ''' Weekdays flag, so Every 3 from the 1st gives the 4th. With both off, it returns Nothing.
    ''' </summary>
    Public Function Calculate_Daily_NextDate(ByVal datCurrentNextDate As Date, ByVal intEvery As Integer, ByVal blnWeekdays As Boolean) As Date
        '********************************************************************************************
        'Function to calculate Next Date for Daily Schedules
        '********************************************************************************************
        Dim blnOK As Boolean
        If intEvery = 0 And blnWeekdays = False Then
            Calculate_Daily_NextDate = Nothing
            Exit Function
        End If

        'CALCULATE NEW NEXT DATE
        '------------------------------------------------------------------------------------
        If intEvery = 0 Then
            '------------------------------------------------------------------------------------
            'CALCULATE NEXT DATE FOR DAILY WEEKDAY SCHEDULE
            '------------------------------------------------------------------------------------
            blnOK = False
            ' Starts from the current occurrence and always adds at least one day before testing,
            ' so the result is strictly later even when the current date is already a weekday.
            Calculate_Daily_NextDate = datCurrentNextDate
            While blnOK = False
                Calculate_Daily_NextDate = DateAdd(DateInterval.Day, 1, Calculate_Daily_NextDate)
                Select Case Weekday(Calculate_Daily_NextDate, FirstDayOfWeek.Sunday)
                    Case 2 To 6
                        blnOK = True
                End Select
            End While
        Else
            '------------------------------------------------------------------------------------
            'CALCULATE NEXT DATE FOR DAILY SCHEDULE
            '------------------------------------------------------------------------------------
            Calculate_Daily_NextDate = DateAdd(DateInterval.Day, intEvery, datCurrentNextDate)
        End If
    End Function

    ''' ********************************************************************************************
    ''' Updates date and number of instances ran.
    ''' ********************************************************************************************
    Public Sub Calculate_Weekly_NextDate(ByVal datCurrentNextDate As Date, ByRef datNextDate As Date, _
                                ByVal intEvery As Integer, ByVal blnWeekDayStatus As Array, _
                                ByRef blnApplyRepeatCount As Boolean)
        ' Scans the Sunday-first pattern, indexes 1 to 7, for the first, next and last selected
        ' days relative to the current weekday. Example with Monday, Wednesday and Friday selected
        ' (2, 4, 6) and Every 2: from Wednesday the next selected day is 6, two days on, so
        ' Friday. From Friday, the last selected day, it steps back 6 - 2 = 4 days to that week's
        ' Monday and then adds two weeks. The pattern is read late bound as an Array.
        Dim datTmpNextDate As Date

        'DECLARE LOCAL VARIABLES
        '------------------------------------------------------------------------------------
        Dim intDayOfWeek As Integer = 0
        Dim intFirstSelectedDOW As Integer = 0
        Dim intLastSelectedDOW As Integer = 0
        Dim intNextSelectedDOW As Integer = 0
        Dim intDaysToAddForNextInstance As Integer = 0
        Dim intLoopCounter As Integer = 0

        'CALCULATE NEW NEXT DATE
        '------------------------------------------------------------------------------------
        intDayOfWeek = Weekday(datCurrentNextDate, FirstDayOfWeek.Sunday)
        'CALCULATE NEXT SELECTED DAY OF NEXT INSTANCE
        '------------------------------------------------------------------------------------
        For intLoopCounter = 1 To 7
            If blnWeekDayStatus(intLoopCounter) = True Then

                'GET FIRST SELECTED DAY IN NEXT WEEK
                '------------------------------------------------------------------------------------
                If intFirstSelectedDOW = 0 Then
                    intFirstSelectedDOW = intLoopCounter
                End If

                'GET NEXT SELECTED DAY IN CURRENT WEEK
                '------------------------------------------------------------------------------------
                If intLoopCounter > intDayOfWeek And intNextSelectedDOW = 0 Then
                    intNextSelectedDOW = intLoopCounter
                End If
                intLastSelectedDOW = intLoopCounter
            End If
        Next

        'CALCULATE DAYS TO ADD FOR NEXT INSTANCE
        '------------------------------------------------------------------------------------
        If intDayOfWeek = intLastSelectedDOW Then
            blnApplyRepeatCount = True
            intDaysToAddForNextInstance = intDayOfWeek - intFirstSelectedDOW
            If intDaysToAddForNextInstance <> 0 Then
                ' Turns the gap into a negative step back to the first selected day of the same
                ' week. A zero gap means today is both the first and the last selected day, so
                ' nothing is subtracted.
                intDaysToAddForNextInstance = -1 * intDaysToAddForNextInstance
            End If
            datTmpNextDate = DateAdd(DateInterval.Day, intDaysToAddForNextInstance, datCurrentNextDate)
            'CALCULATE NEXT WEEK
            '-------------------------------------------------------------------------------
            datNextDate = DateAdd(DateInterval.WeekOfYear, intEvery, datTmpNextDate)
        Else
            'CALCULATE DAYS TO ADD IN CURRENT WEEK
            '-------------------------------------------------------------------------------
            If intNextSelectedDOW = 0 Then
                ' Used when no selected day comes later in the week. For example, from Saturday
                ' (7) with Monday to Friday selected, 2 - 7 + 7 = 2 days lands on Monday. This
                ' path wraps to the following week by adding 7 days, not intEvery weeks.
                intDaysToAddForNextInstance = intFirstSelectedDOW - intDayOfWeek + 7
            Else
                intDaysToAddForNextInstance = intNextSelectedDOW - intDayOfWeek
            End If
            datNextDate = DateAdd(DateInterval.Day, intDaysToAddForNextInstance, datCurrentNextDate)
        End If
    End Sub

    ''' ********************************************************************************************
    ''' Updates next run date.
    ''' ********************************************************************************************
    Public Sub Calculate_Monthly_NextDate(ByVal datCurrentNextDate As Date, ByRef datNextDate As Date, _
                                    ByVal intWeekOfMonth As Integer, ByVal intDayOfWeek As Integer, _
                                    ByVal intEvery As Integer, ByVal intDayNum As Integer, _
                                    ByRef blnApplyRepeatCount As Boolean)

        ' Works in two modes. A non-zero DayNum targets that day number of a month. Otherwise
        ' WeekOfMonth and DayOfWeek target an ordinal day: the nth or last named day, weekday or
        ' weekend day, or a fixed day number. Dates are rebuilt from strings of the form
        ' year/month/day plus the long time string, so parsing follows the current thread culture.
        ' Both modes set blnApplyRepeatCount.
        Dim datTmpNextDate As Date
        Dim intDayOfWeekOfTemp As Integer
        Dim intDaysInMonth As Integer = 0
        Dim intTempCount As Integer = 0
        Dim blnFoundDayOfWeek As Boolean
        Dim strTimePart As String
        Dim strDatePart(3) As String
        Dim strTempDate As String
        blnFoundDayOfWeek = False

        datTmpNextDate = datCurrentNextDate

        If intDayNum <> 0 Then

            'CALCULATE NEXT DATE FOR MONTHLY SCHEDULE ON SPECIFIED DAY NUMBER
            '------------------------------------------------------------------------------------
            strDatePart(1) = Year(datTmpNextDate)
            strDatePart(2) = Month(datTmpNextDate)
            strDatePart(3) = Day(datTmpNextDate)

            ' ToLongTimeString follows the current culture's long time pattern, for example
            ' 09:00:00 or 9:00:00 AM. It preserves the schedule's time of day through the string
            ' rebuild.
            strTimePart = datTmpNextDate.ToLongTimeString

            ' Resets to the 1st of the current month, so adding months can't spill over from a
            ' long month into a short one.
            datTmpNextDate = strDatePart(1) & "/" & strDatePart(2) & "/" & "01"
            ' If the current day has already reached the target day, the schedule moves on by
            ' intEvery months. Otherwise the target is still ahead in this month. From the 15th
            ' with DayNum 20 the result is the 20th of the same month. From the 20th with DayNum
            ' 20 and Every 3, it is the 20th three months later.
            If CInt(strDatePart(3)) >= intDayNum Then
                datTmpNextDate = DateAdd(DateInterval.Month, intEvery, datTmpNextDate)
            End If
            strDatePart(1) = Year(datTmpNextDate)
            strDatePart(2) = Month(datTmpNextDate)
            intDaysInMonth = System.DateTime.DaysInMonth(Year(datTmpNextDate), Month(datTmpNextDate))

            ' Clamps the target to the month's length, so DayNum 31 in a 30-day month gives the
            ' 30th. The clamp changes only the local copy, not the value passed in.
            If intDayNum > intDaysInMonth Then
                intDayNum = intDaysInMonth
            End If
            datTmpNextDate = CDate(strDatePart(1) & "/" & strDatePart(2) & "/" & intDayNum.ToString & " " & strTimePart)
            datNextDate = datTmpNextDate
            blnApplyRepeatCount = True

        Else
            ' Each pass computes a candidate in the month of datTmpNextDate. If the candidate is
            ' not a later day than the current occurrence, it moves on intEvery months and tries
            ' again. Only the year and month of the advanced date matter, because each pass
            ' rebuilds the date from the 1st.
            Do 'CALCULATE NEXT DATE FOR MONTHLY SCHEDULE

                blnFoundDayOfWeek = False

                'DECOMPOSE NEXT DUE DATE
                '------------------------------------------------------------------------------------
                strDatePart(1) = Year(datTmpNextDate)
                strDatePart(2) = Month(datTmpNextDate)
                strDatePart(3) = Day(datTmpNextDate)

                strTimePart = datTmpNextDate.ToLongTimeString

                'CALCULATE FIRST DAY OF CURRENT MONTH
                '------------------------------------------------------------------------------------
                datTmpNextDate = strDatePart(1) & "/" & strDatePart(2) & "/" & "01"

                'CALCULATE DAYS IN CURRENT MONTH
                '-------------------------------------------------------------------------------
                intDaysInMonth = System.DateTime.DaysInMonth(Year(datTmpNextDate), Month(datTmpNextDate))

                'CALCULATE WEEKDAY OR NAMED DAY
                '------------------------------------------------------------------------------------
                If intDayOfWeek <> 0 And intWeekOfMonth <> 0 Then

                    'CALCULATE LAST DAY OF MONTH
                    '-------------------------------------------------------------------------------
                    Select Case intDayOfWeek
                        Case -1 'LAST DAY OF MONTH
                            ' With DayOfWeek -1, WeekOfMonth 5 selects the month's last day, and
                            ' any other WeekOfMonth value is used directly as the day number, so 2
                            ' gives the 2nd.
                            If intWeekOfMonth = 5 Then
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/" & intDaysInMonth.ToString & " " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                            Else
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/" & intWeekOfMonth.ToString & " " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                            End If
                        Case -2 'WEEKDAY IN MONTH
                            ' Counts Monday to Friday forward from the 1st until the nth one is
                            ' reached. The fourth weekday always falls within the first week or
                            ' so, so the scan never leaves the month.
                            If intWeekOfMonth < 5 Then
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/01 " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                intTempCount = 0
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    Select Case intDayOfWeekOfTemp
                                        Case 2 To 6 'MONDAY TO FRIDAY
                                            intTempCount = intTempCount + 1
                                            If intTempCount = intWeekOfMonth Then
                                                blnFoundDayOfWeek = True
                                            End If
                                    End Select
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, 1, datTmpNextDate)
                                    End If
                                Loop
                            Else
                                ' WeekOfMonth 5 or more means the last weekday. The scan steps
                                ' backwards from the month's last day until it meets Monday to
                                ' Friday.
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/" & intDaysInMonth.ToString & " " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    Select Case intDayOfWeekOfTemp
                                        Case 2 To 6 'MONDAY TO FRIDAY
                                            blnFoundDayOfWeek = True
                                    End Select
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, -1, datTmpNextDate)
                                    End If
                                Loop
                            End If
                        Case -3 'WEEKEND DAY IN MONTH
                            ' Same counting as the weekday case, but only Saturdays (7) and
                            ' Sundays (1) advance the count.
                            If intWeekOfMonth < 5 Then
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/01 " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                intTempCount = 0
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    Select Case intDayOfWeekOfTemp
                                        Case 1, 7 'SATURDAY AND SUNDAY
                                            intTempCount = intTempCount + 1
                                            If intTempCount = intWeekOfMonth Then
                                                blnFoundDayOfWeek = True
                                            End If
                                    End Select
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, 1, datTmpNextDate)
                                    End If
                                Loop
                            Else
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/" & intDaysInMonth.ToString & " " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    Select Case intDayOfWeekOfTemp
                                        Case 1, 7 'SATURDAY AND SUNDAY
                                            blnFoundDayOfWeek = True
                                    End Select
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, -1, datTmpNextDate)
                                    End If
                                Loop
                            End If
                        Case Else 'NAMED DAY IN MONTH
                            ' DayOfWeek 1 to 7 names a day in Sunday-first order. The fourth
                            ' occurrence of any weekday falls on or before the 28th, so counting
                            ' forward from the 1st stays within the month.
                            If intWeekOfMonth < 5 Then
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/01 " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                intTempCount = 0
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    If intDayOfWeekOfTemp = intDayOfWeek Then
                                        intTempCount = intTempCount + 1
                                        If intTempCount = intWeekOfMonth Then
                                            blnFoundDayOfWeek = True
                                        End If
                                    End If
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, 1, datTmpNextDate)
                                    End If
                                Loop
                            Else
                                ' For the last occurrence, the scan walks backwards from the
                                ' month's last day to the named weekday. For example, the last
                                ' Friday of a 31-day month that ends on a Sunday is the 29th.
                                strTempDate = strDatePart(1) & "/" & strDatePart(2) & "/" & intDaysInMonth.ToString & " " & strTimePart
                                datTmpNextDate = CDate(strTempDate)
                                Do Until blnFoundDayOfWeek = True
                                    intDayOfWeekOfTemp = Weekday(datTmpNextDate, FirstDayOfWeek.Sunday)
                                    If intDayOfWeekOfTemp = intDayOfWeek Then
                                        blnFoundDayOfWeek = True
                                    End If
                                    If blnFoundDayOfWeek = False Then
                                        datTmpNextDate = DateAdd(DateInterval.Day, -1, datTmpNextDate)
                                    End If
                                Loop
                            End If
                    End Select
                    ' Compared at day granularity, so a candidate later on the same day as the
                    ' current occurrence does not count. Example: third Tuesday, Every 1. When the
                    ' current occurrence is itself the third Tuesday, the difference is 0, so one
                    ' month is added and the loop finds the third Tuesday of the next month.
                    If DateDiff(DateInterval.Day, datCurrentNextDate, datTmpNextDate) > 0 Then
                        Exit Do
                    Else
                        ' Without an interval there is no next date, as for daily schedules.
                        If intEvery = 0 Then
                            ' A Nothing result makes the caller keep the stored NextDate and skip
                            ' logging a call.
                            datTmpNextDate = Nothing
                            Exit Do
                        End If
                        datTmpNextDate = DateAdd(DateInterval.Month, intEvery, datTmpNextDate)
                    End If
                Else
                    Exit Do
                End If

            Loop

            datNextDate = datTmpNextDate
            blnApplyRepeatCount = True '** Repeat Count will apply for monthly schedules
        End If

    End Sub
#End Region

#Region " Log Call "

    ''' <summary>
    ''' Spawns one call from template intTemplateID. It loads the template, reserves a new call
    ''' number, loads the template's queue, computes the due date, copies the template onto the
    ''' shared oCallDetails and saves it. Then it writes the creation, open-confirmation and, for an
    ''' assigned user, assignment-alert audit entries, and attaches the template's forms and tasks.
    ''' It returns True once the call itself is saved; failures while adding forms or tasks do not
    ''' change the result.
    ''' </summary>
    Public Function Log_Call(intTemplateID As Integer) As Boolean
        Dim blnResult As Boolean = False
        Dim intCounter As Integer = 0
        Dim intNewCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intPriority As Integer = 0
        Dim intActionStatus As Integer = 0
        Dim intBossNotifyType As Integer = 0
        Dim strActionDetails As String = ""
        Dim strNotificationSubject As String = ""
        Dim strNotificationBody As String = ""
        Dim strNotificationSender As String = ""
        Dim datDueDate As Date
        blnResult = False
        oCallTemplateDetails.TemplateID = intTemplateID
        ' Relies on Timer1_Elapsed having set the connection strings on oCallTemplateDetails,
        ' oQueueDetails, oCallDetails, oActionDetails, oOpenConfirmation and oMailUtil. Only
        ' oSystemTools is given its connection here.
        If oCallTemplateDetails.GetCallTemplateDetails = True Then
            oSystemTools.ConnectionString = strConnect
            ' The new call number is reserved before anything is saved. If SetCallDetails later
            ' fails, nothing in the shown code releases that number.
            intNewCallID = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)
            'CHECK IF RECORD IS SPAWNED BY A QUEUED CALL TEMPLATE
            intQueueID = oCallTemplateDetails.QueueID
            intPriority = oCallTemplateDetails.PriorityID
            oQueueDetails.QueueID = intQueueID
            ' The queue row supplies the open-confirmation flag, the sender address, the signature
            ' and the assignment-alert texts used below. Its return value is not checked.
            oQueueDetails.GetQueueDetails()
            'GET QUEUE
            datDueDate = Get_DueDate(intQueueID, intPriority, Now)
            'CREATE CALL
            oCallDetails.CallID = intNewCallID
            oCallDetails.SiteID = intSiteID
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
            ' The template's DateEntered is copied, not the current time. Tasks with RelativeToID
            ' 1 are later timed from this value.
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
            oCallDetails.ClosedOnCall = False
            oCallDetails.CloseNotificationOnLog = False
            ' Mirrors the queue's open-confirmation flag onto the call. The same flag chooses the
            ' value passed as intBossNotifyType for the confirmation entry further down.
            oCallDetails.OpenNotificationOnLog = oQueueDetails.OpenConfirmationOnAutoLog
            oCallDetails.Notification = -1
            oCallDetails.EmailNotification = False
            oCallDetails.CallLocked = 0
            'CREATE CALL
            If oCallDetails.SetCallDetails = True Then
                blnResult = True
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call logged: Ticket # " & oCallDetails.CallID.ToString)
                'LOG CREATION ACTION
                strActionDetails = "" & _
                             oGlobalSettings.SysLabels("SysLabel2") & ": " & oCallDetails.CallID.ToString & vbCrLf & _
                             "Logged By: " & oCallDetails.HDUserFullName & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel3") & ": " & oCallDetails.Problem & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel4") & ": " & oCallDetails.CallType & vbCrLf & _
                             "Received By: " & oCallDetails.ReceivedBy & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel5") & ": " & oCallDetails.Description & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel6") & ": " & oCallDetails.SolutionType & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel7") & ": " & oCallDetails.Solution & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel8") & ": " & oCallDetails.QueueName & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel9") & ": " & oCallDetails.SkillGroupName & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel10") & ": " & oCallDetails.UserFullName & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel11") & ": " & CStr(oCallDetails.PriorityID.ToString) & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel12") & ": " & oCallDetails.Key1Text & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel13") & ": " & oCallDetails.Key2Text & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel14") & ": " & oCallDetails.Key3Text & vbCrLf & _
                             "Due Date: " & Format(oCallDetails.DueDate, "dd-MM-yyyy HH:mm:ss") & vbCrLf & _
                             "Est Soln Date: " & "" & vbCrLf & _
                             "Primary Requestor " & vbCrLf & _
                             "Company: " & oCallDetails.CompanyName & vbCrLf & _
                             "First Name: " & oCallDetails.FirstName & vbCrLf & _
                             "Last Name: " & oCallDetails.LastName & vbCrLf & _
                             "Email: " & oCallDetails.Email & vbCrLf & _
                             "Phone: " & oCallDetails.Phone & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails.Division & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails.Department & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails.Location & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails.Computer & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails.Username & vbCrLf & _
                             "Secondary Requestor " & vbCrLf & _
                             "Company: " & oCallDetails.ReqCompanyName & vbCrLf & _
                             "First Name: " & oCallDetails.ReqFirstName & vbCrLf & _
                             "Last Name: " & oCallDetails.ReqLastName & vbCrLf & _
                             "Email: " & oCallDetails.ReqEmail & vbCrLf & _
                             "Phone: " & oCallDetails.ReqPhone & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails.ReqDivision & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails.ReqDepartment & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails.ReqLocation & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails.ReqComputer & vbCrLf & _
                             oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails.ReqUsername & vbCrLf

                ' Records the creation entry with action status 20 for the new call and this site.
                intCounter = oActionDetails.Update_AuditLog(intNewCallID, 0, intSiteID, 20, 1, strActionDetails, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1)
                '--------------------------------------------
                'SEND OPEN CONFIRMATION
                '--------------------------------------------
                oOpenConfirmation.QueueID = intQueueID
                ' Loads the confirmation subject and message for the queue. The subject and body
                ' built below are stored in the status 21 audit entry.
                oOpenConfirmation.SetOpenConfirmation()
                If oQueueDetails.PrimaryAddress <> "" Then
                    strNotificationSender = oQueueDetails.PrimaryAddress
                Else
                    strNotificationSender = ""
                End If
                'Format subject and message
                If oOpenConfirmation.Subject <> "" Then
                    ' The call tag is appended only when a subject exists. With subject Opened,
                    ' prefix [#, suffix ] and call 42, the result is Opened [#42].
                    strNotificationSubject = oOpenConfirmation.Subject & " " & oGlobalSettings.CallTagPrefix & intNewCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strNotificationSubject = ""
                End If
                strNotificationBody = oOpenConfirmation.Message
                If oQueueDetails.QueueSignature <> "" Then
                    strNotificationBody = strNotificationBody & oQueueDetails.QueueSignature
                End If
                'PARSE MESSAGE SUBJECT AND BODY
                If oMailUtil.GetCallDetails(intNewCallID) = True Then
                    strNotificationSubject = oMailUtil.ParseMailText(strNotificationSubject, intRegionID)
                    strNotificationBody = oMailUtil.ParseMailText(strNotificationBody, intRegionID)
                End If
                'Log the open confirmation sent action for call
                intActionStatus = 21
                strActionDetails = oGlobalSettings.SysLabels("SysLabel1") & " open confirmation"
                ' The confirmation entry is always written. Only its intBossNotifyType argument
                ' differs, 1 when the queue opts into confirmations on automatic logging and 0
                ' otherwise.
                If oQueueDetails.OpenConfirmationOnAutoLog = True Then
                    intBossNotifyType = 1
                Else
                    intBossNotifyType = 0
                End If
                intCounter = oActionDetails.Update_AuditLog(intNewCallID, 0, intSiteID, intActionStatus, 1, strActionDetails, "", "", "", "", strNotificationSubject, strNotificationBody, "", 0, 0, intBossNotifyType, 1)
                '--------------------------------------------
                'SEND CAA
                '--------------------------------------------
                If oCallDetails.UserID <> 0 Then
                    'Format subject and message
                    If oQueueDetails.CAASubject <> "" Then
                        strNotificationSubject = oQueueDetails.CAASubject & " " & oGlobalSettings.CallTagPrefix & intNewCallID.ToString & oGlobalSettings.CallTagSuffix
                    Else
                        strNotificationSubject = ""
                    End If
                    strNotificationBody = oQueueDetails.CAAMessage
                    If oQueueDetails.QueueSignature <> "" Then
                        strNotificationBody = strNotificationBody & oQueueDetails.QueueSignature
                    End If
                    'PARSE MESSAGE SUBJECT AND BODY
                    If oMailUtil.GetCallDetails(intNewCallID) = True Then
                        strNotificationSubject = oMailUtil.ParseMailText(strNotificationSubject, intRegionID)
                        strNotificationBody = oMailUtil.ParseMailText(strNotificationBody, intRegionID)
                    End If
                    intActionStatus = 25
                    strActionDetails = oGlobalSettings.SysLabels("SysLabel1") & " assignment alert"
                    intBossNotifyType = 1
                    intCounter = oActionDetails.Update_AuditLog(intNewCallID, 0, intSiteID, intActionStatus, 1, strActionDetails, "", "", "", "", strNotificationSubject, strNotificationBody, "", 0, 0, intBossNotifyType, 1)
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Form Templates")
                Dim dstForms As New Data.DataSet
                Dim intCallFormID As Integer = 0
                ' Forms are taken only for record type 1, as filtered in Get_CallTemplateForms.
                ' AddFormToCall logs its own failures and returns False, so one failed form does
                ' not stop the rest.
                dstForms = Get_CallTemplateForms(intTemplateID)
                ' Get_CallTemplateForms returns an empty DataSet with no tables when its query
                ' fails, which this count check guards against.
                If dstForms.Tables.Count <> 0 Then
                    For intCounter = 0 To dstForms.Tables(0).Rows.Count - 1
                        intCallFormID = 0
                        If Not IsDBNull(dstForms.Tables(0).Rows(intCounter).Item("FormID")) Then
                            intCallFormID = dstForms.Tables(0).Rows(intCounter).Item("FormID")
                            AddFormToCall(intNewCallID, 1, intCallFormID)
                        End If
                    Next
                End If
                dstForms.Dispose()
                dstForms = Nothing

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Templates")

                Dim dstTasks As New Data.DataSet
                Dim intActionTemplateID As Integer = 0
                Dim intRelativeToID As Integer = 0
                Dim intRelativeToValue As Integer = 0
                Dim blnSchedule As Boolean = False
                Dim datDue As DateTime = Nothing
                ' Each task row has its own Try, so a failure on one task is logged and the loop
                ' continues with the next.
                dstTasks = Get_CallTemplateTasks(intTemplateID)
                If dstTasks.Tables.Count <> 0 Then
                    For intCounter = 0 To dstTasks.Tables(0).Rows.Count - 1
                        blnSchedule = False
                        datDue = Nothing
                        intActionTemplateID = 0
                        intRelativeToID = 0
                        intRelativeToValue = 0
                        Try
                            If Not IsDBNull(dstTasks.Tables(0).Rows(intCounter).Item("ActionTemplateID")) Then
                                intActionTemplateID = dstTasks.Tables(0).Rows(intCounter).Item("ActionTemplateID")
                                If Not IsDBNull(dstTasks.Tables(0).Rows(intCounter).Item("RelativeToID")) Then
                                    intRelativeToID = dstTasks.Tables(0).Rows(intCounter).Item("RelativeToID")
                                End If
                                If Not IsDBNull(dstTasks.Tables(0).Rows(intCounter).Item("RelativeToValue")) Then
                                    intRelativeToValue = dstTasks.Tables(0).Rows(intCounter).Item("RelativeToValue")
                                End If
                                ' RelativeToValue is in seconds. RelativeToID 1 times the task
                                ' from the call's DateEntered, and 2 from its DueDate, so 3600
                                ' with a 17:00 due date gives 18:00. Negative values fall before
                                ' the reference. Any other ID leaves datDue as Nothing, and no
                                ' task is created.
                                Select Case intRelativeToID
                                    Case 1 'APPLY RELATIVE TO LOG TIME
                                        datDue = DateAdd(DateInterval.Second, intRelativeToValue, oCallDetails.DateEntered)
                                    Case 2 'APPLY RELATIVE TO DUE DATE
                                        datDue = DateAdd(DateInterval.Second, intRelativeToValue, oCallDetails.DueDate)
                                End Select
                                If datDue <> Nothing Then
                                    Dim oActionTemplateDetails As New AlreRen.belroLor.Library.ActionTemplateDetails
                                    oActionTemplateDetails.ConnectionString = strConnect
                                    oActionTemplateDetails.TemplateID = intActionTemplateID
                                    If oActionTemplateDetails.GetActionTemplateDetails = True Then
                                        Dim intNewActionID As Integer = 0
                                        ' Each task gets its own action number from the same
                                        ' counter source as calls, controlled by
                                        ' UseMasterCounters.
                                        intNewActionID = oSystemTools.Get_NewCallAction(oGlobalSettings.UseMasterCounters)
                                        ' A local CallActionDetails variable that hides the field
                                        ' oActionDetails, an ActionDetails object, inside this
                                        ' block. The audit calls outside the block still use the
                                        ' field.
                                        Dim oActionDetails As New AlreRen.belroLor.Library.CallActionDetails
                                        oActionDetails.ConnectionString = strConnect
                                        'ASSIGN PROPERTIES
                                        oActionDetails.CallID = intNewCallID
                                        oActionDetails.CallActionID = intNewActionID
                                        oActionDetails.ActionCustom1ID = oActionTemplateDetails.ActionCustom1ID
                                        oActionDetails.ActionCustom2ID = oActionTemplateDetails.ActionCustom2ID
                                        oActionDetails.ActionCustom3ID = oActionTemplateDetails.ActionCustom3ID
                                        oActionDetails.ActionDescription = oActionTemplateDetails.ActionDescription
                                        oActionDetails.ActionStatusID = oActionTemplateDetails.ActionStatusID
                                        oActionDetails.ActionTitle = oActionTemplateDetails.ActionTitle
                                        oActionDetails.ActionTypeID = oActionTemplateDetails.ActionTypeID
                                        oActionDetails.AssignedToCompanyID = oActionTemplateDetails.AssignedToCompanyID
                                        oActionDetails.AssignedToCompanyIDGUID = oActionTemplateDetails.AssignedToCompanyIDGUID
                                        oActionDetails.AssignedToContactID = oActionTemplateDetails.AssignedToContactID
                                        oActionDetails.AssignedToContactIDGUID = oActionTemplateDetails.AssignedToContactIDGUID
                                        oActionDetails.AssignedToCompanyName = oActionTemplateDetails.AssignedToCompanyName
                                        oActionDetails.AssignedToFirstName = oActionTemplateDetails.AssignedToFirstName
                                        oActionDetails.AssignedToLastName = oActionTemplateDetails.AssignedToLastName
                                        oActionDetails.AssignedToEmail = oActionTemplateDetails.AssignedToEmail
                                        oActionDetails.AssignedToDivision = oActionTemplateDetails.AssignedToDivision
                                        oActionDetails.AssignedToDepartment = oActionTemplateDetails.AssignedToDepartment
                                        oActionDetails.AssignedToLocation = oActionTemplateDetails.AssignedToLocation
                                        oActionDetails.AssignedToComputer = oActionTemplateDetails.AssignedToComputer
                                        oActionDetails.AssignedToPhone = oActionTemplateDetails.AssignedToPhone
                                        oActionDetails.AssignedToUsername = oActionTemplateDetails.AssignedToUsername
                                        ' The task's entry time is the current time, while its due
                                        ' date follows the template's relative offset.
                                        oActionDetails.DateEntered = Now
                                        oActionDetails.DueDate = datDue
                                        oActionDetails.HDUserID = 1
                                        oActionDetails.Notes = oActionTemplateDetails.Notes
                                        oActionDetails.PercentComplete = oActionTemplateDetails.PercentComplete
                                        oActionDetails.Resolution = oActionTemplateDetails.Resolution
                                        oActionDetails.RiskID = oActionTemplateDetails.RiskID
                                        oActionDetails.SiteID = intSiteID
                                        oActionDetails.Recipients1 = ""
                                        oActionDetails.Recipients2 = ""
                                        oActionDetails.Recipients3 = ""
                                        oActionDetails.Recipients4 = ""
                                        oActionDetails.Recipients5 = ""
                                        ' The action is saved before its escalations are set, so
                                        ' the escalations refer to an action that already exists.
                                        ' Neither return value is checked.
                                        oActionDetails.SetCallActionDetails()
                                        oActionDetails.SetCallActionEscalations()
                                        oActionDetails = Nothing
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Task to Call: " & ex.Source & " - " & ex.Message)
                        End Try
                    Next
                End If
                dstTasks.Dispose()
                dstTasks = Nothing
            End If
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Reads the queue's shift hours and weekday flag, then the NumMins and AbsoluteMins rule for
    ''' the priority. With a business-hours rule it counts minutes only inside Monday-to-Friday
    ''' shifts. With an absolute rule it adds calendar minutes and, if the queue is weekday-only,
    ''' moves the result off a weekend. If any shift field is null, no rule row exists, or NumMins
    ''' is 0 in business mode, it returns the time the function started.
    ''' </summary>
    Public Function Get_DueDate(intQueueID As Integer, intPriority As Integer, datCallDate As Date) As Date
        Dim bAbsoluteMins As Boolean
        Dim bStartFound As Boolean
        Dim bOnlyWeekdays As Boolean
        Dim boolStartFound As Boolean
        Dim datNextDate As Date
        Dim db As SqlDatabase
        Dim dstData As SqlClient.SqlDataReader

        'INITIALIZE VARIABLES
        '------------------------------------------------------------------------
        Dim iNoOfSeconds As Integer = 0
        Dim intStartDate As Integer = 0
        Dim intEndDate As Integer = 0
        Dim intNumMins As Integer = 0
        Dim intActDayNum As Integer = 0
        Dim intDayOfWeekNum As Integer = 0
        Dim intEndTimeMins As Integer = 0
        boolStartFound = False
        Dim intCurrentHour As Integer = 0
        Dim intCurrentMin As Integer = 0
        Dim intMins As Integer = 0
        Dim iRem As Integer = 0
        Dim intTmp_EndOfDay As Integer = 0
        Dim strNextDateTime As String = String.Empty
        bStartFound = False
        Dim intNoOfMins As Integer = 0
        Dim strSQL As String = String.Empty

        ' -1 marks a value as not loaded. All four shift fields must be non-null for any rule to
        ' apply.
        Dim iQueueStartHour As Integer = -1
        Dim iQueueStartMin As Integer = -1
        Dim iQueueEndHour As Integer = -1
        Dim iQueueEndMin As Integer = -1
        bOnlyWeekdays = False
        Dim oActPriorityNumSeconds As Integer = -1
        bAbsoluteMins = False
        datNextDate = Now

        'GET CALL QUEUE AND DUE DATE INFO
        '***************************************************************
        strSQL = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues " & _
                 "WHERE QueueID = " & intQueueID.ToString
        db = New SqlDatabase(strConnect)
        dstData = db.ExecuteReader(CommandType.Text, strSQL)


        'LOAD QUEUE COMPANY RECORD SHIFT TIMES INTO VARIABLES
        '***************************************************************
        If dstData.Read() = True Then
            If Not IsDBNull(dstData("StartHour")) Then
                iQueueStartHour = dstData("StartHour")
            End If
            If Not IsDBNull(dstData("StartMin")) Then
                iQueueStartMin = dstData("StartMin")
            End If
            If Not IsDBNull(dstData("EndHour")) Then
                iQueueEndHour = dstData("EndHour")
            End If
            If Not IsDBNull(dstData("EndMin")) Then
                iQueueEndMin = dstData("EndMin")
            End If
            If Not IsDBNull(dstData("OnlyWeekdays")) Then
                bOnlyWeekdays = dstData("OnlyWeekdays")
            End If
        End If
        dstData.Close()

        If iQueueStartHour <> -1 And iQueueStartMin <> -1 And iQueueEndHour <> -1 And iQueueEndMin <> -1 Then
            strSQL = "SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates WHERE PriorityID = " & intPriority.ToString & " AND QueueID = " & intQueueID.ToString
            dstData = db.ExecuteReader(CommandType.Text, strSQL)

            'LOAD FORM / CALL DUE DATES INTO VARIABLES
            '***************************************************************
            If dstData.Read = True Then
                If Not IsDBNull(dstData("NumMins")) Then
                    oActPriorityNumSeconds = dstData("NumMins")
                End If
                If Not IsDBNull(dstData("AbsoluteMins")) Then
                    bAbsoluteMins = dstData("AbsoluteMins")
                End If
            End If
            dstData.Close()

            'CALCULATE DUE DATE
            '***************************************************************
            If oActPriorityNumSeconds <> -1 Then
                'LOAD THE NUMBER OF SECONDS TO BE ADDED INTO VARIABLE
                '***************************************************************
                iNoOfSeconds = oActPriorityNumSeconds
                If bAbsoluteMins = False Then
                    ' Shift bounds become minutes past midnight. For a 08:30 to 17:00 shift, that
                    ' is 510 to 1020, giving 510 working minutes per day.
                    intStartDate = (iQueueStartHour * 60) + iQueueStartMin
                    intEndDate = (iQueueEndHour * 60) + iQueueEndMin

                    intNumMins = intEndDate - intStartDate
                    intActDayNum = Weekday(datCallDate, FirstDayOfWeek.Sunday)
                    intDayOfWeekNum = intActDayNum
                    If iNoOfSeconds > 0 Then
                        intEndTimeMins = 0
                        'CHECK IF THE CALL WAS LOGGED BETWEEN SHIFT END TIMES
                        '***************************************************************
                        If intActDayNum >= 2 And intActDayNum <= 6 Then
                            boolStartFound = False
                            ''get hour
                            intCurrentHour = Hour(datCallDate)
                            ''get minutes
                            intCurrentMin = Minute(datCallDate)
                            ''ConvertNumerical Time to Mins
                            intMins = 0
                            ' Splitting off twelve hours and adding 720 back gives the same total
                            ' as hour times 60. For example, 15:20 becomes 3 times 60, plus 720,
                            ' plus 20, which is 920.
                            If intCurrentHour > 12 Then
                                intCurrentHour = intCurrentHour - 12
                                intMins = 12 * 60
                            End If
                            intMins = intMins + (intCurrentHour * 60) + intCurrentMin
                            ' Minutes remaining today are counted only when the call falls inside
                            ' the shift. On a weekend, or outside the shift, intEndTimeMins stays
                            ' 0, so the whole allowance is carried to later days.
                            If intMins >= intStartDate And intMins < intEndDate Then
                                intEndTimeMins = intEndDate - intMins
                            End If
                        End If

                        ' Example with the 08:30 to 17:00 shift: a call on Tuesday at 10:00 (600)
                        ' with 120 minutes has 420 minutes left today. iRem is -300, so the call
                        ' is due today at 720, which is 12:00 PM.
                        iRem = iNoOfSeconds - intEndTimeMins

                        If iRem <= 0 Then
                            'CALCULATE DUE DATE FOR TODAY
                            '***************************************************************
                            intTmp_EndOfDay = intMins + iNoOfSeconds
                            strNextDateTime = Year(datCallDate) & "-" & Month(datCallDate).ToString("00") & "-" & Day(datCallDate).ToString("00") & " " & MinsToTime(intTmp_EndOfDay)
                        End If

                        ' Example: a call on Friday at 16:00 (960) needing 180 minutes has 60
                        ' left, so iRem is 120. The loop skips Saturday and Sunday, and on Monday
                        ' 120 - 510 is at or below 0, so it restores 120. The due time is 510 +
                        ' 120 = 630, Monday 10:30, three days after the call.
                        If iRem > 0 Then
                            'CALCULATE DUE DATE FOR ANOTHER DAY
                            '****************************************************************************************
                            bStartFound = False
                            intNoOfMins = 0
                            Do
                                intActDayNum = intActDayNum + 1
                                ' Counts calendar days moved, weekends included, so DateAdd below
                                ' lands on the correct date.
                                intNoOfMins = intNoOfMins + 1
                                If intActDayNum = 8 Then
                                    intActDayNum = 1
                                End If
                                If intActDayNum >= 2 And intActDayNum <= 6 Then
                                    iRem = iRem - intNumMins
                                    If iRem <= 0 Then
                                        iRem = iRem + intNumMins
                                        bStartFound = True
                                    End If
                                End If
                            Loop Until bStartFound = True
                            intTmp_EndOfDay = intStartDate + iRem
                            datNextDate = DateAdd("d", intNoOfMins, datCallDate)
                            strNextDateTime = Year(datNextDate) & "-" & Month(datNextDate).ToString("00") & "-" & Day(datNextDate).ToString("00") & " " & MinsToTime(intTmp_EndOfDay)
                        End If
                    End If
                Else
                    ' Absolute rules add calendar minutes regardless of shift hours.
                    datNextDate = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, iNoOfSeconds, datCallDate)

                    ' Keeps the time of day and steps forward one day at a time. Saturday 14:00
                    ' therefore becomes Monday 14:00.
                    If bOnlyWeekdays = True Then
                        bStartFound = False
                        Do
                            intActDayNum = Microsoft.VisualBasic.Weekday(datNextDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
                            If intActDayNum >= 2 And intActDayNum <= 6 Then
                                bStartFound = True
                            Else
                                datNextDate = DateAdd("d", 1, datNextDate)
                            End If
                        Loop Until bStartFound = True
                    End If
                    strNextDateTime = Format(datNextDate, "yyyy-MM-dd HH:mm:ss")
                End If
            End If
        End If
        dstData = Nothing
        db = Nothing

        ' The date-and-time string is parsed with the current culture. If nothing was built, or it
        ' doesn't parse, the start-of-call time is returned.
        If IsDate(strNextDateTime) Then
            datNextDate = CDate(strNextDateTime)
        End If

        Return datNextDate
    End Function

    ''' <summary>
    ''' Turns minutes past midnight into hh:mm:00 text. With intRegionID 0 or more it uses a 12-hour
    ''' clock: 630 gives 10:30:00 AM, 720 gives 12:00:00 PM and 780 gives 01:00:00 PM. With a
    ''' negative region, the hour stays 24-hour and no suffix follows the trailing space. Every call
    ''' writes a line to the debug log.
    ''' </summary>
    Public Function MinsToTime(intNumMins As Integer) As String
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Converting number of minutes past midnight to actual time")
        Dim tmp_strResult As String
        Dim tmp_strTime As String = ""
        Dim tmp_strTimeMeridiem As String = ""
        Dim tmp_intHr As Integer = 0
        Dim tmp_intMin As Integer = 0
        Dim tmp_intTotalMins As Integer = 0

        tmp_intHr = 0
        tmp_intMin = 0
        tmp_intTotalMins = 0
        ' Int takes the floor of the division, and the remainder gives the minutes. For example,
        ' 630 gives 10 and 30.
        tmp_intHr = CInt(Int(intNumMins / 60))
        tmp_intMin = intNumMins - (tmp_intHr * 60)
        If intRegionID >= 0 Then
            If tmp_intHr >= 12 Then
                tmp_strTimeMeridiem = "PM"
                If tmp_intHr > 12 Then
                    tmp_intHr = tmp_intHr - 12
                End If
            Else
                tmp_strTimeMeridiem = "AM"
            End If
        End If

        tmp_strTime = tmp_intHr.ToString("00") & ":" & tmp_intMin.ToString("00") & ":00 " & tmp_strTimeMeridiem
        tmp_strResult = tmp_strTime
        MinsToTime = tmp_strResult
    End Function

    ''' <summary>
    ''' Returns the status title, or an empty string when the ID has no row, the title is null, or
    ''' the query fails. Callers therefore get text without having to handle errors.
    ''' </summary>
    Public Function Get_CallStatus(intCallStatusID As Integer) As String
        Dim strResult As String
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase
        Dim Rst As System.Data.SqlClient.SqlDataReader
        strResult = String.Empty
        strSQL = "SELECT CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID = " & intCallStatusID.ToString
        Try
            db = New SqlDatabase(strConnect)
            Rst = db.ExecuteReader(CommandType.Text, strSQL)
            If Rst.Read = True Then
                If Not IsDBNull(Rst("CallStatusTitle")) Then
                    strResult = Rst("CallStatusTitle")
                End If
            End If
            Rst.Close()
            Rst = Nothing
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to determine Call Status: " & ex.Source & " - " & ex.Message)
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' Writes the current time into the column chosen by intServiceID on the single
    ''' tbl_ServiceState row with RecID 1. An unknown ID builds no SQL and returns 0. The return
    ''' value is the number of rows updated, and failures are logged rather than thrown. The date
    ''' literal uses the format set on DBTools in the constructor.
    ''' </summary>
    Public Function UpdateDTStamp(intServiceID As Integer) As Integer
        Dim intResult As Integer
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase
        intResult = 0
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)
        intResult = 0
        Try
            Select Case intServiceID
                Case 1 'Update MailIn DTStamp
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorMailIn = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 2 'Update MailOut DTStamp
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorMailOut = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 3 'Update Scheduler DTStamp
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorScheduler = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 4 'Update Replication DTStamp
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorReplication = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
            End Select
            If strSQL <> "" Then
                db = New SqlDatabase(strConnect)
                intResult = db.ExecuteNonQuery(CommandType.Text, strSQL)
                db = Nothing
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Date/Time Stamp Updated")
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp")
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns the template's task rows joined to their action templates, ordered by ActionTitle
    ''' and then InstanceID, which is the order Log_Call creates them in. On failure the DataSet has
    ''' no tables.
    ''' </summary>
    Public Function Get_CallTemplateTasks(intTemplateID As Integer) As Data.DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Tasks For The Call Template")
        Dim dstData As New Data.DataSet
        Dim db As SqlDatabase
        strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, " & _
                    "dbo.tbl_RecordTemplatesActions.InstanceID, dbo.tbl_RecordTemplatesActions.RelativeToID, " & _
                    "dbo.tbl_RecordTemplatesActions.RelativeToValue, " & _
                    "dbo.tbl_ActionTemplates.TemplateName, dbo.tbl_ActionTemplates.ActionTitle " & _
                    "FROM dbo.tbl_RecordTemplatesActions INNER JOIN dbo.tbl_ActionTemplates " & _
                    "ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID " & _
                    "WHERE dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & " " & _
                    "ORDER BY ActionTitle, InstanceID"
        Try
            db = New SqlDatabase(strConnect)
            dstData = db.ExecuteDataSet(CommandType.Text, strSQL)
            dstData.Tables(0).TableName = "ActionTemplates"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Call Template Tasks DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return dstData
    End Function

    ''' <summary>
    ''' Returns the template's form rows for record type 1, ordered by form name and then by
    ''' InstanceID descending. On failure the DataSet has no tables, which Log_Call checks.
    ''' </summary>
    Public Function Get_CallTemplateForms(intTemplateID As Integer) As Data.DataSet
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Forms For The Call Template")
        Dim dstData As New Data.DataSet
        Dim db As SqlDatabase

        strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, " & _
                    "dbo.tbl_RecordTemplatesForms.FormID, dbo.tbl_RecordTemplatesForms.InstanceID, " & _
                    "dbo.tbl_VFCTForms.FormName " & _
                    "FROM dbo.tbl_RecordTemplatesForms INNER JOIN dbo.tbl_VFCTForms " & _
                    "ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID " & _
                    "WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = 1 " & _
                    "And dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ") " & _
                    "ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"
        Try
            db = New SqlDatabase(strConnect)
            dstData = db.ExecuteDataSet(CommandType.Text, strSQL)
            dstData.Tables(0).TableName = "CallForms"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Call Template Forms DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return dstData
    End Function

    ''' <summary>
    ''' Reserves the next instance of the form and inserts it into both tbl_RecordForms and
    ''' tbl_VFCTFormStatus, using the forms DSN from the global settings rather than strConnect. The
    ''' record ID is stored as ResponseID in the status table. It returns True when the two inserts
    ''' together affect at least one row, and False after a logged failure.
    ''' </summary>
    Public Function AddFormToCall(intRecordID As Integer, intRecordTypeID As Integer, intFormID As Integer) As Boolean
        '-----------------------------------------------------------------------------------
        'Function to Insert a Form Instance into tbl_RecordForms and tbl_VFCTFormsStatus
        '-----------------------------------------------------------------------------------
        Dim tmp_blnResult As Boolean = False
        Try
            Dim tmp_intResult As Integer
            Dim tmp_intInstanceID As Integer
            Dim tmp_oForm As AlreRen.belroLor.Library.FormDetails
            Dim tmp_db As SqlDatabase
            tmp_intResult = 0
            tmp_intInstanceID = 0
            'Get NextInstanceID
            tmp_oForm = New AlreRen.belroLor.Library.FormDetails
            tmp_oForm.ConnectionString = oGlobalSettings.FCTDSN
            ' The instance number is fetched before either insert, so both rows share it.
            tmp_intInstanceID = tmp_oForm.GetNextInstanceID(intFormID)
            tmp_oForm = Nothing
            'Add the instance to the tbl_RecordForms Table
            strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) " & _
                     "VALUES (" & intRecordID.ToString & ", " & _
                             intRecordTypeID.ToString & ", " & _
                             intFormID.ToString & ", " & _
                             tmp_intInstanceID.ToString & ")"
            tmp_db = New SqlDatabase(oGlobalSettings.FCTDSN)
            tmp_intResult = tmp_db.ExecuteNonQuery(CommandType.Text, strSQL)
            'Add the instance to the tbl_VFCTFormStatus Table
            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) " & _
                     "VALUES (" & intFormID.ToString & ", " & _
                              intRecordID & ", " & _
                              "'" & DBTools.DBDateWriteFormat(Now) & "', " & _
                              "'" & DBTools.DBDateWriteFormat(Now) & "', " & _
                             tmp_intInstanceID.ToString & ")"
            tmp_intResult = tmp_intResult + tmp_db.ExecuteNonQuery(CommandType.Text, strSQL)
            If tmp_intResult > 0 Then
                tmp_blnResult = True
            Else
                tmp_blnResult = False
            End If
            tmp_db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Form to Call: " & ex.Source & " - " & ex.Message)
            tmp_blnResult = False
        End Try
        Return tmp_blnResult
    End Function

#End Region

#Region " Public Function Routines "

    ''' ********************************************************************************************
    ''' Change the application's culture
    ''' ********************************************************************************************
    Public Function ChangeCulture(ByVal strCulture As String) As Boolean
        '------------------------------------------------------------
        'SET CULTURE 
        '------------------------------------------------------------
        If strCulture <> "" Then
            ' Cleared before each attempt, so after a success the error text reflects only the
            ' latest call. An empty culture name leaves the thread culture and the previous error
            ' text untouched.
            strCultureError = ""
            Try
                ' Sets both the formatting culture and the UI culture of the calling thread only.
                ' Passing False to CultureInfo ignores any user overrides to that culture's
                ' settings. An unknown name throws, and the exception is captured as text.
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(strCulture, False)
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(strCulture, False)
            Catch ex As Exception
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace
            End Try
        End If
        ' Always returns True. A caller can detect a failure only through strCultureError.
        Return True
    End Function

#End Region

End Class
