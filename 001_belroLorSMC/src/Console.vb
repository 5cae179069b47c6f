' Declares the state and controls of a Windows Forms console window. Connection and settings
' values sit in public Shared fields, so any code can read or change them as Console.fieldName
' without a form instance, and every instance sees the same values. Per-form working state, such
' as the settings table, a worker thread reference and a process reference, is held in instance
' fields. The constructor builds the controls through InitializeComponent, and Dispose releases
' the designer's component container before base cleanup.
Imports System.ServiceProcess
Imports System.Data.SqlClient

Partial Public Class Console
    Inherits System.Windows.Forms.Form

#Region "Class Variable Declarations"

    ''' <summary>
    ''' Shared field initializers run once, when the type is initialized, before the first shared
    ''' access or instance creation, so every form shares this one settings object.
    ''' </summary>
    Public Shared oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Starts empty and stays empty until some code assigns it, so code that reads it must handle
    ''' "" as "not yet built".
    ''' </summary>
    Public Shared strConnectionString As String = ""
    ''' <summary>
    ''' Default authentication mode; because it is Shared, a change made through one form is seen by
    ''' every other reader.
    ''' </summary>
    Public Shared strAuthenticationType As String = "WinNT"
    ''' <summary>
    ''' Read once at type initialization from the running executable's folder, so it does not follow
    ''' later changes to the working directory.
    ''' </summary>
    Public Shared strBasePath As String = Application.StartupPath
    ''' <summary>
    ''' Both load flags start False in every run and are only set by assignment, so they describe
    ''' work done since startup.
    ''' </summary>
    Public Shared blnSettingsLoaded As Boolean = False
    Public Shared blnDSNLoaded As Boolean = False
    ''' <summary>
    ''' "(local)" is the SQL Server alias for the default instance on this machine, used until a
    ''' server name is assigned.
    ''' </summary>
    Public Shared strServerName As String = "(local)"
    Public Shared strBelroLorDatabase As String = ""
    Public Shared strDatabase As String = ""
    Public Shared strUsername As String = ""
    Public Shared strPassword As String = ""
    ''' <summary>
    ''' Each form owns its own empty table named "AppSettings"; it has no columns until code adds
    ''' them.
    ''' </summary>
    Private objDataTable As DataTable = New DataTable("AppSettings")
    ''' <summary>
    ''' Nothing until a thread is created and assigned, so code must check it before calling Join,
    ''' Abort or IsAlive.
    ''' </summary>
    Private objThread As Threading.Thread
    ''' <summary>
    ''' Shared Integer, so it starts at 0 and holds one value across all forms.
    ''' </summary>
    Public Shared intActionID As Integer
    ''' <summary>
    ''' Class-level Dim fields are Private to this form; this string starts as Nothing, not "".
    ''' </summary>
    Dim strErrorMessage As String
    ''' <summary>
    ''' Holds a Process reference only after one is assigned; it is Nothing before that.
    ''' </summary>
    Dim oSQLProcess As Process
    ''' <summary>
    ''' Starts as "" rather than Nothing, so string comparisons on it work before any file is
    ''' chosen.
    ''' </summary>
    Dim strCurrentOutputFile As String = ""

    ''' <summary>
    ''' Instance ArrayList that starts empty; it holds untyped items, so reads need a cast back to
    ''' the stored type.
    ''' </summary>
    Dim aryOriginalTabs As New ArrayList
    ''' <summary>
    ''' Starts False for each form; it is only changed by assignment in code.
    ''' </summary>
    Private blnPopulatingTabs As Boolean = False

    ''' <summary>
    ''' Binds directly to the Win32 Sleep export in kernel32; calling it on the UI thread freezes
    ''' the window for the whole wait, because no messages are pumped.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)
#End Region

    ''' <summary>
    ''' Fields declared WithEvents are Nothing until assigned; any method with a Handles clause for
    ''' one of them is attached only when a control is assigned to that field.
    ''' </summary>
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents chkRemConnect As System.Windows.Forms.CheckBox
    Friend WithEvents btnCRMMailOutStop As System.Windows.Forms.Button
    Friend WithEvents btnCRMMailOutStart As System.Windows.Forms.Button
    Friend WithEvents btnCRMMailOut As System.Windows.Forms.Button
    Friend WithEvents lblCRMMailOut As System.Windows.Forms.Label
    Friend WithEvents lblCRMEmailToSend As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutBelroLorSMCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtConnString As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
#Region " Windows Forms Designer generated code "

    ''' <summary>
    ''' The base Form constructor runs first, then InitializeComponent; until that call returns, the
    ''' WithEvents control fields can still be Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only when disposing is True, meaning an explicit Dispose
        ' call rather than finalization; the Nothing check covers a form whose container was never
        ' created.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs whatever the value of disposing, so the base Form always frees its own window
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblUpgrade As System.Windows.Forms.LinkLabel
    Friend WithEvents lblConfig As System.Windows.Forms.LinkLabel
    Friend WithEvents lblNewInstall As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents IntroPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
#End Region

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabConnection As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtConnectLog As System.Windows.Forms.TextBox
    Friend WithEvents ScriptPanel As System.Windows.Forms.Panel
    Friend WithEvents btnExecuteScripts As System.Windows.Forms.Button
    Friend WithEvents txtDataScript As System.Windows.Forms.TextBox
    Friend WithEvents txtStructScript As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtXMLScript As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents btnBrowserXML As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ConnectPanel As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents radWinNT As System.Windows.Forms.RadioButton
    Friend WithEvents radUserpass As System.Windows.Forms.RadioButton
    Friend WithEvents TabDatabase As System.Windows.Forms.TabPage
    Friend WithEvents TabApplication As System.Windows.Forms.TabPage
    Friend WithEvents TabSystem As System.Windows.Forms.TabPage
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnScheduler As System.Windows.Forms.Button
    Friend WithEvents btnMailOut As System.Windows.Forms.Button
    Friend WithEvents btnMailIn As System.Windows.Forms.Button
    Friend WithEvents btnUpdateKey As System.Windows.Forms.Button
    Friend WithEvents lblScheduler As System.Windows.Forms.Label
    Friend WithEvents lblMailOut As System.Windows.Forms.Label
    Friend WithEvents lblMailIn As System.Windows.Forms.Label
    Friend WithEvents lblEmailToSend As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblNumQueues As System.Windows.Forms.Label
    Friend WithEvents lblNumUsers As System.Windows.Forms.Label
    Friend WithEvents lblLicenseType As System.Windows.Forms.Label
    Friend WithEvents lblLicKey As System.Windows.Forms.TextBox

    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TabWinServices As System.Windows.Forms.TabPage
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtServicesLog As System.Windows.Forms.TextBox
    Friend WithEvents txtWinsInstaller As System.Windows.Forms.TextBox
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblInstallMail As System.Windows.Forms.LinkLabel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents lnkAlreRen As System.Windows.Forms.LinkLabel
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents btnMailInStart As System.Windows.Forms.Button
    Friend WithEvents btnMailInStop As System.Windows.Forms.Button
    Friend WithEvents btnMailOutStop As System.Windows.Forms.Button
    Friend WithEvents btnMailOutStart As System.Windows.Forms.Button
    Friend WithEvents btnSchedulerStop As System.Windows.Forms.Button
    Friend WithEvents btnSchedulerStart As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents ImageProgress As System.Windows.Forms.PictureBox
    Friend WithEvents txtScriptDBName As System.Windows.Forms.TextBox
    Friend WithEvents pnlDBName As System.Windows.Forms.Panel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    ''' <summary>
    ''' Public event for outside subscribers; RaiseEvent with no handlers attached does nothing, so
    ''' raising it never needs a null check.
    ''' </summary>
    Public Event eventScriptComplete As eventScriptCompleteEventHandler
End Class
