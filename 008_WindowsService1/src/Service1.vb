' Runs as a Windows service that, on each timer tick, turns pending call records in a SQL Server
' database into outgoing mail and fax messages. The constructor reads the connection string from
' the registry, loads the shared global settings, rotates the debug log and applies the culture
' and database date format. OnStart copies the settings into fields and starts Timer1. Each tick
' calls Process, which reloads the watcher-action table, applies the license check, writes
' escalation, due-date and estimated-solution notifications as audit-log rows, and then has
' CheckCallAudit send every audit row flagged SendMail = 1 and clear its flag. The helpers share
' the strSQL field, the connection string and the debug log path, and the blnProcessing flag keeps
' a tick from starting Process while an earlier one is still running.
Imports System.IO
Imports AlreRen.belroLor.Library
Imports Microsoft.Win32
Imports WindowsService1.MailOutUtils
Imports System.Collections
Imports System.Data.SqlClient
Imports QuikSoft
Imports System.Configuration
Imports System.Threading
Imports System.Security.Principal
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Globalization

Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    '----------------------------------------------------------
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Shared, so one settings object serves the whole process; the constructor fills it through
    ''' LoadGlobalSettings, and OnStart, Process and the notification builders read from it
    ''' afterwards (for example SysLabels and the survey settings).
    ''' </summary>
    Private Shared oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Holds the "AuditLog" table that CheckCallAudit loads on each run. ReplaceAuditTags reads
    ''' this field by row index, so it only works after CheckCallAudit has filled it. The query
    ''' helpers below declare a local variable of the same name, which hides this field inside them.
    ''' </summary>
    Private objDataSet As DataSet = New DataSet
    ''' <summary>
    ''' Reused for each kind of watcher list in CheckCallAudit; it is cleared and then replaced by
    ''' the DataSet that the matching Get...Watchers helper returns.
    ''' </summary>
    Private objWDataSet As DataSet = New DataSet
    ''' <summary>
    ''' Comes from the DSN value under the service's registry key. When it is empty, Timer1_Elapsed
    ''' never calls Process, so the service runs but sends nothing.
    ''' </summary>
    Private strConnect As String = String.Empty

    Private intMailFormat As Integer = 0
    Private intSiteID As Integer = 0
    Private intRegionID As Integer = 0
    ''' <summary>
    ''' A numeric value below zero turns branding on; zero or above turns it off. A non-numeric
    ''' setting leaves this at 0 but keeps branding on.
    ''' </summary>
    Private intCodeBase As Integer = 0
    ''' <summary>
    ''' Holds the configured SMTP retry count plus one, and is passed unchanged to every
    ''' SendEmailObject call (SendFaxObject does not take it).
    ''' </summary>
    Private intNumSMTPRetries As Integer = 0
    Private strLoggingBCCAddress As String = String.Empty
    Private strErrorEmail As String = String.Empty
    ''' <summary>
    ''' Declared with upper bound 2, so the array has slots 0, 1 and 2. OnStart fills only slots 1
    ''' and 2, each defaulting to "localhost", and the whole array is handed to SendEmailObject.
    ''' </summary>
    Private strSMTPServers(2) As String
    Private intSMTPPort As Integer = 0
    Private intSMTPAuthenticationMode As Integer = 0
    Private strSMTPAccount As String = String.Empty
    Private strSMTPPassword As String = String.Empty
    Private strTempFolder As String = String.Empty
    Private blnOwnerIsCallWatcher As Boolean = False
    Private blnEmailResolveAndClose As Boolean = False
    Private blnNotifyOwnerOnEmailUpdateFromRequestor As Boolean
    ''' <summary>
    ''' Both escalation switches start from the global settings in OnStart, but Process sets them to
    ''' False when the license lacks module 7. OnStart does not run again, so once switched off they
    ''' stay off until the service restarts.
    ''' </summary>
    Private blnCallEscalation As Boolean = False
    Private blnCallActionEscalation As Boolean = False
    Private blnExtendedLogging As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard for Timer1_Elapsed. System.Timers.Timer raises Elapsed on pool threads, so
    ''' a tick can arrive while Process is still running; while this is True such ticks do nothing.
    ''' </summary>
    Private blnProcessing As Boolean = False
    ''' <summary>
    ''' When True, every send passes strSMTPLogFileName so the mail helper can write its SMTP log
    ''' there.
    ''' </summary>
    Private blnSMTPLog As Boolean = False
    ''' <summary>
    ''' When True, Branding appends a footer to the HTML body of owner, requestor, due-date and
    ''' special-feature messages; watcher and fax messages never get it.
    ''' </summary>
    Private blnBranding As Boolean = False

    'proxy and sys service settings
    Private strProxyURL As String = String.Empty
    Private strProxyPort As String = String.Empty
    Private strProxyUserName As String = String.Empty
    Private strProxyPassword As String = String.Empty
    Private strProxyDomain As String = String.Empty
    Private strSysServiceURL As String = String.Empty
    Private strSysServiceUserName As String = String.Empty
    Private strSysServicePassword As String = String.Empty
    Private strSysServiceDomain As String = String.Empty
    Private intSysServiceTimeout As Integer = 0

    ''' <summary>
    ''' Read from the app config in the constructor, with a fixed default path under
    ''' HKEY_LOCAL_MACHINE when the setting is blank.
    ''' </summary>
    Private strRegistryKeyName As String = String.Empty

    Private strCulture As String = String.Empty
    ''' <summary>
    ''' ChangeCulture fills this with the exception details when a culture name cannot be applied;
    ''' the constructor writes it to the log once at startup.
    ''' </summary>
    Private strCultureError As String = String.Empty
    ''' <summary>
    ''' Defaults to "yyyy/MM/dd HH:mm:ss" when the config entry is missing or blank, and is copied
    ''' into DBTools.DBDateFormat.
    ''' </summary>
    Private strAppDBDateFormat As String = String.Empty

    ''' <summary>
    ''' Sits in the temp folder as BelroLorMailOutLog.txt; the constructor moves any existing file
    ''' to a .bak copy before a new log is created.
    ''' </summary>
    Private strDebugLogFileName As String = String.Empty
    ''' <summary>
    ''' Stays empty unless the SMTPLog global setting is True.
    ''' </summary>
    Private strSMTPLogFileName As String = String.Empty

    ''' <summary>
    ''' The fax settings come from the app config, not from the global settings, and are sent
    ''' through their own SMTP server, port and account.
    ''' </summary>
    Private strFaxSMTPServer As String = String.Empty
    Private intFaxSMTPPort As Integer = 0
    Private strFaxSMTPAccount As String = String.Empty
    Private strFaxSMTPPassword As String = String.Empty
    Private strFaxAddressPrefix As String = String.Empty
    Private strFaxAddressSuffix As String = String.Empty
    Private strFaxSMTPFrom As String = String.Empty
    Private intFaxSMTPAuthentication As Integer = 0
    ''' <summary>
    ''' 0 adds the fax body as HTML and 1 adds it as plain text.
    ''' </summary>
    Private intFaxFormat As Integer = 0
    ''' <summary>
    ''' 0, 1 and 2 select 8-bit, quoted-printable and Base64 for the first body part; other values
    ''' leave the library's default encoding.
    ''' </summary>
    Private intFaxEncoding As Integer = 0
    ''' <summary>
    ''' When 1, the fax notes are wrapped in a minimal html/head/title skeleton before sending.
    ''' </summary>
    Private intFaxCodeBase As Integer = 0
    ''' <summary>
    ''' When True, the fax HTML is written to a temp file and attached as "Fax.htm" instead of being
    ''' sent as the message body.
    ''' </summary>
    Private blnFaxSendAsAttachment As Boolean = False

    ''' <summary>
    ''' Maps an action ID, stored as a string, to its Watchers column value. Process clears and
    ''' refills it on every tick, and CheckCallAudit notifies queue, group and call watchers only
    ''' for actions whose value is numeric and equals 1.
    ''' </summary>
    Private hshWatcherActions As New Hashtable

    ''' <summary>
    ''' Passed to Logging.Check_LogFile on every tick; it becomes 4096 when the setting is
    ''' non-numeric, zero or negative.
    ''' </summary>
    Private intMaxFileSize As Integer = 0

    ''' <summary>
    ''' Selects the owner-mail recipients in CheckCallAudit: 1 uses the call's Email, 2 its ReqEmail
    ''' and 3 both. Values whose absolute value exceeds 3 are reset to 1, but 0 and -1 to -3 are
    ''' kept, and then no Select Case branch matches, so owner mails are skipped.
    ''' </summary>
    Private intEmailRequestors As Integer = 0

    Private oUtils1 As New utils1
    ''' <summary>
    ''' One instance serves every send, so its SendMailErrorMessage is read straight after a failed
    ''' send, before the next send can overwrite it.
    ''' </summary>
    Private oMailOutUtils As New MailOutUtils


    '----------------------------------------------------------
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' AppSettingsReader.GetValue throws when a key is missing, which is why the optional keys
        ' below are read inside Try blocks.
        Dim config As New AppSettingsReader
        strRegistryKeyName = CStr(config.GetValue("RegistryKeyName", GetType(System.String)))
        If strRegistryKeyName.Trim = "" Then
            strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        End If
        ' CreateSubKey opens the key, or creates it when it is missing. A missing DSN value leaves
        ' strConnect comparing equal to an empty string, so the timer handler never calls Process.
        Using oRegKey As RegistryKey = Registry.LocalMachine.CreateSubKey(strRegistryKeyName)
            strConnect = CStr(oRegKey.GetValue("DSN"))
        End Using

        ' The connection string has to be set before LoadGlobalSettings, and the settings have to
        ' be loaded before TempFolder is read on the next lines.
        oGlobalSettings.ConnectionString = strConnect
        oGlobalSettings.LoadGlobalSettings()

        strTempFolder = oGlobalSettings.TempFolder
        ' Ensures a trailing backslash so file names can be appended directly; for example
        ' "C:\Temp" becomes "C:\Temp\". The folder is created here only when the backslash had to
        ' be added. An empty setting leaves the log path relative to the process's current
        ' directory.
        If Len(strTempFolder) <> 0 Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
                Directory.CreateDirectory(strTempFolder)
            End If
        End If

        'check if debug file exists
        strDebugLogFileName = strTempFolder & "BelroLorMailOutLog.txt"
        ' Keeps exactly one previous log: an old .bak is deleted first because File.Move fails if
        ' the target exists. Left(..., Len - 4) strips ".txt", so BelroLorMailOutLog.txt becomes
        ' BelroLorMailOutLog.bak.
        If File.Exists(strDebugLogFileName) Then
            'search for back up file
            If File.Exists(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak") Then
                File.Delete(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
            End If
            File.Move(strDebugLogFileName, Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
        End If

        '------------------------------------------------
        'Set Culture
        '------------------------------------------------
        strCulture = ""
        ' A missing Culture key throws inside GetValue and ends up as an empty string, which
        ' ChangeCulture treats as "keep the current culture".
        Try
            strCulture = CStr(config.GetValue("Culture", GetType(System.String))).Trim
        Catch ex As Exception
            strCulture = ""
        End Try

        ' Applies the culture to the constructor's thread only; Timer1_Elapsed applies it again on
        ' each tick because Elapsed runs on other threads.
        Call ChangeCulture(strCulture)

        strAppDBDateFormat = ""
        Try
            ' A missing or blank DBDateFormat falls back to the fixed year-first format on the
            ' next lines.
            strAppDBDateFormat = CStr(config.GetValue("DBDateFormat", GetType(System.String))).Trim
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try
        If strAppDBDateFormat = "" Then
            strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        End If
        ' Stored in DBTools before the first UpdateDTStamp call, which formats its timestamp
        ' through DBTools.DBDateWriteFormat.
        DBTools.DBDateFormat = strAppDBDateFormat

        blnExtendedLogging = False
        'Extended Logging Setting
        Try
            ' Only a numeric value of exactly 1 turns extended logging on; text such as "true" or
            ' a missing key leaves it off.
            If IsNumeric(config.GetValue("ExtendedLogging", GetType(System.String))) Then
                If CInt(config.GetValue("ExtendedLogging", GetType(System.String))) = 1 Then
                    blnExtendedLogging = True
                End If
            End If
        Catch ex As Exception
            blnExtendedLogging = False
        End Try

        config = Nothing

        '========================================================================
        'Create Log File
        '========================================================================
        Logging.CreateLogFile(strDebugLogFileName)
        ' The mail helper is given the same log path, so its messages share the service's debug
        ' log.
        oMailOutUtils.LogFile = strDebugLogFileName
        ' Version comes from the executing assembly's version number, so each start is stamped
        ' with the build that ran.
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLor" & "MailOut Version " & Version & " Starting ----")
        ' strCultureError is empty when the culture was applied or none was configured, so the
        ' line then ends after "Setting Culture".
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)
    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        ' More than one service can be hosted in the same process by adding instances to this
        ' array.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' ServiceBase.Run hands the instances to the service control manager and blocks until they
        ' stop.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.   
    ' Do not modify it using the code editor.
    Friend WithEvents Timer1 As System.Timers.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 60000
        '
        'Service1
        '
        Me.ServiceName = "BelroLorMailOut"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

#Region "Property Functions"

    Public ReadOnly Property AsmName() As String
        Get
            ' Short assembly name, without version or culture.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
        End Get
    End Property

    Public ReadOnly Property AsmFQName() As String
        Get
            ' Full display name including version, culture and public key token.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            ' The location the assembly was loaded from, as a URI string.
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get

            ' This property and the other attribute readers below take r(0) directly, so if the
            ' assembly has no such attribute r is empty and indexing it throws.
            Dim t As Type = GetType(System.Reflection.AssemblyCopyrightAttribute)
            Dim aExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim r() As Object = aExecutingAssembly.GetCustomAttributes(t, False)
            Dim aCopyright As System.Reflection.AssemblyCopyrightAttribute = CType(r(0), System.Reflection.AssemblyCopyrightAttribute)
            Return aCopyright.Copyright

        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim t As Type = GetType(System.Reflection.AssemblyCompanyAttribute)
            Dim aExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim r() As Object = aExecutingAssembly.GetCustomAttributes(t, False)
            Dim aCompany As System.Reflection.AssemblyCompanyAttribute = CType(r(0), System.Reflection.AssemblyCompanyAttribute)
            Return aCompany.Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim t As Type = GetType(System.Reflection.AssemblyDescriptionAttribute)
            Dim aExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim r() As Object = aExecutingAssembly.GetCustomAttributes(t, False)
            Dim aDescription As System.Reflection.AssemblyDescriptionAttribute = CType(r(0), System.Reflection.AssemblyDescriptionAttribute)
            Return aDescription.Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim t As Type = GetType(System.Reflection.AssemblyProductAttribute)
            Dim aExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim r() As Object = aExecutingAssembly.GetCustomAttributes(t, False)
            Dim aProduct As System.Reflection.AssemblyProductAttribute = CType(r(0), System.Reflection.AssemblyProductAttribute)
            Return aProduct.Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim t As Type = GetType(System.Reflection.AssemblyTitleAttribute)
            Dim aExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim r() As Object = aExecutingAssembly.GetCustomAttributes(t, False)
            Dim aTitle As System.Reflection.AssemblyTitleAttribute = CType(r(0), System.Reflection.AssemblyTitleAttribute)
            Return aTitle.Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            ' Used in the startup log line written by the constructor.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Copies the global settings into fields with defaults and ranges applied, reads the fax
    ''' settings from the app config, then sets the timer interval and enables it. It runs after the
    ''' constructor, so oGlobalSettings is already loaded.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.

        Dim config As AppSettingsReader

        ' The refresh setting is in seconds with a floor of 5. For example 2 becomes 5 and then
        ' 5000 ms; a non-numeric value becomes 60 and then 60000 ms.
        Dim intTimerInterval As Integer = 0
        intTimerInterval = 0
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            intTimerInterval = oGlobalSettings.ServiceRefresh
        Else
            intTimerInterval = 60
        End If

        If intTimerInterval < 5 Then
            intTimerInterval = 5
        End If

        intTimerInterval = intTimerInterval * 1000

        If IsNumeric(oGlobalSettings.MailFormat) Then
            intMailFormat = oGlobalSettings.MailFormat
        Else
            intMailFormat = 0
        End If

        ' Site ID defaults to 1. It filters every call query and is the exponent of the
        ' SysReplication value that the Update functions write.
        If IsNumeric(oGlobalSettings.SiteID) Then
            intSiteID = oGlobalSettings.SiteID
        Else
            intSiteID = 1
        End If

        ' The region ID is passed to every ParseMailText and ParseActionMailText call.
        If IsNumeric(oGlobalSettings.Region) Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        ' Branding starts on and is switched off only by a numeric CodeBase of 0 or more. Example:
        ' CodeBase -1 keeps branding on, CodeBase 0 turns it off, and a non-numeric CodeBase keeps
        ' it on.
        blnBranding = True
        If IsNumeric(oGlobalSettings.CodeBase) Then
            intCodeBase = oGlobalSettings.CodeBase
            If intCodeBase >= 0 Then
                blnBranding = False
            End If
        Else
            intCodeBase = 0
        End If

        ' The logging BCC address is added to every outgoing mail and watcher mail through
        ' AddRecipients, except faxes.
        strLoggingBCCAddress = oGlobalSettings.BccAddress
        strErrorEmail = oGlobalSettings.ErrorEmail
        ' Slots 1 and 2 hold the primary and second SMTP server, each replaced by "localhost" when
        ' blank.
        strSMTPServers(1) = oGlobalSettings.SMTPServer
        If strSMTPServers(1) = "" Then
            strSMTPServers(1) = "localhost"
        End If
        strSMTPServers(2) = oGlobalSettings.SMTPServer2
        If strSMTPServers(2) = "" Then
            strSMTPServers(2) = "localhost"
        End If

        ' Port 25 unless a numeric port is configured.
        intSMTPPort = 25
        If IsNumeric(oGlobalSettings.SMTPPort) Then
            intSMTPPort = oGlobalSettings.SMTPPort
        End If

        ' Worked values: 3 retries becomes 4, while 0, a negative number or a non-numeric value
        ' becomes 1.
        intNumSMTPRetries = 0
        If IsNumeric(oGlobalSettings.SMTPRetries) Then
            intNumSMTPRetries = oGlobalSettings.SMTPRetries
        End If
        If intNumSMTPRetries <= 0 Then
            intNumSMTPRetries = 1
        Else
            intNumSMTPRetries = intNumSMTPRetries + 1
        End If

        If IsNumeric(oGlobalSettings.SMTPAuthentication) Then
            intSMTPAuthenticationMode = oGlobalSettings.SMTPAuthentication
        Else
            intSMTPAuthenticationMode = 0
        End If

        strSMTPAccount = oGlobalSettings.SMTPAccount
        strSMTPPassword = oGlobalSettings.SMTPPassword

        ' The four boolean settings below are copied only when they are exactly True; anything
        ' else leaves the field False.
        blnOwnerIsCallWatcher = False
        If oGlobalSettings.OwnerIsCallWatcher = True Then
            blnOwnerIsCallWatcher = True
        End If

        blnNotifyOwnerOnEmailUpdateFromRequestor = False
        If oGlobalSettings.NotifyOwnerOnEmailUpdateFromRequestor = True Then
            blnNotifyOwnerOnEmailUpdateFromRequestor = True
        End If

        blnEmailResolveAndClose = False
        If oGlobalSettings.EmailResolveAndClose = True Then
            blnEmailResolveAndClose = True
        End If

        blnCallEscalation = False
        If oGlobalSettings.CallEscalation = True Then
            blnCallEscalation = True
        End If

        blnCallActionEscalation = False
        If oGlobalSettings.TaskEscalation = True Then
            blnCallActionEscalation = True
        End If

        ' Example: a setting of 5 has absolute value above 3 and becomes 1; a non-numeric setting
        ' also stays 1.
        intEmailRequestors = 1
        If IsNumeric(oGlobalSettings.EmailRequestors) Then
            intEmailRequestors = oGlobalSettings.EmailRequestors
            If Math.Abs(intEmailRequestors) > 3 Then
                intEmailRequestors = 1
            End If
        End If

        ' Re-reads the temp folder with the same trailing-backslash rule as the constructor but
        ' does not create it; the per-message attachment and fax folders are created beneath it.
        strTempFolder = oGlobalSettings.TempFolder
        If strTempFolder <> "" Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
        End If

        ' Example: 0 or -10 both become 4096; 8000 is kept.
        If IsNumeric(oGlobalSettings.MaxLogFileSize) Then
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If


        'check if smtp debug file exists
        strSMTPLogFileName = ""
        blnSMTPLog = False
        ' The SMTP log sits beside the debug log and is used only while SMTPLog is True.
        If oGlobalSettings.SMTPLog = True Then
            blnSMTPLog = True
            strSMTPLogFileName = strTempFolder & "BelroLorMailOutSMTPLog.txt"
        End If

        'proxy and sys service settings
        strProxyURL = oGlobalSettings.ProxyURL
        strProxyPort = oGlobalSettings.ProxyPort
        strProxyUserName = oGlobalSettings.ProxyUsername
        strProxyPassword = oGlobalSettings.ProxyPassword
        strProxyDomain = oGlobalSettings.ProxyDomain
        strSysServiceURL = oGlobalSettings.SysServiceURL
        strSysServiceUserName = oGlobalSettings.SysServiceUserName
        strSysServicePassword = oGlobalSettings.SysServicePassword
        strSysServiceDomain = oGlobalSettings.SysServiceDomain
        ' A non-numeric timeout falls back to 5000.
        If IsNumeric(oGlobalSettings.SysServiceTimeout) Then
            intSysServiceTimeout = oGlobalSettings.SysServiceTimeout
        Else
            intSysServiceTimeout = 5000
        End If

        'Fax Values
        config = New AppSettingsReader
        ' All fax keys are read in one Try, so the first missing key throws and leaves that key
        ' and every later fax field at its initial value. For example, a missing FaxSMTPAccount
        ' key leaves the port at 0 and the prefix and suffix empty.
        Try
            strFaxSMTPServer = CStr(config.GetValue("FaxSMTPServer", GetType(System.String)))
            strFaxSMTPAccount = CStr(config.GetValue("FaxSMTPAccount", GetType(System.String)))
            strFaxSMTPPassword = CStr(config.GetValue("FaxSMTPPassword", GetType(System.String)))
            ' Each numeric fax value is reset to its default before the read, so a non-numeric
            ' entry keeps the default instead of failing.
            intFaxSMTPPort = 25
            If IsNumeric(config.GetValue("FaxSMTPPort", GetType(System.String))) Then
                intFaxSMTPPort = CInt(config.GetValue("FaxSMTPPort", GetType(System.String)))
            End If
            intFaxCodeBase = 0
            If IsNumeric(config.GetValue("FaxCodeBase", GetType(System.String))) Then
                intFaxCodeBase = CInt(config.GetValue("FaxCodeBase", GetType(System.String)))
            End If
            intFaxSMTPAuthentication = 0
            If IsNumeric(config.GetValue("FaxSMTPAuthentication", GetType(System.String))) Then
                intFaxSMTPAuthentication = CInt(config.GetValue("FaxSMTPAuthentication", GetType(System.String)))
            End If
            intFaxFormat = 0
            If IsNumeric(config.GetValue("FaxFormat", GetType(System.String))) Then
                intFaxFormat = CInt(config.GetValue("FaxFormat", GetType(System.String)))
            End If
            intFaxEncoding = 0
            If IsNumeric(config.GetValue("FaxEncoding", GetType(System.String))) Then
                intFaxEncoding = CInt(config.GetValue("FaxEncoding", GetType(System.String)))
            End If
            strFaxAddressPrefix = CStr(config.GetValue("FaxAddressPrefix", GetType(System.String)))
            strFaxAddressSuffix = CStr(config.GetValue("FaxAddressSuffix", GetType(System.String)))
            strFaxSMTPFrom = CStr(config.GetValue("FaxSMTPFrom", GetType(System.String)))
            blnFaxSendAsAttachment = False
            ' Only a numeric 1 turns attachment mode on.
            If IsNumeric(config.GetValue("FaxSendAsAttachment", GetType(System.String))) Then
                If CInt(config.GetValue("FaxSendAsAttachment", GetType(System.String))) = 1 Then
                    blnFaxSendAsAttachment = True
                End If
            End If
        Catch ex As Exception
            ' The error is logged and startup continues, so mail processing still runs with
            ' whatever fax values were read.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Fax Settings Error: " & ex.Source & " - " & ex.Message)
        End Try
        config = Nothing

        If blnBranding Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Branding Enabled")
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Branding Disabled")
        End If
        ' Cleared before the timer is enabled so the first tick is not skipped; the interval set
        ' here replaces the 60000 ms set by InitializeComponent.
        blnProcessing = False
        Timer1.Interval = intTimerInterval
        Timer1.Enabled = True

    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Timer1.Enabled = False
        ' Disabling the timer stops new ticks only; a Process run already in progress on another
        ' thread continues to its end.
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLor" & "MailOut Stopping ----")
    End Sub

    ''' <summary>
    ''' Runs Process once per tick when a connection string exists and no earlier run is active. Any
    ''' exception escaping Process stops the timer, is logged with its stack trace, and the service
    ''' then looks itself up among the installed services and stops itself.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Elapsed handlers run on thread-pool threads that do not carry the culture set in the
        ' constructor, so the culture is applied on every tick before any dates or numbers are
        ' formatted.
        Call ChangeCulture(strCulture)

        Try
            If strConnect <> "" And Not blnProcessing Then
                blnProcessing = True
                Call Process()
                blnProcessing = False
            End If

        Catch ex As Exception
            ' Disabling the timer first keeps further ticks from running while the service is
            ' being stopped.
            Timer1.Enabled = False
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbCrLf & ex.StackTrace)

            Try
                Dim scServices() As ServiceProcess.ServiceController
                Dim intCount As Integer

                ' Finds this service by comparing each installed service's display name with
                ' ServiceName, ignoring case, and asks it to stop; any failure while stopping is
                ' swallowed by the empty Catch.
                scServices = ServiceProcess.ServiceController.GetServices()
                intCount = 0
                For intCount = 0 To scServices.Length - 1
                    If scServices(intCount).DisplayName.ToUpper = ServiceName.ToUpper Then
                        scServices(intCount).Stop()
                    End If
                Next
                scServices = Nothing
            Catch service_ex As Exception

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' One pass of the service: trim the log, reload watcher actions, apply the license to the
    ''' escalation switches, create notification audit entries, send all pending audit mail, then
    ''' stamp the service time. The steps are not wrapped individually, so an exception from any of
    ''' them skips the rest and reaches Timer1_Elapsed.
    ''' </summary>
    Public Sub Process()
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
        ' Called with the size limit from OnStart on every tick, before any new lines are written
        ' for this pass.
        Call Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)

        'Check if a new call watcher action
        hshWatcherActions.Clear()
        ' The table is cleared first because Hashtable.Add throws on a key that already exists,
        ' and it is refilled on every pass so changes to the Watchers column take effect without a
        ' restart.
        Load_WatcherActions()

        'check if any calls require escalation notifications:
        Try
            ' When GetLicenseKey returns False, or the check throws, the escalation switches are
            ' left as they are; only a license without module 7 turns them off.
            Dim clsAppLicense As New ApplicationLicense
            clsAppLicense.ConnectionString = strConnect

            If clsAppLicense.GetLicenseKey() Then
                If clsAppLicense.CheckModule(7) = False Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> License Check - System Escalations Disabled")
                    blnCallEscalation = False
                    blnCallActionEscalation = False
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> License Check - System Escalations Enabled Subject To Global Settings")
                End If
            End If
            clsAppLicense = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Check Application License: " & ex.Source & " " & ex.Message)
        End Try

        ' Escalations run before CheckCallAudit, so any audit rows they write with the send flag
        ' set are picked up and mailed in this same pass.
        If blnCallEscalation Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Escalation Alerts - Enabled")
            Call CheckCallForEscalation()
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Escalation Alerts - Disabled")
        End If

        'check if any call actions require escalation notifications:
        If blnCallActionEscalation Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Call Actions for Escalation Alerts - Enabled")
            Call CheckCallActionsForEscalation()
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Call Actions for Escalation Alerts - Disabled")
        End If

        'check calls for due dates and est sol dates
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Due Date / Est Sol Date Alerts")
        ' Due-date and estimated-solution checks run on every pass; they depend on no global
        ' switch.
        Call CheckCalls()

        'check call audit
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Call Audit Log")
        ' Runs last so that rows written by the checks above are included in its SendMail = 1
        ' query.
        Call CheckCallAudit()

        ' Service ID 2 selects the BelroLorMailOut column of tbl_ServiceState. It is only reached
        ' when no step above threw.
        Call UpdateDTStamp(2)
        If blnExtendedLogging Then
            ' GetProcessesByName matches executable names, so stats are logged only when a process
            ' with the same name as ServiceName is running.
            Call ShowProcessStats(Me.ServiceName)
        End If
    End Sub

    '---------------------------------------------------------------------------------
    Public Sub CheckCallForEscalation()

        ' For each active queue, walks its escalation levels and finds open calls whose due date
        ' falls within the level's alert time and whose trigger for that level is not yet set. For
        ' each match it marks the trigger and writes an audit entry (action 29) with the parsed
        ' subject and body, which CheckCallAudit later mails.
        Dim intCount As Integer = 0
        Dim intNumQueues As Integer = 0
        Dim intNumCalls As Integer = 0
        Dim intNumEscalationLevels As Integer = 0
        Dim intCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intEscalationLevel As Integer = 0
        Dim intMinutes As Integer = 0
        Dim intRetVal As Integer = 0
        Dim intActionType As Integer
        Dim intVerbose As Integer = 0

        Dim datQueueDataSet As New DataSet
        Dim datEscalationDataSet As New DataSet
        Dim datCallDataSet As New DataSet

        Dim objActionDetails As ActionDetails

        Dim strVal As String
        Dim strEmailTo As String = String.Empty
        Dim strEmailCC As String = String.Empty
        Dim strESubject As String = String.Empty
        Dim strEMessage As String = String.Empty
        Dim strActionType As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strBodyText As String = String.Empty

        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        Dim objMailUtil As New AlreRen.belroLor.Library.MailUtil
        Dim blnOK As Boolean
        objActionDetails = New ActionDetails

        intCount = 0
        intQueueID = 0
        intCallID = 0
        intEscalationLevel = 0
        intMinutes = 0
        strEmailTo = String.Empty
        intActionType = 0
        strActionType = String.Empty
        strSubject = String.Empty

        blnOK = False

        objCallDetails.ConnectionString = strConnect
        objMailUtil.ConnectionString = strConnect
        objActionDetails.ConnectionString = strConnect

        'Get a List of Queues
        datQueueDataSet = GetSystemQueues()
        ' If GetSystemQueues failed it returns a DataSet with no "SysQueues" table, so this line
        ' throws and the exception reaches Timer1_Elapsed.
        intNumQueues = datQueueDataSet.Tables("SysQueues").Rows.Count

        For intCount = 0 To intNumQueues - 1
            intQueueID = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"))
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress")) Then
                strVal = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress"))
            Else
                strVal = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress")) Then
                strEmailCC = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress"))
            Else
                strEmailCC = ""
            End If
            ' The queue's escalation subject and message are templates; ParseMailText fills them
            ' per call, and the [ESCALATIONLEVEL] token is replaced further down.
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESubject")) Then
                strESubject = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESubject"))
            Else
                strESubject = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("EMessage")) Then
                strEMessage = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("EMessage"))
            Else
                strEMessage = ""
            End If

            datEscalationDataSet.Clear()
            ' Replaces the previous queue's escalation list; levels arrive ordered by
            ' EscalationLevel.
            datEscalationDataSet = GetQueueEscalations(intQueueID)
            ' The Try is per queue, so an error on one level skips that queue's remaining levels
            ' and the loop moves on to the next queue.
            Try
                For intNumEscalationLevels = 0 To datEscalationDataSet.Tables("QueueEscalations").Rows.Count - 1
                    blnOK = True
                    ' A level is used only when it lies between 1 and 10 and has both an alert
                    ' time and recipients. The number is pasted into the Trigger column name, so
                    ' level 0 or 11 is skipped rather than queried.
                    If Not IsDBNull(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("EscalationLevel")) Then
                        intEscalationLevel = CInt(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("EscalationLevel"))
                        If intEscalationLevel < 1 Or intEscalationLevel > 10 Then
                            blnOK = False
                        End If
                    Else
                        blnOK = False
                    End If
                    If Not IsDBNull(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("AlertTime")) Then
                        intMinutes = CInt(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("AlertTime"))
                    Else
                        blnOK = False
                    End If
                    If Not IsDBNull(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("Recipients")) Then
                        strEmailTo = CStr(datEscalationDataSet.Tables("QueueEscalations").Rows(intNumEscalationLevels).Item("Recipients"))
                    Else
                        blnOK = False
                    End If

                    If blnOK Then
                        datCallDataSet.Clear()

                        ' Selects open calls (status 1, 2, 4 or 7) in this queue and site whose
                        ' minutes until the due date are below the alert time. Example: AlertTime
                        ' 60 and a call due in 45 minutes gives 45 < 60, so it is selected; a call
                        ' 30 minutes overdue gives -30 and is selected too. The left join keeps
                        ' calls that have no escalation row yet, whose trigger column reads as
                        ' NULL.
                        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.DueDate " & _
                                "FROM tbl_Calls LEFT OUTER JOIN tbl_CallEscalations ON tbl_Calls.CallID = tbl_CallEscalations.CallID " & _
                                "WHERE (tbl_Calls.QueueID = " & intQueueID.ToString & ") AND " & _
                                "(tbl_Calls.SiteID = " & intSiteID.ToString & ") AND " & _
                                "(tbl_Calls.CallStatusID = 1 OR tbl_Calls.CallStatusID = 2 Or tbl_Calls.CallStatusID = 4 Or tbl_Calls.CallStatusID = 7) AND " & _
                                "(DATEDIFF([Minute], '" & Format(CDate(Now), "yyyy-MM-dd HH:mm:ss") & "', tbl_Calls.DueDate) < " & intMinutes.ToString & ") AND " & _
                                "(tbl_CallEscalations.Trigger" & intEscalationLevel.ToString & " = 0 OR tbl_CallEscalations.Trigger" & intEscalationLevel.ToString & " IS NULL)"

                        ' A new SqlDatabase is created for each level's query, and the reference
                        ' is dropped after that level's calls are processed.
                        Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                        datCallDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
                        datCallDataSet.Tables(0).TableName = "Calls"
                        intNumCalls = datCallDataSet.Tables("Calls").Rows.Count

                        For intRetVal = 0 To intNumCalls - 1
                            intCallID = CInt(datCallDataSet.Tables("Calls").Rows(intRetVal).Item("CallID"))

                            objCallDetails.CallID = intCallID
                            objCallDetails.GetCallDetails()

                            strSubject = ""
                            strBodyText = ""
                            ' When MailUtil cannot load the call, subject and body stay empty, and
                            ' the audit entry is still written with empty text.
                            If objMailUtil.GetCallDetails(intCallID) Then
                                strSubject = objMailUtil.ParseMailText(strESubject, intRegionID)
                                strBodyText = objMailUtil.ParseMailText(strEMessage, intRegionID)
                            End If

                            ' The token match ignores case. For example "Level [EscalationLevel]
                            ' alert" becomes "Level 3 alert" at level 3.
                            strSubject = Replace(strSubject, "[ESCALATIONLEVEL]", intEscalationLevel.ToString, 1, -1, CompareMethod.Text)
                            strBodyText = Replace(strBodyText, "[ESCALATIONLEVEL]", intEscalationLevel.ToString, 1, -1, CompareMethod.Text)
                            ' Marks the level's trigger before writing the audit entry. The
                            ' returned Boolean is ignored, so the entry is written even if the
                            ' update failed.
                            UpdateCallEscalationStatus(intCallID, intEscalationLevel)
                            ' Action type 29 is one of the IDs that CheckCallAudit handles in its
                            ' branch that addresses the mail from the audit row's MailTo column.
                            intActionType = 29
                            strActionType = oGlobalSettings.SysLabels("SysLabel1") & " escalation notification - level " & intEscalationLevel.ToString
                            intVerbose = 1
                            ' The escalation recipients from the level row go in the position of
                            ' the To address, with the parsed subject and body behind them.
                            objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, intVerbose, strActionType, "", strEmailTo, "", "", strSubject, strBodyText, "", 0, 0, 1, 1)

                        Next
                        db = Nothing
                    End If
                Next
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Escalation Notification: " & ex.Source & " - " & ex.Message)
            End Try
        Next

        datCallDataSet = Nothing

        datEscalationDataSet = Nothing

        datQueueDataSet = Nothing

    End Sub

    '=================================================================================
    Public Sub CheckCallActionsForEscalation()

        ' For each active queue and for escalation levels 1 to 5, finds actions on the queue's
        ' calls whose trigger time for that level has passed and whose trigger status is not yet
        ' set. Each match is marked and logged as an audit entry (action 75) built from the
        ' queue's action-escalation templates.
        Dim intCount As Integer = 0
        Dim intNumQueues As Integer = 0
        Dim intNumActions As Integer = 0
        Dim intCallActionID As Integer = 0
        Dim intCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intEscalationLevel As Integer = 0
        Dim intActionType As Integer
        Dim intVerbose As Integer = 0

        Dim intRetVal As Integer = 0

        Dim datQueueDataSet As New DataSet
        Dim datCallActionDataSet As New DataSet

        Dim objActionDetails As ActionDetails

        Dim strVal As String
        Dim strEmailTo As String = String.Empty
        Dim strEmailCC As String = String.Empty
        Dim strESubject As String = String.Empty
        Dim strEMessage As String = String.Empty
        Dim strActionType As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strBodyText As String = String.Empty

        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        Dim objActionDetailsDetail As New AlreRen.belroLor.Library.CallActionDetails
        Dim objMailUtil As New AlreRen.belroLor.Library.MailUtil
        Dim blnOK As Boolean


        objActionDetails = New ActionDetails

        intCount = 0
        intQueueID = 0
        intCallID = 0
        intCallActionID = 0
        intEscalationLevel = 0

        strEmailTo = String.Empty
        intActionType = 0
        strActionType = String.Empty
        strSubject = String.Empty

        blnOK = False

        objCallDetails.ConnectionString = strConnect
        objActionDetailsDetail.ConnectionString = strConnect
        objMailUtil.ConnectionString = strConnect
        objActionDetails.ConnectionString = strConnect

        'Get a List of Queues
        datQueueDataSet = GetSystemQueues()
        intNumQueues = datQueueDataSet.Tables("SysQueues").Rows.Count

        For intCount = 0 To intNumQueues - 1
            intQueueID = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"))
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress")) Then
                strVal = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress"))
            Else
                strVal = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress")) Then
                strEmailCC = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress"))
            Else
                strEmailCC = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("AENSubject")) Then
                strESubject = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("AENSubject"))
            Else
                strESubject = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("AENMessage")) Then
                strEMessage = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("AENMessage"))
            Else
                strEMessage = ""
            End If

            Try
                ' Action escalations have exactly five levels, each with its own Recipients,
                ' Trigger and TriggerStatus columns selected by the number appended to the column
                ' name.
                For intEscalationLevel = 1 To 5
                    datCallActionDataSet.Clear()
                    ' Selects actions in status 2 to 6 on calls in this queue and site whose level
                    ' trigger time is now or earlier. Example: Trigger2 at 10:00 checked at 10:05
                    ' gives DATEDIFF -5, which is <= 0, so the action is selected. The conditions
                    ' on tbl_Calls drop join rows that have no matching call.
                    strSQL = "SELECT tbl_ActionEscalations.CallActionID, tbl_ActionEscalations.Recipients" & intEscalationLevel.ToString & ", tbl_Actions.CallID, tbl_Actions.ActionStatusID, tbl_Calls.QueueID " & _
                                    "FROM tbl_Calls RIGHT OUTER JOIN tbl_Actions ON tbl_Calls.CallID = tbl_Actions.CallID " & _
                                    "RIGHT OUTER JOIN tbl_ActionEscalations ON tbl_Actions.CallActionID = tbl_ActionEscalations.CallActionID " & _
                                    "WHERE (tbl_Calls.QueueID = " & intQueueID.ToString & ") AND " & _
                                    "(tbl_Calls.SiteID = " & intSiteID.ToString & ") AND " & _
                                    "(tbl_Actions.ActionStatusID IN (2, 3, 4, 5, 6)) AND " & _
                                    "(DATEDIFF([Minute], '" & Format(CDate(Now), "yyyy-MM-dd HH:mm:ss") & "', tbl_ActionEscalations.Trigger" & intEscalationLevel.ToString & ") <= 0) AND " & _
                                    "(tbl_ActionEscalations.TriggerStatus" & intEscalationLevel.ToString & " = 0 OR tbl_ActionEscalations.TriggerStatus" & intEscalationLevel.ToString & " IS NULL) "

                    Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                    datCallActionDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
                    datCallActionDataSet.Tables(0).TableName = "CallActions"

                    intNumActions = datCallActionDataSet.Tables("CallActions").Rows.Count

                    For intRetVal = 0 To intNumActions - 1
                        intCallActionID = CInt(datCallActionDataSet.Tables("CallActions").Rows(intRetVal).Item("CallActionID"))
                        intCallID = CInt(datCallActionDataSet.Tables("CallActions").Rows(intRetVal).Item("CallID"))
                        ' CStr on a NULL Recipients value throws; the Catch below then skips the
                        ' remaining levels of this queue.
                        strEmailTo = CStr(datCallActionDataSet.Tables("CallActions").Rows(intRetVal).Item("Recipients" & intEscalationLevel.ToString))

                        ' Cleared before loading, so values from the previous action cannot leak
                        ' into this one's templates.
                        objActionDetailsDetail.Clear()
                        objActionDetailsDetail.CallActionID = intCallActionID
                        objActionDetailsDetail.GetCallActionDetails()
                        objActionDetailsDetail.GetCallActionEscalations()

                        strSubject = ""
                        strBodyText = ""
                        ' Parsing runs in two stages: ParseActionMailText fills the action-level
                        ' tokens first, then ParseMailText fills call-level tokens in the result
                        ' when the call can be loaded.
                        strSubject = objMailUtil.ParseActionMailText(objActionDetailsDetail, strESubject, intRegionID, intEscalationLevel)
                        strBodyText = objMailUtil.ParseActionMailText(objActionDetailsDetail, strEMessage, intRegionID, intEscalationLevel)

                        If objMailUtil.GetCallDetails(objActionDetailsDetail.CallID) = True Then
                            strSubject = objMailUtil.ParseMailText(strSubject, intRegionID)
                            strBodyText = objMailUtil.ParseMailText(strBodyText, intRegionID)
                        End If
                        ' When surveys are enabled, the survey checksum step is applied to the
                        ' body with the call ID.
                        If oGlobalSettings.IxvadorSurveys = True Then
                            strBodyText = objMailUtil.ApplySurveyCheckSum(strBodyText, oGlobalSettings.IxvadorSurveyURL, intCallID)
                        End If

                        ' Sets TriggerStatus for this level so the action is not selected again at
                        ' the same level.
                        UpdateCallActionEscalationStatus(intCallActionID, intEscalationLevel)
                        ' Action type 75 is in the MailTo-addressed branch of CheckCallAudit, so
                        ' the recipients passed in the To position decide where the mail goes.
                        intActionType = 75
                        strActionType = "Action escalation notification - level " & intEscalationLevel.ToString
                        intVerbose = 1
                        objActionDetails.Update_AuditLog(intCallID, intCallActionID, intSiteID, intActionType, intVerbose, strActionType, "", strEmailTo, "", "", strSubject, strBodyText, "", 0, 0, 1, 1)
                    Next
                    db = Nothing
                Next
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Call Action Escalation Notifications: " & ex.Source & " - " & ex.Message)
            End Try
        Next

        datCallActionDataSet = Nothing
        datQueueDataSet = Nothing

    End Sub

    '=================================================================================

    Public Sub CheckCalls()
        ' Runs two passes over the active queues: the first raises due-date notifications from
        ' DDAlert and the second estimated-solution notifications from ESDAlert. Each matching
        ' call gets its notification flag set and an audit entry (type 23 or 24) with the parsed
        ' template.
        Dim intCount As Integer = 0
        Dim intNumCalls As Integer = 0
        Dim intNumQueues As Integer = 0
        Dim intCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intMinutes As Integer = 0
        Dim intRetVal As Integer = 0
        Dim intActionType As Integer
        Dim intVerbose As Integer = 0

        Dim datQueueDataSet As New DataSet
        Dim datCallDataSet As New DataSet

        Dim strEmailTo As String = String.Empty
        Dim strEmailCC As String = String.Empty
        Dim strESubject As String = String.Empty
        Dim strEMessage As String = String.Empty
        Dim strActionType As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strBodyText As String = String.Empty

        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        Dim objMailUtil As New AlreRen.belroLor.Library.MailUtil
        Dim objActionDetails As New AlreRen.belroLor.Library.ActionDetails


        intCount = 0
        intQueueID = 0
        intCallID = 0
        intMinutes = 0
        strEmailTo = String.Empty
        intActionType = 0
        strActionType = String.Empty
        strSubject = String.Empty

        objCallDetails.ConnectionString = strConnect
        objMailUtil.ConnectionString = strConnect
        objActionDetails.ConnectionString = strConnect

        'Get a List of Queues
        datQueueDataSet = GetSystemQueues()
        intNumQueues = datQueueDataSet.Tables("SysQueues").Rows.Count

        'send due date notifications
        For intCount = 0 To intNumQueues - 1
            ' intRetVal serves first as the alert threshold in minutes and is then reused as the
            ' row index of the call loop below. A NULL DDAlert leaves the threshold at 0, so only
            ' calls already past their due date (DATEDIFF < 0) are selected.
            intRetVal = 0
            intQueueID = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"))
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDAlert")) Then
                intRetVal = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDAlert"))
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress")) Then
                ' The queue addresses read here do not go into the audit entry, which is written
                ' with empty recipients; CheckCallAudit later addresses types 23 and 24 to the
                ' call owner's email or the queue's secondary address.
                strEmailTo = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress"))
            Else
                strEmailTo = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress")) Then
                strEmailCC = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress"))
            Else
                strEmailCC = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDSubject")) Then
                strESubject = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDSubject"))
            Else
                strESubject = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDMessage")) Then
                strEMessage = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("DDMessage"))
            Else
                strEMessage = ""
            End If
            Try
                ' The Try is per queue, so a failing query or row skips only the remaining calls
                ' of this queue.
                datCallDataSet.Clear()

                ' Example: DDAlert 120 and a call due in 90 minutes gives 90 < 120, so the call is
                ' selected; once DueDateNotification is 1 it is no longer selected.
                strSQL = "SELECT CallID, DueDate, DueDateNotification " & _
                        "FROM tbl_Calls WHERE (QueueID = " & intQueueID.ToString & ") AND " & _
                        "(SiteID = " & intSiteID.ToString & ") AND " & _
                        "(CallStatusID = 1 OR CallStatusID = 2 Or CallStatusID = 4 Or CallStatusID = 7) AND (DATEDIFF([Minute], '" & Format(CDate(Now), "yyyy-MM-dd HH:mm:ss") & "', DueDate) < " & intRetVal.ToString & ") AND (DueDateNotification = 0 OR DueDateNotification IS NULL)"
                Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                datCallDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
                datCallDataSet.Tables(0).TableName = "Calls"

                intNumCalls = datCallDataSet.Tables("Calls").Rows.Count

                For intRetVal = 0 To intNumCalls - 1
                    intCallID = CInt(datCallDataSet.Tables("Calls").Rows(intRetVal).Item("CallID"))
                    objCallDetails.CallID = intCallID
                    objCallDetails.GetCallDetails()
                    strSubject = ""
                    strBodyText = ""
                    If objMailUtil.GetCallDetails(intCallID) = True Then
                        strSubject = objMailUtil.ParseMailText(strESubject, intRegionID)
                        strBodyText = objMailUtil.ParseMailText(strEMessage, intRegionID)
                    End If
                    ' Flag 1 sets DueDateNotification, so the call is not notified again; the
                    ' returned Boolean is ignored.
                    UpdateCallFlag(intCallID, 1)
                    intActionType = 23
                    strActionType = oGlobalSettings.SysLabels("SysLabel1") & " due date notification"
                    intVerbose = 1
                    objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, intVerbose, strActionType, "", "", "", "", strSubject, strBodyText, "", 0, 0, 1, 1)

                Next
                db = Nothing
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Due Date Alert: " & ex.Source & " - " & ex.Message)
            End Try

        Next


        'send estimated solution date notifications
        For intCount = 0 To intNumQueues - 1
            ' Same steps as the due-date pass, using ESDAlert, EstSolDate, flag 2 and action type
            ' 24.
            intRetVal = 0
            intQueueID = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("QueueID"))
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDAlert")) Then
                intRetVal = CInt(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDAlert"))
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress")) Then
                strEmailTo = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("PrimaryAddress"))
            Else
                strEmailTo = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress")) Then
                strEmailCC = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("SecondaryAddress"))
            Else
                strEmailCC = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDSubject")) Then
                strESubject = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDSubject"))
            Else
                strESubject = ""
            End If
            If Not IsDBNull(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDMessage")) Then
                strEMessage = CStr(datQueueDataSet.Tables("SysQueues").Rows(intCount).Item("ESDMessage"))
            Else
                strEMessage = ""
            End If
            Try
                datCallDataSet.Clear()

                ' Example: ESDAlert 0 selects only calls whose estimated solution date has already
                ' passed.
                strSQL = "SELECT CallID, EstSolDate, EstSolDateNotification " & _
                        "FROM tbl_Calls WHERE (QueueID = " & intQueueID.ToString & ") AND " & _
                        "(SiteID = " & intSiteID.ToString & ") AND " & _
                        "(CallStatusID = 1 OR CallStatusID = 2 Or CallStatusID = 4 Or CallStatusID = 7) AND (DATEDIFF([Minute], '" & Format(CDate(Now), "yyyy-MM-dd HH:mm:ss") & "', EstSolDate) < " & intRetVal.ToString & ") AND (EstSolDateNotification = 0 OR EstSolDateNotification IS NULL)"

                Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                datCallDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
                datCallDataSet.Tables(0).TableName = "Calls"

                intNumCalls = datCallDataSet.Tables("Calls").Rows.Count

                For intRetVal = 0 To intNumCalls - 1
                    intCallID = CInt(datCallDataSet.Tables("Calls").Rows(intRetVal).Item("CallID"))
                    objCallDetails.CallID = intCallID
                    objCallDetails.GetCallDetails()
                    strSubject = ""
                    strBodyText = ""
                    If objMailUtil.GetCallDetails(intCallID) = True Then
                        strSubject = objMailUtil.ParseMailText(strESubject, intRegionID)
                        strBodyText = objMailUtil.ParseMailText(strEMessage, intRegionID)
                    End If
                    UpdateCallFlag(intCallID, 2)
                    intActionType = 24
                    strActionType = oGlobalSettings.SysLabels("SysLabel1") & " estimated solution date notification"
                    intVerbose = 1
                    objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, intVerbose, strActionType, "", "", "", "", strSubject, strBodyText, "", 0, 0, 1, 1)

                Next
                db = Nothing
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Estimated Solution Date Alert: " & ex.Source & " - " & ex.Message)
            End Try

        Next

        datCallDataSet = Nothing
        datQueueDataSet = Nothing

    End Sub

    '===================================================================================================
    Public Sub CheckCallAudit()
        ' Sends every audit row flagged SendMail = 1, in ActionCount order. Per row it loads the
        ' call and its queue, extracts attachments into a temp folder, sends through the branch
        ' that matches the action ID (owner, requestor, date alert, fax or negative-ID special),
        ' then notifies watchers, removes the temp folder and clears the row's send flag.
        Dim intCount As Integer = 0
        Dim intNumRecords As Integer = 0
        Dim intNumWatchers As Integer = 0
        Dim intCallID As Integer = 0
        Dim intCurrentLinkID As Integer = 0
        Dim intActionID As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intNumAttach As Integer = 0
        Dim intNumWatcherQueues As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0

        Dim blnWatcherOK As Boolean = False
        Dim blnContinue As Boolean = False
        Dim blnOK As Boolean = False

        Dim datAttachDataSet As New DataSet
        Dim EasyMail As Quiksoft.EasyMail.SMTP.EmailMessage
        Dim MailRecipient As Quiksoft.EasyMail.SMTP.Recipient

        Dim strEmailTo As String = String.Empty
        Dim strEmailFrom As String = String.Empty
        Dim strQWatcher As String = String.Empty
        Dim strCallWatcher As String = String.Empty
        Dim strTempAttachFolder As String = String.Empty
        Dim strSafeFileName As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim strBCC As String = String.Empty


        intCount = 0
        intQueueID = 0
        intCallID = 0
        intCurrentLinkID = 0
        intActionID = 0
        intActionCount = 0
        intNumAttach = 0
        intNumWatcherQueues = 0
        intSkillGroupID = 0

        blnWatcherOK = False
        blnContinue = False
        blnOK = False

        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        Dim objQueueDetails As New AlreRen.belroLor.Library.QueueDetails

        objCallDetails.ConnectionString = strConnect
        objQueueDetails.ConnectionString = strConnect

        datAttachDataSet.Clear()
        ' If the audit log cannot be loaded, the method returns at once and nothing is sent this
        ' pass.
        Try
            strSQL = "SELECT ActionCount, CallID, LinkID, ActionID, ActionDate, PerformedOn, TimeWorked, UserID, Description, Notes, Headers, Subject, ResUserID, SendMail, MailFrom, MailTo, MailCc, MailBcc FROM tbl_CallAudit WHERE SendMail = 1 ORDER BY ActionCount, ActionDate"
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            ' The result replaces the shared objDataSet field, which ReplaceAuditTags reads by row
            ' index later in this loop.
            objDataSet.Clear()
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "AuditLog"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Audit Log: " & ex.Source & " - " & ex.Message)
            Exit Sub
        End Try

        intNumRecords = 0
        intNumRecords = objDataSet.Tables("AuditLog").Rows.Count

        ' The SMTP library's license key is set before the first message object is created.
        Quiksoft.EasyMail.SMTP.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"

        ' One message object and one recipient object serve every row; the message is reset and
        ' its recipients and body parts cleared at the start of each row and before each watcher
        ' mail.
        EasyMail = New Quiksoft.EasyMail.SMTP.EmailMessage
        MailRecipient = New Quiksoft.EasyMail.SMTP.Recipient

        blnWatcherOK = True
        blnOK = True

        For intCount = 0 To intNumRecords - 1
            EasyMail.Reset()
            EasyMail.Recipients.Clear()
            EasyMail.BodyParts.Clear()

            ' blnOK starts True for each row, so a row whose action ID matches no branch, or whose
            ' branch finds a required field empty, still has its send flag cleared at the end of
            ' the loop.
            blnContinue = False
            blnWatcherOK = True
            blnOK = True

            ' CInt on a NULL CallID throws, and this loop has no Catch, so the exception leaves
            ' CheckCallAudit.
            intCallID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("CallID"))

            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("LinkID")) Then
                intCurrentLinkID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("LinkID"))
            Else
                intCurrentLinkID = 0
            End If

            objCallDetails.CallID = intCallID
            objCallDetails.GetCallDetails()
            ' intNumWatcherQueues briefly holds the call's queue ID so the queue details of that
            ' queue can be loaded; later it is reused as a loop counter.
            intNumWatcherQueues = objCallDetails.QueueID
            objQueueDetails.QueueID = intNumWatcherQueues
            objQueueDetails.GetQueueDetails()

            intActionID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("ActionID"))

            intActionCount = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("ActionCount"))
            ' Attachment rows are keyed by the audit row's ActionCount.
            datAttachDataSet = GetAttachmentDetails(intActionCount)
            intNumAttach = datAttachDataSet.Tables("Attachments").Rows.Count
            EasyMail.Attachments.Clear()
            strTempAttachFolder = ""

            If intNumAttach <> 0 Then
                blnContinue = True
                ' Each row gets its own folder named from a GUID the database generates, so files
                ' of different rows cannot collide.
                strTempAttachFolder = strTempFolder & GUIDGen()

                ' If the folder cannot be created, all attachments of this row are skipped and the
                ' mail is sent without them.
                Try
                    Directory.CreateDirectory(strTempAttachFolder)
                Catch ex As Exception
                    blnContinue = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Igonoring all attachments: " & ex.Message.ToString)
                End Try
                If blnContinue Then
                    For intNumAttach = 0 To datAttachDataSet.Tables("Attachments").Rows.Count - 1
                        If Not IsDBNull(datAttachDataSet.Tables("Attachments").Rows(intNumAttach).Item("SeqNum")) Then
                            ' GetAttachmentFromDB writes the blob to disk and returns the file
                            ' path plus the original name; the attachment is added with the path
                            ' and shown under the original name. Rows with a NULL SeqNum are
                            ' skipped.
                            Call GetAttachmentFromDB(strTempAttachFolder, intActionCount, CInt(datAttachDataSet.Tables("Attachments").Rows(intNumAttach).Item("SeqNum")), strSafeFileName, strFileName)
                            If Not strSafeFileName = "" And Not strFileName = "" Then
                                EasyMail.Attachments.Add(strSafeFileName, strFileName)
                            End If
                        End If
                    Next
                End If
            End If

            ' Owner-branch action IDs: the mail is addressed to the call's Email and/or ReqEmail
            ' as chosen by intEmailRequestors, with the queue's primary address as sender.
            If intActionID = 15 Or intActionID = 16 Or intActionID = 21 Or intActionID = 22 Or intActionID = 31 Then
                'Email to Owner

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strNotes = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strNotes = ""
                End If

                ' Checks that the address chosen by intEmailRequestors exists; for setting 3,
                ' either address is enough.
                blnContinue = False
                Select Case intEmailRequestors
                    Case 1
                        If objCallDetails.Email <> "" Then blnContinue = True
                    Case 2
                        If objCallDetails.ReqEmail <> "" Then blnContinue = True
                    Case 3
                        If objCallDetails.Email <> "" Then blnContinue = True
                        If objCallDetails.ReqEmail <> "" Then blnContinue = True
                End Select

                ' Subject, notes and a queue primary address are all required; otherwise nothing
                ' is sent and blnOK stays True.
                If strSubject <> "" And strNotes <> "" And objQueueDetails.PrimaryAddress <> "" Then
                    If blnContinue Then
                        ' In this branch the queue address is passed through DecodeEmailAddress
                        ' with False, the same call that yields the address part in the
                        ' special-feature branch.
                        EasyMail.From.Email = oMailOutUtils.DecodeEmailAddress(objQueueDetails.PrimaryAddress, False)
                        EasyMail.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)
                        ' The logging BCC is added on its own call before the real recipients.
                        oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                            strCallWatcher = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                        Else
                            strCallWatcher = ""
                        End If
                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                            strBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                        Else
                            strBCC = ""
                        End If
                        Select Case intEmailRequestors
                            Case 1
                                strEmailTo = objCallDetails.Email
                                oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)
                            Case 2
                                strEmailTo = objCallDetails.ReqEmail
                                oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)
                            Case 3
                                ' For setting 3 both addresses are joined with ";" into one To
                                ' string for AddRecipients.
                                strEmailTo = objCallDetails.Email & ";" & objCallDetails.ReqEmail
                                oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)
                        End Select

                        EasyMail.Subject = strSubject
                        ' Plain-text notes become HTML: special characters are converted and each
                        ' carriage return becomes "<br>". Example: "line1" & CR & LF & "line2"
                        ' becomes "line1<br>" & LF & "line2".
                        If Not oUtils1.HTMLCheck(strNotes) Then
                            strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                        End If
                        ' Branding runs after the text conversion, so the footer's HTML is not
                        ' escaped.
                        strNotes = Branding(strNotes, blnBranding)

                        EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                        ' Action 16 is mailed only when EmailResolveAndClose is on; otherwise
                        ' nothing is sent, but blnOK stays True and the row's flag is still
                        ' cleared.
                        If intActionID = 16 Then
                            If blnEmailResolveAndClose Then
                                blnOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                                intNumSMTPRetries, True)

                                If Not blnOK Then
                                    ' LogMailDeliveryFailure always returns True, so a failed send
                                    ' is recorded as a new audit entry while this row still
                                    ' proceeds to watchers and has its flag cleared.
                                    blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                                End If
                            End If
                        Else
                            blnOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                            intNumSMTPRetries, True)
                            If Not blnOK Then
                                blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                            End If
                        End If
                    End If
                End If
            End If

            ' Requestor-branch action IDs, including 29 and 75 from the escalation checks: the
            ' mail goes to the audit row's MailTo, with CC and BCC taken from MailCc and MailBcc.
            If intActionID = 26 Or intActionID = 86 Or intActionID = 29 Or intActionID = 74 Or intActionID = 75 Then
                'Email to Requestor

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strNotes = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strNotes = ""
                End If

                If strSubject <> "" And strNotes <> "" And objQueueDetails.PrimaryAddress <> "" Then
                    ' Here the queue's primary address is used as the sender without
                    ' DecodeEmailAddress, unlike the owner branch.
                    EasyMail.From.Email = objQueueDetails.PrimaryAddress
                    EasyMail.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)
                    oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        strCallWatcher = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strCallWatcher = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strBCC = ""
                    End If

                    ' OrElse checks for DBNull before the comparison, so a NULL MailTo is never
                    ' compared with "". An empty or NULL To sends the mail to the error address
                    ' with "No To: Address Specified - " before the subject.
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                        strEmailTo = strErrorEmail
                        strSubject = "No To: Address Specified - " & strSubject
                    Else
                        strEmailTo = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo"))
                    End If


                    oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)

                    EasyMail.Subject = strSubject
                    If Not oUtils1.HTMLCheck(strNotes) Then
                        strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                    End If
                    strNotes = Branding(strNotes, blnBranding)

                    EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                    blnOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, intNumSMTPRetries, True)
                    If Not blnOK Then
                        blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If

                End If
            End If

            ' Date alerts 23 and 24 come from CheckCalls; 25 is handled the same way. Only the
            ' queue address, subject and notes are required, and recipients are chosen here rather
            ' than read from the audit row.
            If intActionID = 23 Or intActionID = 24 Or intActionID = 25 Then
                'Due Date / Est Sol Date Notifications

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strNotes = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strNotes = ""
                End If

                If objQueueDetails.PrimaryAddress <> "" And strSubject <> "" And strNotes <> "" Then
                    ' Call details are reloaded for this row's call before the owner's UserEmail
                    ' is read.
                    objCallDetails.CallID = intCallID
                    objCallDetails.GetCallDetails()
                    strEmailTo = ""

                    ' The owner's email takes precedence; the queue's secondary address is the
                    ' fallback. When both are empty nothing is sent, and blnOK stays True.
                    If objCallDetails.UserEmail <> "" Then
                        strEmailTo = objCallDetails.UserEmail
                    Else
                        strEmailTo = objQueueDetails.SecondaryAddress
                    End If

                    strCallWatcher = ""
                    strBCC = ""

                    If strEmailTo <> "" Then
                        Select Case intActionID
                            Case 23
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Due Date notification about to be sent to: " & strEmailTo)
                            Case 24
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Estimated Solution Date notification about to be sent to: " & strEmailTo)
                            Case 25
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Assignment Alert about to be sent to: " & strEmailTo)
                        End Select

                        ' The To address and the logging BCC are added in two separate
                        ' AddRecipients calls; no CC or row BCC is used in this branch.
                        oMailOutUtils.AddRecipients(EasyMail, strEmailTo, "", "")
                        oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                        EasyMail.From.Email = objQueueDetails.PrimaryAddress
                        EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                        EasyMail.Subject = strSubject
                        If Not oUtils1.HTMLCheck(strNotes) Then
                            strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                        End If
                        strNotes = Branding(strNotes, blnBranding)

                        EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)
                        blnOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                            intNumSMTPRetries, True)
                        If Not blnOK Then
                            blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                        End If

                    End If
                End If

            End If

            ' Fax action IDs 80 and 87. Only a subject and a sender source are required, so an
            ' empty body is allowed. The fax SMTP From setting is preferred; the sender display
            ' name is set only when falling back to the queue address.
            If intActionID = 80 Or intActionID = 87 Then
                'Fax

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strNotes = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strNotes = ""
                End If

                If strSubject <> "" And (objQueueDetails.PrimaryAddress <> "" Or strFaxSMTPFrom <> "") Then

                    If strFaxSMTPFrom <> "" Then
                        EasyMail.From.Email = strFaxSMTPFrom
                    Else
                        EasyMail.From.Email = objQueueDetails.PrimaryAddress
                        EasyMail.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)
                    End If

                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                        strEmailTo = strErrorEmail
                        strSubject = "No To: Address Specified - " & strSubject
                    Else
                        ' The fax address is built as prefix + MailTo with spaces removed +
                        ' suffix. Example: prefix "P", MailTo "12 34" and suffix "S" give
                        ' "P1234S".
                        strEmailTo = strFaxAddressPrefix & Replace(CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")), " ", "") & strFaxAddressSuffix
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        strCallWatcher = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strCallWatcher = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strBCC = ""
                    End If

                    oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)
                    EasyMail.Subject = strSubject

                    Select Case intFaxCodeBase
                        Case 1
                            strNotes = "<html><head><title></title></head>" & strNotes & "</html>"
                    End Select

                    ' In attachment mode the fax HTML is written to a fresh temp folder. Existing
                    ' attachments are copied aside, the list cleared, the fax file added as
                    ' "Fax.htm", and the originals added back, so the fax file comes first; the
                    ' body is then emptied.
                    If blnFaxSendAsAttachment Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Sending Fax As Attachment")
                        Dim strTempFaxFolder As String
                        strTempFaxFolder = ""
                        strTempFaxFolder = strTempFolder & GUIDGen()
                        Try
                            Directory.CreateDirectory(strTempFaxFolder)
                        Catch ex As Exception
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to create temporary folder for Fax: " & ex.Source & " - " & ex.Message)
                        End Try

                        Dim EasyMailF As Quiksoft.EasyMail.SMTP.EmailMessage
                        Dim intD As Integer = 0

                        EasyMailF = New Quiksoft.EasyMail.SMTP.EmailMessage
                        For intD = 0 To EasyMail.Attachments.Count - 1
                            EasyMailF.Attachments.Add(EasyMail.Attachments(intD))
                        Next

                        EasyMail.Attachments.Clear()
                        ' A failed FaxToFile returns an empty path, and then no "Fax.htm" is
                        ' attached.
                        Call FaxToFile(strNotes, strTempFaxFolder, intActionCount, 0, strSafeFileName)
                        If strSafeFileName <> "" Then
                            EasyMail.Attachments.Add(strSafeFileName, "Fax.htm")
                        End If

                        For intD = 0 To EasyMailF.Attachments.Count - 1
                            EasyMail.Attachments.Add(EasyMailF.Attachments(intD))
                        Next

                        strNotes = ""
                        EasyMailF = Nothing
                    End If

                    ' The body part is added even when attachment mode emptied strNotes.
                    Select Case intFaxFormat
                        Case 0
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)
                        Case 1
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.Text)
                    End Select

                    ' The encoding is applied to the first body part, the one just added above.
                    Select Case intFaxEncoding
                        Case 0
                            EasyMail.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.EightBit
                        Case 1
                            EasyMail.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.QuotedPrintable
                        Case 2
                            EasyMail.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.Base64
                    End Select

                    ' Faxes go through the fax SMTP server and account, with no retry count, but
                    ' share the SMTP log settings with mail.
                    blnOK = oMailOutUtils.SendFaxObject(EasyMail, strFaxSMTPServer, intFaxSMTPPort, intFaxSMTPAuthentication, strFaxSMTPAccount, strFaxSMTPPassword, blnSMTPLog, strSMTPLogFileName, True)
                    If Not blnOK Then
                        ' As with mail, the failure entry makes blnOK True again.
                        blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If
                End If
            End If

            ' Negative action IDs carry their own sender in MailFrom. From, To, subject and notes
            ' must all be non-empty; a missing MailTo is replaced by the error address first, so
            ' only a blank error address can fail the To check.
            If intActionID < 0 Then
                'Missed Action ID Notifications (Special Feature)

                strEmailFrom = ""
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailFrom")) Then
                    strEmailFrom = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailFrom"))
                Else
                    strEmailFrom = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strNotes = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strNotes = ""
                End If

                If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                    strEmailTo = strErrorEmail
                    strSubject = "No To: Address Specified - " & strSubject
                Else
                    strEmailTo = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo"))
                End If

                If strEmailFrom <> "" And strEmailTo <> "" And strSubject <> "" And strNotes <> "" Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Special Feature - About To Send Email (Audit Log: " & intActionCount.ToString & ") To: " & strEmailTo)
                    oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        strCallWatcher = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strCallWatcher = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strBCC = ""
                    End If

                    oMailOutUtils.AddRecipients(EasyMail, strEmailTo, strCallWatcher, strBCC)

                    ' DecodeEmailAddress with False gives the address and with True the display
                    ' name, both taken from the same MailFrom string.
                    EasyMail.From.Email = oMailOutUtils.DecodeEmailAddress(strEmailFrom, False)
                    EasyMail.From.Name = oMailOutUtils.DecodeEmailAddress(strEmailFrom, True)
                    EasyMail.Subject = strSubject
                    If Not oUtils1.HTMLCheck(strNotes) Then
                        strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                    End If
                    strNotes = Branding(strNotes, blnBranding)

                    EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)
                    blnOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                    intNumSMTPRetries, True)
                    If Not blnOK Then
                        blnOK = LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, strEmailTo, strCallWatcher, strBCC, strSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If
                Else
                    ' When the minimum fields are missing this is only logged; blnOK stays True,
                    ' so the row's flag is still cleared.
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Special Feature - About To Send Email Failed (Audit Log: " & intActionCount.ToString & ") - Minimum Email Requirements Were Not Met")
                End If
            End If


            'watchers go here
            Dim blnContinueWatching As Boolean = False
            ' Collects one line per failed watcher so that each watcher group produces at most one
            ' failure entry.
            Dim strFailedReport As String = ""
            ' Every branch above turns a failed send into True through LogMailDeliveryFailure, so
            ' watchers run for every row that reaches this point.
            If blnOK Then
                EasyMail.Reset()
                EasyMail.Recipients.Clear()
                EasyMail.BodyParts.Clear()

                ' Action 20 notifies the queue's new-call watchers, using the queue-watcher
                ' subject and message templates.
                If intActionID = 20 Then
                    blnContinueWatching = False
                    strFailedReport = "New Call Watcher Mail Delivery Failure: <br><br>"
                    intNumWatcherQueues = objCallDetails.QueueID
                    objWDataSet.Clear()
                    objWDataSet = GetNewCallQueueWatchers(intNumWatcherQueues)
                    strSubject = objQueueDetails.QWSubject
                    strNotes = objQueueDetails.QWMessage

                    ' ReplaceAuditTags fills [CALLID], [SUBJECT], [ACTION] and [DETAILS] from
                    ' audit row intCount of the shared dataset.
                    strSubject = ReplaceAuditTags(strSubject, intCount)
                    strNotes = ReplaceAuditTags(strNotes, intCount)

                    intNumWatchers = objWDataSet.Tables("Watchers").Rows.Count
                    ' intNumWatcherQueues is reused here as the loop counter over watcher rows.
                    For intNumWatcherQueues = 0 To intNumWatchers - 1
                        strQWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intNumWatcherQueues).Item("Email"))
                        ' Each watcher needs the queue address, its own email, a subject and a
                        ' body; a watcher failing these checks is skipped silently.
                        If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                            EasyMail.Reset()
                            EasyMail.Recipients.Clear()
                            EasyMail.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                            oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                            EasyMail.From.Email = objQueueDetails.PrimaryAddress
                            EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                            EasyMail.Subject = strSubject
                            If Not oUtils1.HTMLCheck(strNotes) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                            End If
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> New Call Queue Watcher Message about to be sent to: " & strQWatcher)
                            blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                            intNumSMTPRetries, True)
                            ' A failed watcher send is added to the report and does not stop the
                            ' loop; the report is logged once, after all watchers of this kind.
                            If blnWatcherOK = False Then
                                blnContinueWatching = True
                                strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next
                    If blnContinueWatching Then
                        Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                    End If
                End If

                'new call queue watcher check
                blnContinueWatching = False
                ' Keys come from Load_WatcherActions as strings, so action 26 is looked up under
                ' "26". Only a numeric value equal to 1 enables the queue, group and call watcher
                ' mails below.
                If hshWatcherActions.ContainsKey(intActionID.ToString) Then
                    If IsNumeric(hshWatcherActions.Item(intActionID.ToString)) Then
                        If CInt(hshWatcherActions.Item(intActionID.ToString)) = 1 Then
                            blnContinueWatching = True
                        End If
                    End If
                End If

                ' Four watcher groups follow in order: queue watchers, queue-group watchers, call
                ' watchers, then either the owner as watcher or the owner notice for action 19.
                If blnContinueWatching Then
                    blnContinueWatching = False
                    strFailedReport = "Queue Watcher Mail Delivery Failure: <br><br>"
                    intNumWatcherQueues = objCallDetails.QueueID
                    objWDataSet.Clear()
                    objWDataSet = GetQueueWatchers(intNumWatcherQueues)
                    strSubject = objQueueDetails.QWSubject
                    strNotes = objQueueDetails.QWMessage

                    strSubject = ReplaceAuditTags(strSubject, intCount)
                    strNotes = ReplaceAuditTags(strNotes, intCount)

                    intNumWatchers = objWDataSet.Tables("Watchers").Rows.Count
                    For intNumWatcherQueues = 0 To intNumWatchers - 1
                        strQWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intNumWatcherQueues).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                            EasyMail.Reset()
                            EasyMail.Recipients.Clear()
                            EasyMail.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                            oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                            EasyMail.From.Email = objQueueDetails.PrimaryAddress
                            EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                            EasyMail.Subject = strSubject
                            If Not oUtils1.HTMLCheck(strNotes) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                            End If
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Queue Watcher Message about to be sent to: " & strQWatcher)
                            blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                            intNumSMTPRetries, True)
                            If blnWatcherOK = False Then
                                blnContinueWatching = True
                                strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If

                        End If
                    Next
                    If blnContinueWatching Then
                        Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                    End If


                    blnContinueWatching = False
                    strFailedReport = "Queue Group Watcher Mail Delivery Failure: <br><br>"
                    intNumWatcherQueues = objCallDetails.QueueID
                    intSkillGroupID = objCallDetails.SkillGroupID
                    objWDataSet.Clear()
                    ' Group watchers are found by the call's queue together with its skill group.
                    objWDataSet = GetQueueGroupWatchers(intNumWatcherQueues, intSkillGroupID)
                    strSubject = objQueueDetails.GWSubject
                    strNotes = objQueueDetails.GWMessage

                    strSubject = ReplaceAuditTags(strSubject, intCount)
                    strNotes = ReplaceAuditTags(strNotes, intCount)

                    intNumWatchers = objWDataSet.Tables("Watchers").Rows.Count
                    For intNumWatcherQueues = 0 To intNumWatchers - 1
                        strQWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intNumWatcherQueues).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                            EasyMail.Reset()
                            EasyMail.Recipients.Clear()
                            EasyMail.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                            oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                            EasyMail.From.Email = objQueueDetails.PrimaryAddress
                            EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                            EasyMail.Subject = strSubject
                            If Not oUtils1.HTMLCheck(strNotes) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                            End If
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Queue Group Watcher Message about to be sent to: " & strQWatcher)
                            blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                                intNumSMTPRetries, True)
                            If blnWatcherOK = False Then
                                blnContinueWatching = True
                                strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next
                    If blnContinueWatching Then
                        Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                    End If

                    blnContinueWatching = False
                    strFailedReport = "Call Watcher Mail Delivery Failure: <br><br>"
                    objWDataSet.Clear()
                    ' Call watchers are attached to the call itself rather than to a queue, and
                    ' use the queue's CW templates.
                    objWDataSet = GetCallWatchers(intCallID)
                    strSubject = objQueueDetails.CWSubject
                    strNotes = objQueueDetails.CWMessage

                    strSubject = ReplaceAuditTags(strSubject, intCount)
                    strNotes = ReplaceAuditTags(strNotes, intCount)

                    intNumWatchers = objWDataSet.Tables("Watchers").Rows.Count
                    For intNumWatcherQueues = 0 To intNumWatchers - 1
                        strQWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intNumWatcherQueues).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                            EasyMail.Reset()
                            EasyMail.Recipients.Clear()
                            EasyMail.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                            oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                            EasyMail.From.Email = objQueueDetails.PrimaryAddress
                            EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                            EasyMail.Subject = strSubject
                            If Not oUtils1.HTMLCheck(strNotes) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                            End If
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Watcher Message about to be sent to: " & strQWatcher)
                            blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                                intNumSMTPRetries, True)
                            If blnWatcherOK = False Then
                                blnContinueWatching = True
                                strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next
                    If blnContinueWatching Then
                        Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                    End If

                    blnContinueWatching = False
                    strFailedReport = "Call Watcher Mail Delivery Failure: <br><br>"
                    ' With OwnerIsCallWatcher, the owner receives the call-watcher subject and
                    ' message already prepared above. Otherwise only action 19, the type
                    ' LogMailDeliveryFailure also records, notifies the owner, and only when
                    ' NotifyOwnerOnEmailUpdateFromRequestor is on, with the queue's secondary
                    ' address as fallback.
                    If blnOwnerIsCallWatcher Then
                        strQWatcher = objCallDetails.UserEmail
                        If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                            EasyMail.Reset()
                            EasyMail.Recipients.Clear()
                            EasyMail.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                            oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                            EasyMail.From.Email = objQueueDetails.PrimaryAddress
                            EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                            EasyMail.Subject = strSubject
                            If Not oUtils1.HTMLCheck(strNotes) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                            End If
                            EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Watcher (Owner Is Call Watcher Enabled) Message about to be sent to: " & strQWatcher)
                            blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                            intNumSMTPRetries, True)
                            If blnWatcherOK = False Then
                                blnContinueWatching = True
                                strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                ' In this single-recipient case the failure is logged immediately
                                ' instead of after a loop.
                                Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                            End If
                        End If
                    Else
                        If intActionID = 19 And blnNotifyOwnerOnEmailUpdateFromRequestor Then
                            strQWatcher = objCallDetails.UserEmail
                            If strQWatcher = "" Then
                                strQWatcher = objQueueDetails.SecondaryAddress
                            End If
                            If objQueueDetails.PrimaryAddress <> "" And strQWatcher <> "" And strSubject <> "" And strNotes <> "" Then
                                EasyMail.Reset()
                                EasyMail.Recipients.Clear()
                                EasyMail.BodyParts.Clear()

                                oMailOutUtils.AddRecipients(EasyMail, strQWatcher, "", "")
                                oMailOutUtils.AddRecipients(EasyMail, "", "", strLoggingBCCAddress)
                                EasyMail.From.Email = objQueueDetails.PrimaryAddress
                                EasyMail.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)
                                EasyMail.Subject = strSubject
                                If Not oUtils1.HTMLCheck(strNotes) Then
                                    strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), Chr(13), "<br>", , , CompareMethod.Binary)
                                End If
                                EasyMail.BodyParts.Add(strNotes, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call Watcher Message (Email Update From Requestor) about to be sent to: " & strQWatcher)
                                blnWatcherOK = oMailOutUtils.SendEmailObject(EasyMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, blnSMTPLog, strSMTPLogFileName, _
                                intNumSMTPRetries, True)
                                If blnWatcherOK = False Then
                                    blnContinueWatching = True
                                    strFailedReport = strFailedReport & "Recipient: " & strQWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"

                                    Call LogMailDeliveryFailure(intActionCount, intCallID, intCurrentLinkID, "", "", "", strSubject, strNotes, strFailedReport)
                                End If
                            End If
                        End If
                    End If

                End If
            End If
            ' intNumAttach is still nonzero whenever attachments were found, because the
            ' attachment loop leaves its counter at the row count, so the row's temp folder and
            ' its files are removed here. A failed delete is ignored.
            If intNumAttach <> 0 Then
                Try
                    Directory.Delete(strTempAttachFolder, True)
                Catch ex As Exception
                    blnContinue = False
                End Try
            End If

            ' Clearing SendMail keeps the row out of the next pass's query; UpdateSendMailFlag's
            ' result is not checked.
            If blnOK Then
                Call UpdateSendMailFlag(intActionCount)
            End If
        Next


        ' Emptied after the loop so the shared datasets do not hold the pass's rows until the next
        ' tick.
        objDataSet.Clear()
        objWDataSet.Clear()
        EasyMail = Nothing
    End Sub

    Public Function GetSystemQueues() As DataSet

        ' Lists active queues (QueueStatus = 1) ordered by QueueID, with every template and alert
        ' column the notification checks read. On a failure it logs and returns an empty DataSet
        ' that has no "SysQueues" table.
        Dim objDataSet As New DataSet

        strSQL = "SELECT QueueID, QueueName, QueueDesc, PrimaryAddress, SecondaryAddress, PriorityStart, " & _
            "QueueStatus, QueueSignature, " & _
            "QWSubject, QWMessage, GWSubject, GWMessage, " & _
            "CWSubject, CWMessage, " & _
            "DDSubject, DDMessage, DDAlert, ESDSubject, ESDMessage, ESDAlert, " & _
            "CAASubject, CAAMessage, ESubject, EMessage, " & _
            "ANSubject, ANMessage, AENSubject, AENMessage " & _
        "From tbl_Queues Where QueueStatus = 1 " & _
        "ORDER BY QueueID"

        Try

            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "SysQueues"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load System Queues DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return objDataSet
    End Function

    Public Function GetQueueWatchers(ByVal intQueueID As Integer) As DataSet
        ' Returns the queue's watcher emails in a table renamed "Watchers"; on a failure the
        ' DataSet has no such table, and the caller's Tables("Watchers").Rows then throws.
        Dim objDataSet As New DataSet

        strSQL = "SELECT Email FROM tbl_QueueWatchers WHERE QueueID = " & intQueueID.ToString

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Queue Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return objDataSet
    End Function

    Public Function GetNewCallQueueWatchers(ByVal intQueueID As Integer) As DataSet
        ' Same shape as GetQueueWatchers, reading the new-call watcher table instead.
        Dim objDataSet As New DataSet

        strSQL = "SELECT Email FROM tbl_NewCallQueueWatchers WHERE QueueID = " & intQueueID.ToString

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load New Call Queue Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return objDataSet
    End Function

    Public Function GetQueueEscalations(ByVal intQueueID As Integer) As DataSet
        ' Levels come back ordered by EscalationLevel so CheckCallForEscalation handles them from
        ' lowest to highest.
        Dim objDataSet As New DataSet

        strSQL = "SELECT EscalationLevel, AlertTime, Recipients FROM tbl_QueueEscalations WHERE QueueID = " & intQueueID.ToString & " ORDER BY EscalationLevel"

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "QueueEscalations"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Queue Escalations DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return objDataSet
    End Function

    Public Function GetQueueGroupWatchers(ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer) As DataSet

        Dim objDataSet As New DataSet

        ' Both the queue ID and the skill group must match for a watcher to be returned.
        strSQL = "SELECT Email FROM tbl_QueueGroupWatchers WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & intSkillGroupID.ToString

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "Watchers"

            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Queue Group Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return objDataSet
    End Function

    ''' <summary>
    ''' Chooses the sender display name. When the queue display name starts with the exact,
    ''' case-sensitive token [SRSUSERNAME], the owner's full name is used; if there is no owner, the
    ''' text inside the first brackets that follow is used. Otherwise the display name is returned
    ''' unchanged.
    ''' </summary>
    Public Function GetEmailFromName(ByVal strOwnerFullName As String, ByVal strQueueDisplayName As String) As String
        Dim strFromName As String = String.Empty
        Dim intPos1 As Integer = 0
        Dim intPos2 As Integer = 0

        intPos1 = 0
        intPos2 = 0

        strFromName = strQueueDisplayName

        Try
            If Left(strQueueDisplayName, 13) = "[SRSUSERNAME]" Then
                ' The token is replaced with a space and then trimmed. Example: "[SRSUSERNAME]
                ' [Support Desk]" with no owner becomes "[Support Desk]"; "[" is at 1 and "]" at
                ' 14, so the length is 14 - 2 = 12 and Mid returns "Support Desk".
                strQueueDisplayName = Replace(strQueueDisplayName, "[SRSUSERNAME]", " ", 1, -1, CompareMethod.Binary)
                If Trim(strOwnerFullName) = "" Then
                    strQueueDisplayName = Trim(strQueueDisplayName)
                    intPos1 = InStr(strQueueDisplayName, "[", CompareMethod.Binary)
                    intPos2 = InStr(strQueueDisplayName, "]", CompareMethod.Binary)
                    If intPos1 <> 0 And intPos2 <> 0 Then
                        intPos2 = intPos2 - (intPos1 + 1)
                        strFromName = Trim(Mid(strQueueDisplayName, intPos1 + 1, intPos2))
                    Else
                        ' Without both brackets there is no fallback name, so the sender name is
                        ' empty.
                        strFromName = ""
                    End If
                Else
                    strFromName = strOwnerFullName
                End If
            Else
                strFromName = strQueueDisplayName
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> GetEmailFromName generated an error: " & ex.Source & " - " & ex.Message)
        End Try

        Return strFromName
    End Function

    Public Function GetCallWatchers(ByVal intCallID As Integer) As DataSet
        ' Watchers here are tied to a single call by CallID, not to a queue.
        Dim objDataSet As New DataSet

        strSQL = "SELECT Email FROM tbl_CallWatchers WHERE CallID = " & intCallID.ToString

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Call Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try
        Return objDataSet
    End Function

    ''' <summary>
    ''' Tokens match regardless of case. NULL columns turn into empty text because DBNull.ToString
    ''' returns "". Example: "Call [callid] updated" becomes "Call 42 updated" for CallID 42. A bad
    ''' index or a missing table is logged, and the text is returned as far as it was replaced.
    ''' </summary>
    Public Function ReplaceAuditTags(ByVal strText As String, ByVal intIndex As Integer) As String

        Try
            strText = Replace(strText, "[CALLID]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("CallID").ToString, 1, -1, CompareMethod.Text)
            strText = Replace(strText, "[SUBJECT]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject").ToString, 1, -1, CompareMethod.Text)
            strText = Replace(strText, "[ACTION]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Description").ToString, 1, -1, CompareMethod.Text)
            strText = Replace(strText, "[DETAILS]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes").ToString, 1, -1, CompareMethod.Text)
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to replace Audit Tags: " & ex.Source & " - " & ex.Message)
        End Try

        Return strText
    End Function

    Public Function GetAttachmentDetails(ByVal intActionCount As Integer) As DataSet

        Dim objDataSet As New DataSet

        ' Only the sequence numbers are read here; GetAttachmentFromDB fetches each blob
        ' separately.
        strSQL = "SELECT SeqNum FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString

        Try


            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            objDataSet.Tables(0).TableName = "Attachments"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Attachment DataSet: " & ex.Source & " - " & ex.Message)

        End Try

        Return objDataSet
    End Function

    ''' <summary>
    ''' Streams one attachment blob into strTempAttachFolder as
    ''' HD_&lt;ActionCount&gt;_&lt;SeqNum&gt;.tmp, returning that path in strSafeFileName and the
    ''' stored file name in strFileName. On any error both outputs are set to "".
    ''' </summary>
    Public Sub GetAttachmentFromDB(ByVal strTempAttachFolder As String, ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByRef strSafeFileName As String, ByRef strFileName As String)

        Dim oOutputFile As BinaryWriter
        Dim oFStream As FileStream
        Dim lngLastSize As Long

        Dim strExtension As String = ""
        Dim lngBufferSize As Integer = 100

        Dim buffer As Byte()
        ' The buffer holds 100 bytes (indexes 0 to 99), matching the chunk size GetBytes is asked
        ' for.
        ReDim buffer(lngBufferSize - 1)
        Dim lngRead As Long = 0
        Dim lngIndex As Long = 0

        strFileName = ""
        strSafeFileName = ""
        strSQL = "Select FileName, FileObject From tbl_CallAuditAttach Where ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString

        Try

            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            Dim dr As SqlDataReader = DirectCast(db.ExecuteReader(dbCommand), SqlDataReader)

            While dr.Read()

                strFileName = dr.GetString(0)
                strExtension = ".tmp"

                strSafeFileName = "HD_" & intActionCount.ToString & "_" & intSeqNum.ToString & strExtension
                strSafeFileName = strTempAttachFolder & "\" & strSafeFileName

                oFStream = New FileStream(strSafeFileName, FileMode.OpenOrCreate, FileAccess.Write)
                oOutputFile = New BinaryWriter(oFStream)

                lngIndex = 0
                lngRead = dr.GetBytes(1, lngIndex, buffer, 0, lngBufferSize)

                ' A full chunk means more may follow. Example: a 250-byte blob reads 100 at 0, 100
                ' at 100 and 50 at 200; the loop ends and the last 50 bytes are written after it.
                ' A 200-byte blob ends with a read of 0, so the final write is empty.
                While lngRead = lngBufferSize

                    oOutputFile.Write(buffer)
                    oOutputFile.Flush()

                    lngIndex += lngBufferSize
                    lngRead = dr.GetBytes(1, lngIndex, buffer, 0, lngBufferSize)

                End While

                ' Only the bytes actually read are written, so stale bytes from the previous chunk
                ' are not copied.
                oOutputFile.Write(buffer, 0, CInt(lngRead))
                oOutputFile.Flush()

                oOutputFile.Close()
                oFStream.Close()
            End While

            dr.Close()
            dr = Nothing
            dbCommand.Dispose()
            dbCommand = Nothing
            db = Nothing
        Catch ex As Exception
            strFileName = ""
            strSafeFileName = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to retrieve attachment from database: " & ex.Source & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the fax text to HD_&lt;ActionCount&gt;_&lt;SeqNum&gt;.htm in the given folder,
    ''' overwriting any existing file; StreamWriter's default UTF-8 encoding applies. On failure the
    ''' returned path is "".
    ''' </summary>
    Public Sub FaxToFile(ByVal strFileText As String, ByVal strTempFaxFolder As String, ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByRef strSafeFileName As String)
        Dim strExtension As String = ""
        strSafeFileName = ""

        Try
            strExtension = ".htm"
            strSafeFileName = "HD_" & intActionCount.ToString & "_" & intSeqNum.ToString & strExtension
            strSafeFileName = strTempFaxFolder & "\" & strSafeFileName

            Dim fs As StreamWriter

            fs = New StreamWriter(strSafeFileName, False)
            fs.Write(strFileText)
            fs.Close()
        Catch ex As Exception
            strSafeFileName = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> FaxToFile Failed: " & ex.Source & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gets a new GUID from the sp_guidgen1 stored procedure's output parameter and returns it in
    ''' the standard 36-character hyphenated form. On failure it logs and returns an empty string.
    ''' </summary>
    Public Function GUIDGen() As String
        Dim strNewID As String = String.Empty
        Dim intRetVal As Integer = 0

        Try
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetStoredProcCommand("sp_guidgen1")

            db.AddOutParameter(cmd, "myid", SqlDbType.UniqueIdentifier, 16)

            intRetVal = db.ExecuteNonQuery(cmd)

            Dim outParam As Guid = db.GetParameterValue(cmd, "myid")
            strNewID = outParam.ToString

            cmd.Dispose()
            cmd = Nothing
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to generate GUID: " & ex.Source & " - " & ex.Message)
        End Try
        Return strNewID
    End Function


    ''' <summary>
    ''' Marks a call's due-date (flag 1) or estimated-solution (flag 2) notification as sent and
    ''' sets SysReplication to 2 raised to the site ID. Any other flag ID builds no SQL and returns
    ''' False.
    ''' </summary>
    Public Function UpdateCallFlag(ByVal intCallID As Integer, ByVal intFlagID As Integer) As Boolean

        Dim intRetVal As Integer = 0
        Dim blnOK As Boolean = False
        Dim strFlagValue As String = String.Empty
        Dim intMailFlag As Integer = 0
        ' Example: SiteID 1 gives 2 and SiteID 3 gives 8. This runs before the Try, so a site ID
        ' of 31 or more makes CInt overflow and the exception goes to the caller.
        intMailFlag = CInt(2 ^ intSiteID)
        strSQL = ""
        Select Case intFlagID
            Case 1
                strSQL = "UPDATE tbl_Calls SET DueDateNotification = 1, SysReplication = " & intMailFlag.ToString & " WHERE CallID=" & intCallID.ToString
                strFlagValue = "Due Date"
            Case 2
                strSQL = "UPDATE tbl_Calls SET EstSolDateNotification = 1, SysReplication = " & intMailFlag.ToString & " WHERE CallID=" & intCallID.ToString
                strFlagValue = "Estimated Solution Date"
        End Select

        If strSQL <> "" Then
            Try

                Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                intRetVal = db.ExecuteNonQuery(CommandType.Text, strSQL)
                db = Nothing
                blnOK = True
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update " & strFlagValue & " flag for " & oGlobalSettings.SysLabels("SysLabel2") & " " & intCallID.ToString & ": " & ex.Source & " - " & ex.Message)
            End Try
        End If
        Return blnOK
    End Function

    ''' <summary>
    ''' Sets the given level's Trigger column on the call's escalation row, with the same
    ''' SysReplication value as UpdateCallFlag.
    ''' </summary>
    Public Function UpdateCallEscalationStatus(ByVal intCallID As Integer, ByVal intEscalationLevel As Integer) As Boolean

        Dim intRetVal As Integer = 0
        Dim blnOK As Boolean = False
        Dim intMailFlag As Integer = 0
        intMailFlag = CInt(2 ^ intSiteID)
        strSQL = "UPDATE tbl_CallEscalations SET Trigger" & intEscalationLevel.ToString & " = 1, SysReplication = " & intMailFlag.ToString & " WHERE CallID=" & intCallID.ToString
        Try

            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            intRetVal = db.ExecuteNonQuery(CommandType.Text, strSQL)
            db = Nothing
            blnOK = True
        Catch ex As Exception

            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Escalation Status (level " & intEscalationLevel.ToString & ") for " & oGlobalSettings.SysLabels("SysLabel2") & " " & intCallID.ToString & ": " & ex.Source & " - " & ex.Message)

        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Sets TriggerStatus for the given level on the action's escalation row, so
    ''' CheckCallActionsForEscalation does not select it again at that level.
    ''' </summary>
    Public Function UpdateCallActionEscalationStatus(ByVal intCallActionID As Integer, ByVal intEscalationLevel As Integer) As Boolean

        Dim intRetVal As Integer = 0
        Dim blnOK As Boolean = False
        Dim intMailFlag As Integer = 0
        intMailFlag = CInt(2 ^ intSiteID)
        strSQL = "UPDATE tbl_ActionEscalations SET TriggerStatus" & intEscalationLevel.ToString & " = 1, SysReplication = " & intMailFlag.ToString & " WHERE CallActionID=" & intCallActionID.ToString

        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            intRetVal = db.ExecuteNonQuery(CommandType.Text, strSQL)
            db = Nothing
            blnOK = True
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Action Escalation Status (level " & _
            intEscalationLevel.ToString & ") for Action " & intCallActionID.ToString & ": " & ex.Source & " - " & ex.Message)
        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Returns True only when at least one audit row was updated; a failed update is logged and
    ''' returns False.
    ''' </summary>
    Public Function UpdateSendMailFlag(ByVal intActionCount As Integer) As Boolean

        Dim intRetVal As Integer = 0
        Dim blnOK As Boolean = False

        strSQL = "UPDATE tbl_CallAudit SET SendMail = 0 WHERE ActionCount=" & intActionCount.ToString
        Try
            Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
            intRetVal = db.ExecuteNonQuery(CommandType.Text, strSQL)
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to set Send Mail flag for audit log item: " & ex.Source & " - " & ex.Message)
        End Try

        If intRetVal > 0 Then blnOK = True

        Return blnOK
    End Function
    '------------------------------------

    Public Function Load_WatcherActions() As Boolean
        ' Fills hshWatcherActions with each ActionID as a string key and its Watchers value; rows
        ' with a NULL in either column are skipped. A duplicate ActionID makes Add throw, which is
        ' logged and leaves the rows read so far in the table.
        Dim blnOK As Boolean = False
        strSQL = "SELECT ActionID, Watchers FROM tbl_CallActions ORDER BY ActionID"
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Loading Watcher Actions")
        Try
            Dim db As New Sql.SqlDatabase(strConnect)
            Dim dr As SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            While dr.Read()
                If Not IsDBNull(dr.Item("ActionID")) Then
                    If Not IsDBNull(dr.Item("Watchers")) Then
                        hshWatcherActions.Add(UCase(dr.Item("ActionID")), dr.Item("Watchers"))
                    End If
                End If
            End While

            dr.Close()
            dr = Nothing
            db = Nothing

            blnOK = True
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Watcher Actions Hash Table: " & ex.Source & " - " & ex.Message)
        End Try
        Return blnOK
    End Function

    '=====================================  
    Public Function UpdateDTStamp(ByVal intServiceID As Integer) As Integer
        Dim intRetVal As Integer = 0
        Dim strUpdateField As String = String.Empty

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)
        intRetVal = 0
        Try

            Select Case intServiceID
                Case 1
                    strUpdateField = "UPDATE tbl_ServiceState SET BelroLorMailIn = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 2
                    strUpdateField = "UPDATE tbl_ServiceState SET BelroLorMailOut = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 3
                    strUpdateField = "UPDATE tbl_ServiceState SET BelroLorScheduler = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 4
                    strUpdateField = "UPDATE tbl_ServiceState SET BelroLorReplication = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
            End Select

            If strUpdateField <> "" Then
                Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                intRetVal = db.ExecuteNonQuery(CommandType.Text, strUpdateField)
                db = Nothing

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Date/Time Stamp Updated")
            End If

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp")
        End Try

        Return intRetVal
    End Function

    ''' <summary>
    ''' When blnBranding is True, appends a fixed footer to the HTML body through
    ''' MailUtil.AppendToHTML; on any error the body is returned unchanged.
    ''' </summary>
    Public Function Branding(ByVal strMailBody As String, ByVal blnBranding As Boolean) As String
        'adds branding to sent mail
        Try
            If blnBranding Then
                Dim strTempMsg As String = ""
                Dim oMailUtil2 As MailUtil

                strTempMsg = "<HR style=`COLOR: rgb(66,66,66)` SIZE=1><span style=`FONT-SIZE: 7pt; COLOR: rgb(66,66,66); FONT-FAMILY: Verdana, Arial`><br>This mail was sent by belroLor (Browser-based Help Desk / Service Request Software System):" & _
                "<br><br>belroLor provides a flexible and scalable solution for managing help desk and service request processes and providing cost effective solutions to end users and customers. Although a browser-based application, belroLor does not look like a traditional Webpage. Instead, it has been designed to work as a desktop application, providing the benefits of an intuitive interface with the latest advancements in browser technology." & _
                "<br><br>belroLor Key Features: Thin Client Technology (100% Web-based); Searchable Knowledge Database; Full Management Assign Capabilities; File Attachments; Report Writing; Fast Call Logging; Easy Call Re-Assignment to an Individual or SkillGroup;  New Call and Due Date Alerts; Call Escalations; Parent / Child Calls; Work Requests (Actions); Action Escalations; Billing Module; Asset Management; Contacts Manager; Queue, Skill Group, User Call Watcher Notifications;  Customisable Prioritisation of Calls; Comprehensive Audit Trail and History; Call Templates; Call Scheduler; Event Manager;  Customizable System Labelling." & _
                "<br><br>Developed by AlreRen<br><a href=`http://www.vendor.example` target=`_blank`>www.vendor.example</a><br><a href=`mailto:support@vendor.example`>support@vendor.example</a><br><br></span>" & _
                "<HR style=`COLOR: rgb(66,66,66)` SIZE=1>"

                ' Backticks stand in for double quotes in the footer literal and are swapped back
                ' here before the footer is appended.
                strTempMsg = Replace(strTempMsg, "`", Chr(34))
                oMailUtil2 = New MailUtil
                strMailBody = oMailUtil2.AppendToHTML(strMailBody, strTempMsg)
                oMailUtil2 = Nothing
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to apply Branding: " & ex.Source & " - " & ex.Message)
        End Try

        Return strMailBody
    End Function

    ''' <summary>
    ''' Records a failed send as a new audit entry of action type 19 that carries the original
    ''' recipients, subject and link ID, with the error message placed before the body. It always
    ''' returns True, even when writing the entry fails, and CheckCallAudit relies on that.
    ''' </summary>
    Public Function LogMailDeliveryFailure(ByVal intActionCount As String, _
        ByVal intCallID As Integer, _
        ByVal intLinkID As Integer, _
        ByVal strEmailTo As String, _
        ByVal strEmailCC As String, _
        ByVal strEmailBCC As String, _
        ByVal strSubject As String, _
        ByVal strBodyText As String, _
        ByVal strMailError As String _
        ) As Boolean

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To Log Mail Delivery Failure For Action Count: " & intActionCount.ToString)

        Try
            Dim intActionCountN As Integer = 0
            Dim objMailUtil As New MailUtil
            Dim objActionDetails As New ActionDetails
            objActionDetails.ConnectionString = strConnect

            Dim strActionType As String = ""
            strActionType = "Mail Delivery Error"

            ' The error text and a horizontal rule are placed before the original body, so readers
            ' of the entry see the cause first.
            strBodyText = objMailUtil.PrefixToHTML(strBodyText, strMailError & "<br><hr><br>")

            intActionCountN = objActionDetails.Update_AuditLog(intCallID, intLinkID, intSiteID, 19, 1, strActionType, "", strEmailTo, strEmailCC, strEmailBCC, strSubject, strBodyText, "", 0, 0, 0, 1)

            objActionDetails = Nothing
            strActionType = Nothing
            objMailUtil = Nothing

            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Mail Delivery Failure Audit Log Created, Action Count: " & intActionCountN.ToString)
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed To Log Mail Delivery Failure: " & ex.Source & " - " & ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' An empty name leaves the thread's culture and strCultureError unchanged. Otherwise both the
    ''' culture and the UI culture are set with user overrides ignored (the False argument), and an
    ''' unknown name stores the exception details in strCultureError instead of throwing. It always
    ''' returns True.
    ''' </summary>
    Public Function ChangeCulture(ByVal strCulture As String) As Boolean
        If strCulture <> "" Then
            strCultureError = ""
            Try
                Thread.CurrentThread.CurrentCulture = New CultureInfo(strCulture, False)
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(strCulture, False)
            Catch ex As Exception
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Logs memory figures for processes whose name matches the argument, dividing byte counts by
    ''' 1000. Example: 123456789 bytes is written as "123,457 Kb".
    ''' </summary>
    Private Sub ShowProcessStats(ByVal ProcessName As String)
        Dim intC As Integer = 0
        Try
            Dim myProcesses() As System.Diagnostics.Process
            myProcesses = System.Diagnostics.Process.GetProcessesByName(ProcessName)

            If myProcesses Is Nothing OrElse myProcesses.Length = 0 Then
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ERROR: Process is not running")
                Exit Sub
            End If

            For intC = 0 To myProcesses.Length - 1
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Virtual Memory Size: " & Format(myProcesses(intC).VirtualMemorySize64 / 1000, "#,##0") & " Kb")
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Private Memory Size: " & Format(myProcesses(intC).PrivateMemorySize64 / 1000, "#,##0") & " Kb")
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Non Paged System Memory Size: " & Format(myProcesses(intC).NonpagedSystemMemorySize64 / 1000, "#,##0") & " Kb")
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Paged Memory Size: " & Format(myProcesses(intC).PagedMemorySize64 / 1000, "#,##0") & " Kb")
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Paged System Memory Size: " & Format(myProcesses(intC).PagedSystemMemorySize64 / 1000, "#,##0") & " Kb")
            Next

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ShowProcessStats Error: " & ex.Source & " - " & ex.Message)
        End Try
    End Sub

End Class
