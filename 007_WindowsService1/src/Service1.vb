' Runs as a Windows service that does its work on a timer, configured from three sources: the app
' config file, a DSN value in the registry, and a GlobalSettings object loaded from the database.
' Main builds one Service1 and hands it to ServiceBase.Run, so the constructor runs first. It
' reads config flags, gets the connection string from the registry and loads GlobalSettings with
' it, then rotates and opens the log file and sets the culture and database date format. OnStart
' later copies the loaded settings into fields with defaults and clamps, sets the timer interval,
' and gives each data-access object the connection string; OnStop disables the timer. Read-only
' properties report assembly identity and attributes by reflection.
Imports System.ServiceProcess
Imports AlreRen.belroLor.Library
Imports System.Configuration 'Allows us to read the configuration file of the service
Imports System.Data ' MUST be imported to declare a DataSet
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32

Partial Public Class Service1

	Inherits System.ServiceProcess.ServiceBase


#Region " Component Designer generated code "

	''' <summary>
	''' Runs once when Main creates the service, before OnStart is called, so every setting read
	''' here is fixed for the life of the process. Order matters: the registry DSN must be read
	''' before LoadGlobalSettings, and the temp folder from those settings must be known before the
	''' log file can be rotated and created.
	''' </summary>
	Public Sub New()
		MyBase.New()

        'This call is required by the Windows.Forms Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Dim oAppReader As AppSettingsReader = New AppSettingsReader
        ' RegistryKeyName and the four contact-lookup keys below are read outside any Try, so each
        ' must exist in the config file and convert, or the constructor throws and the service is
        ' never created. A blank or all-space name falls back to the fixed path under
        ' HKEY_LOCAL_MACHINE.
        strRegistryKeyName = CType(oAppReader.GetValue("RegistryKeyName", GetType(System.String)), System.String)
        If strRegistryKeyName.Trim = "" Then
            strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        End If

        blnContactLookup = False
        ' GetValue has already converted the value to Int32, so only exactly 1 sets the flag; 0, 2
        ' or -1 leave it False.
        If IsNumeric(CType(oAppReader.GetValue("ContactLookup", GetType(System.Int32)), System.Int32)) Then
            If CType(oAppReader.GetValue("ContactLookup", GetType(System.Int32)), System.Int32) = 1 Then
                blnContactLookup = True
            End If
        End If

        strContactLookupDSN = CType(oAppReader.GetValue("ContactLookupDSN", GetType(System.String)), System.String)
        strContactLookupQuery = CType(oAppReader.GetValue("ContactLookupQuery", GetType(System.String)), System.String)
        strDomainLookupQuery = CType(oAppReader.GetValue("DomainLookupQuery", GetType(System.String)), System.String)


        blnEmailEmbeddedObjects = False
        Try
            ' Same rule as ContactLookup, but a missing or non-integer key is swallowed by the
            ' Catch and the flag stays False.
            If IsNumeric(CType(oAppReader.GetValue("EmailEmbeddedObjects", GetType(System.Int32)), System.Int32)) Then
                If CType(oAppReader.GetValue("EmailEmbeddedObjects", GetType(System.Int32)), System.Int32) = 1 Then
                    blnEmailEmbeddedObjects = True
                End If
            End If
        Catch ex As Exception
        End Try

        blnCheckEmailXML = False
        Try
            ' Only a value of 1 turns on the XML check; a missing or bad key leaves it False.
            If IsNumeric(CType(oAppReader.GetValue("CheckEmailXML", GetType(System.Int32)), System.Int32)) Then
                If CType(oAppReader.GetValue("CheckEmailXML", GetType(System.Int32)), System.Int32) = 1 Then
                    blnCheckEmailXML = True
                End If
            End If
        Catch ex As Exception
        End Try

        ' CreateSubKey opens the key or creates it when absent, which needs write access to
        ' HKEY_LOCAL_MACHINE. With no DSN value, GetValue returns Nothing and strConnect is
        ' treated as empty by the check in OnStart.
        Using oRegKey As RegistryKey = Registry.LocalMachine.CreateSubKey(strRegistryKeyName)
            strConnect = oRegKey.GetValue("DSN")
        End Using
        ' The connection string must be set before LoadGlobalSettings, which supplies every
        ' oGlobalSettings value read here and in OnStart.
        oGlobalSettings.ConnectionString = strConnect
        oGlobalSettings.LoadGlobalSettings()
        strTempFolder = oGlobalSettings.TempFolder
        ' Example: C:\Temp becomes C:\Temp\ and the folder is created, while C:\Temp\ is left as
        ' is and not created here. An empty TempFolder leaves the log name as the relative path
        ' BelroLorMailInLog.txt.
        If Len(strTempFolder) <> 0 Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
                Directory.CreateDirectory(strTempFolder)
            End If
        End If
        strDebugLogFileName = strTempFolder & "BelroLorMailInLog.txt"

        'Create a new log file on every cycle and back up the old one
        If File.Exists(strDebugLogFileName) Then
            ' File.Move fails if the target exists, so any old backup is deleted first and only
            ' one backup is kept. Removing the last 4 characters swaps the extension, for example
            ' "C:\Temp\BelroLorMailInLog.txt" becomes "C:\Temp\BelroLorMailInLog.bak". This runs
            ' in the constructor, so it happens once per service start.
            If File.Exists(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak") Then File.Delete(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
            File.Move(strDebugLogFileName, Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
        End If

        intMaxDownloadRetries = 0
        Try
            ' Read as a string so IsNumeric can reject text: "3" gives 3, while "abc" or a missing
            ' key gives 0.
            If IsNumeric(CType(oAppReader.GetValue("MaxDownloadRetries", GetType(System.String)), System.String)) Then
                intMaxDownloadRetries = CType(CType(oAppReader.GetValue("MaxDownloadRetries", GetType(System.String)), System.String), Integer)
            End If
        Catch ex As Exception
            intMaxDownloadRetries = 0
        End Try

        blnEnableDefaultTags = False
        Try
            If IsNumeric(CType(oAppReader.GetValue("EnableDefaultTags", GetType(System.String)), System.String)) Then
                ' Only a numeric value equal to 1 enables default tags; a missing key, text, or
                ' any other number leaves it False.
                If CType(CType(oAppReader.GetValue("EnableDefaultTags", GetType(System.String)), System.String), Integer) = 1 Then
                    blnEnableDefaultTags = True
                End If
            End If
        Catch ex As Exception
            blnEnableDefaultTags = False
        End Try

        intAttMode = 0
        Try
            If IsNumeric(CType(oAppReader.GetValue("AttMode", GetType(System.String)), System.String)) Then
                ' A numeric value such as "2" is stored as 2; a decimal such as "2.7" passes
                ' IsNumeric and is rounded by the Integer conversion to 3.
                intAttMode = CType(CType(oAppReader.GetValue("AttMode", GetType(System.String)), System.String), Integer)
            End If
        Catch ex As Exception
            intAttMode = 0
        End Try

        'Set Global Culture info
        strCulture = ""
        Try
            ' Trim makes a value of only spaces count as empty, and an empty culture is still
            ' passed to ChangeCulture.
            strCulture = CType(oAppReader.GetValue("Culture", GetType(System.String)), System.String).Trim
        Catch ex As Exception
            strCulture = ""
        End Try
        ChangeCulture(strCulture)

        strAppDBDateFormat = ""
        Try
            strAppDBDateFormat = CType(oAppReader.GetValue("DBDateFormat", GetType(System.String)), System.String).Trim
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try

        ' DBDateFormat is set through the DBTools type itself, so this format applies process-wide
        ' to every later DBTools caller.
        If strAppDBDateFormat = "" Then strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        AlreRen.belroLor.Library.DBTools.DBDateFormat = strAppDBDateFormat

        oAppReader = Nothing

        ' The critical error state starts cleared on every service start.
        blnCriticalError = False
        strCriticalError = ""

        ' The log is created only after the rotation above, so each start writes to a fresh file;
        ' Version supplies the assembly version for the banner.
        Logging.CreateLogFile(strDebugLogFileName)
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> ---- belroLorMailIn Version " & Version & " Starting ----")
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Setting Culture " & strCultureError)

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only a managed dispose releases the designer container; the base class is always told to
        ' dispose.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Constructing Service1 here triggers all the constructor work; ServiceBase.Run then
        ' blocks until the service stops.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    Friend WithEvents Timer1 As System.Timers.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 60000
        '
        'Service1
        '
        Me.ServiceName = "BelroLorMailIn"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ' Retrieves the name of the assembly
    Public ReadOnly Property AsmName() As String
        Get
            ' The simple assembly name, without version, culture or key token.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
        End Get
    End Property

    ' Retrieves the FullName of the assembly
    Public ReadOnly Property AsmFQName() As String
        Get
            ' FullName includes name, version, culture and public key token.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
        End Get
    End Property

    ' Retrieves the CodeBase of the Assembly
    Public ReadOnly Property CodeBase() As String
        Get
            ' The assembly location as a URI string rather than a plain file path.
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    ' Retrieves the Copyright attribute on the Assembly
    Public ReadOnly Property Copyright() As String
        Get
            Dim attrType As Type = GetType(System.Reflection.AssemblyCopyrightAttribute)

            ' Get the specific instance of this assembly
            Dim attrList() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attrType, False)
            ' attrList(0) requires the assembly to carry an AssemblyCopyrightAttribute; with none
            ' the array is empty and indexing it throws.
            Dim attr As System.Reflection.AssemblyCopyrightAttribute = CType(attrList(0), System.Reflection.AssemblyCopyrightAttribute)
            Return attr.Copyright
        End Get
    End Property

    ' Retrieves the Company attribute on the Assembly
    Public ReadOnly Property Company() As String
        Get
            Dim attrType As Type = GetType(System.Reflection.AssemblyCompanyAttribute)

            ' Get the specific instance of this assembly
            Dim attrList() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attrType, False)
            ' Throws in the same way if the assembly has no company attribute.
            Dim attr As System.Reflection.AssemblyCompanyAttribute = CType(attrList(0), System.Reflection.AssemblyCompanyAttribute)
            Return attr.Company
        End Get
    End Property

    ' Retrieves the Description attribute on the Assembly
    Public ReadOnly Property Description() As String
        Get
            Dim attrType As Type = GetType(System.Reflection.AssemblyDescriptionAttribute)

            ' Get the specific instance of this assembly
            Dim attrList() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attrType, False)
            ' Throws in the same way if the assembly has no description attribute.
            Dim attr As System.Reflection.AssemblyDescriptionAttribute = CType(attrList(0), System.Reflection.AssemblyDescriptionAttribute)
            Return attr.Description
        End Get
    End Property

    ' Retrieves the Product attribute on the Assembly
    Public ReadOnly Property Product() As String
        Get
            Dim attrType As Type = GetType(System.Reflection.AssemblyProductAttribute)

            ' Get the specific instance of this assembly
            Dim attrList() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attrType, False)
            ' Throws in the same way if the assembly has no product attribute.
            Dim attr As System.Reflection.AssemblyProductAttribute = CType(attrList(0), System.Reflection.AssemblyProductAttribute)
            Return attr.Product
        End Get
    End Property

    ' Retrieves the Title attribute on the Assembly
    Public ReadOnly Property Title() As String
        Get
            Dim attrType As Type = GetType(System.Reflection.AssemblyTitleAttribute)

            ' Get the specific instance of this assembly
            Dim attrList() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attrType, False)
            ' Throws in the same way if the assembly has no title attribute.
            Dim attr As System.Reflection.AssemblyTitleAttribute = CType(attrList(0), System.Reflection.AssemblyTitleAttribute)
            Return attr.Title
        End Get
    End Property

    ' Retrieves the Version of the assembly
    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    Private strSQL As String = String.Empty
    Private strConnect As String = String.Empty
    Private strPOP3Server As String = String.Empty
    Private strPOP3Profile As String = String.Empty
    Private strPOP3Password As String = String.Empty
    Private intPOP3Port As Integer = 0
    Private intPOP3Timeout As Integer = 0
    ''' <summary>
    ''' Starts True and is overwritten in OnStart from POP3SSL.
    ''' </summary>
    Private blnPOP3SSL As Boolean = True
    Private strTempFolder As String = String.Empty
    Private strErrorEmail As String = String.Empty
    Private intSiteID As Integer = 0
    Private intRegionID As Integer = 0
    Private intDefaultQueueID As Integer = 0
    Private intApplyDefaultQueue As Integer = 0
    Private intProcessMailBody As Integer = 0
    Private intPOP3QueueID As Integer = 0
    ''' <summary>
    ''' Holds 1 when MultiPOP3 is set, otherwise 0.
    ''' </summary>
    Private intMultiPOP3 As Integer = 0
    Private intMaxDownloadRetries As Integer = 0
    Private intDownloadRetries As Integer = 0

    ''' <summary>
    ''' Shared, so one settings instance serves the process; the constructor loads it and OnStart
    ''' only reads it.
    ''' </summary>
    Private Shared oGlobalSettings As GlobalSettings = New GlobalSettings()
    Private Utils As utils1 = New utils1()
    Private oQueueDetails As New QueueDetails()
    Private oOpenConfirmation As New OpenConfirmation()
    Private oCallDetails As New CallDetails()
    Private oMailUtil As New MailUtil()
    Private oActionDetails As New ActionDetails()
    Private oCallActionDetails1 As New CallActionDetails()
    ''' <summary>
    ''' A second, separate CallActionDetails instance; OnStart gives both the same connection
    ''' string.
    ''' </summary>
    Private oCallActionDetails2 As New CallActionDetails()
    Private oSystemTools As New SystemTools()

    Private objQDataSet As New DataSet
    Private objGroupDataSet As New DataSet
    Private objRBDataSet As New DataSet
    Private objCTDataSet As New DataSet
    Private objPOP3AccountsDataSet As New DataSet
    ''' <summary>
    ''' Reset to False in both OnStart and OnStop, so a new run never begins marked as busy.
    ''' </summary>
    Private blnProcessing As Boolean = False
    Private blnUpdateDueDateOnEmailUpdate As Boolean = False
    Private blnReOpenClosed As Boolean = False
    Private blnAppendAction As Boolean = False
    Private blnEmailEmbeddedObjects As Boolean = False
    Private blnCheckEmailXML As Boolean = False
    Private blnApplyCustomRoutingRules As Boolean = False
    Private blnEnableDefaultTags As Boolean = False
    Private intAttMode As Integer = 0

    Private strRegistryKeyName As String = String.Empty
    Private strCulture As String = String.Empty
    Private strCultureError As String = String.Empty
    Private strAppDBDateFormat As String = String.Empty

    'Log file name
    Private strDebugLogFileName As String = String.Empty

    'Proxy server
    Private strProxyURL As String = String.Empty
    Private strProxyPort As String = String.Empty
    Private strProxyUserName As String = String.Empty
    Private strProxyPassword As String = String.Empty
    Private strProxyDomain As String = String.Empty

    'System web service
    Private strSysServiceURL As String = String.Empty
    Private strSysServiceUserName As String = String.Empty
    Private strSysServicePassword As String = String.Empty
    Private strSysServiceDomain As String = String.Empty
    Private intSysServiceTimeout As Integer = 0

    ''' <summary>
    ''' Becomes 4096 whenever MaxLogFileSize is non-numeric or not positive.
    ''' </summary>
    Private intMaxFileSize As Integer = 0

    'Email Tags verification
    Private strRedirectTag As String = String.Empty
    ''' <summary>
    ''' Set to -1 when RedirectQueue is not numeric; otherwise it holds the queue ID from settings.
    ''' </summary>
    Private intRedirectQueue As Integer = 0

    Private blnContactLookup As Boolean = False
    Private strContactLookupDSN As String = String.Empty
    Private strContactLookupQuery As String = String.Empty
    Private strDomainLookupQuery As String = String.Empty

    'Critical error state
    Private blnCriticalError As Boolean = False
    Private strCriticalError As String = ""

    ' Processing can proceed
    Protected Overrides Sub OnStart(ByVal args() As String)

        'Get the service refresh or set to every 60 seconds
        Dim intServiceRefresh As Integer = 0
        ' Example: a refresh of 2 is raised to 5, giving 5000 ms; a non-numeric value becomes 60,
        ' giving 60000 ms, the same as the designer default.
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            intServiceRefresh = oGlobalSettings.ServiceRefresh
        Else
            intServiceRefresh = 60
        End If

        If intServiceRefresh < 5 Then
            intServiceRefresh = 5
        End If

        intServiceRefresh = intServiceRefresh * 1000
        Timer1.Interval = intServiceRefresh
        Timer1.Enabled = True
        blnProcessing = False

        Logging.WriteToLogFile(strDebugLogFileName, ">> Setting EasyMail License Keys")

        Quiksoft.EasyMail.POP3.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.Parse.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"

        strPOP3Server = oGlobalSettings.POP3Server
        strPOP3Profile = oGlobalSettings.POP3Profile
        strPOP3Password = oGlobalSettings.POP3Password
        intPOP3Port = oGlobalSettings.POP3Port
        blnPOP3SSL = oGlobalSettings.POP3SSL
        intPOP3Timeout = oGlobalSettings.POP3Timeout
        ' A negative POP3 timeout is clamped to 0.
        If intPOP3Timeout < 0 Then intPOP3Timeout = 0
        intMultiPOP3 = 0
        If oGlobalSettings.MultiPOP3 = True Then intMultiPOP3 = 1

        ' SiteID and Region fall back to 1 when not numeric.
        If IsNumeric(oGlobalSettings.SiteID) Then
            intSiteID = oGlobalSettings.SiteID
        Else
            intSiteID = 1
        End If

        If IsNumeric(oGlobalSettings.Region) Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        'Proxy server
        strProxyURL = oGlobalSettings.ProxyURL
        strProxyPort = oGlobalSettings.ProxyPort
        strProxyUserName = oGlobalSettings.ProxyUsername
        strProxyPassword = oGlobalSettings.ProxyPassword
        strProxyDomain = oGlobalSettings.ProxyDomain

        'System web service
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

        ' Normalized again but not created here; the constructor already created the folder when a
        ' trailing backslash was missing.
        strTempFolder = oGlobalSettings.TempFolder
        If Len(strTempFolder) <> 0 Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
        End If

        strErrorEmail = oGlobalSettings.ErrorEmail

        ' DefaultQueue and ProcessMailBody both fall back to 0 when not numeric.
        If IsNumeric(oGlobalSettings.DefaultQueue) Then
            intDefaultQueueID = oGlobalSettings.DefaultQueue
        Else
            intDefaultQueueID = 0
        End If

        If IsNumeric(oGlobalSettings.ProcessMailBody) Then
            intProcessMailBody = oGlobalSettings.ProcessMailBody
        Else
            intProcessMailBody = 0
        End If

        intApplyDefaultQueue = 0
        ' The boolean setting is stored as the integer flag 1 or 0.
        If oGlobalSettings.ApplyDefaultQueue = True Then intApplyDefaultQueue = 1

        blnUpdateDueDateOnEmailUpdate = False
        If oGlobalSettings.UpdateDueDateOnEmailUpdate = True Then blnUpdateDueDateOnEmailUpdate = True

        'Re-open closed Queue
        blnReOpenClosed = False
        If oGlobalSettings.ReOpenClosed = True Then blnReOpenClosed = True

        blnApplyCustomRoutingRules = False
        If oGlobalSettings.ApplyCustomRoutingRules = True Then blnApplyCustomRoutingRules = True


        If IsNumeric(oGlobalSettings.MaxLogFileSize) Then
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then intMaxFileSize = 4096
        Else
            intMaxFileSize = 4096
        End If

        blnAppendAction = False
        If oGlobalSettings.AppendTask = True Then
            blnAppendAction = True
        End If

        'Email Tags verification
        strRedirectTag = oGlobalSettings.RedirectTag
        If IsNumeric(oGlobalSettings.RedirectQueue) Then
            intRedirectQueue = oGlobalSettings.RedirectQueue
        Else
            intRedirectQueue = -1
        End If

        'Establish the database connection defined in the config file
        If strConnect <> "" Then
            Logging.WriteToLogFile(strDebugLogFileName, ">> Setting database connection string")
            oQueueDetails.ConnectionString = strConnect
            oOpenConfirmation.ConnectionString = strConnect
            oCallDetails.ConnectionString = strConnect
            oMailUtil.ConnectionString = strConnect
            oCallActionDetails1.ConnectionString = strConnect
            oCallActionDetails2.ConnectionString = strConnect
            oActionDetails.ConnectionString = strConnect

            'If we dont have a temp folder or pop3 profile then log it
            If strPOP3Profile = "" OrElse strTempFolder = "" Then
                Logging.WriteToLogFile(strDebugLogFileName, ">> POP3 Server not available")
            End If
        End If

        Logging.WriteToLogFile(strDebugLogFileName, ">> belroLorMailIn service has started")

    End Sub

	' No processing occurs
	Protected Overrides Sub OnStop()
        ' Disabling a System.Timers.Timer stops new Elapsed events, but a handler already running
        ' on a pool thread is not interrupted.
        Timer1.Enabled = False
        Logging.WriteToLogFile(strDebugLogFileName, ">> ---- belroLorMailIn Stopping ----")
        blnProcessing = False
    End Sub
End Class
