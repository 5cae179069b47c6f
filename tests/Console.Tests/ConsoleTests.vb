Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports belroLor_SMC
Imports Xunit

''' <summary>
''' The System Management Console's jobs, run from its window (the handlers the buttons and links start)
''' against the helpdesk database on the SQL Server stand-in.
''' </summary>
Public Class ConsoleTests
    Implements IClassFixture(Of ConsoleUi)

    ''' <summary>
    ''' One ConsoleUi is shared by all tests of this class, so they share one console window and the
    ''' console's shared fields such as strConnectionString.
    ''' </summary>
    Private ReadOnly ui As ConsoleUi
    Private Shared ReadOnly strConnect As String = StandIn.ConnectionString("BelroLor")
    Private Shared ReadOnly strServer As String = "127.0.0.1," & StandIn.Port()

    Public Sub New(ByVal objUi As ConsoleUi)
        ui = objUi
    End Sub

    ''' <summary>
    ''' Looks up a control by name under objParent, or under the console's form when no parent is
    ''' given.
    ''' </summary>
    Private Function Find(Of T As Control)(ByVal strName As String, Optional ByVal objParent As Control = Nothing) As T
        Return ConsoleUi.Find(Of T)(If(objParent, ui.Form), strName)
    End Function

    ''' <summary>A component of a form or control that is no control (a file dialog), by its field name.</summary>
    Private Shared Function Member(Of T)(ByVal objOwner As Object, ByVal strName As String) As T
        ' Uses a non-public instance property, not a field. GetProperty returns Nothing for an
        ' unknown name, so a wrong name ends in a NullReferenceException.
        Return CType(objOwner.GetType().GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objOwner), T)
    End Function

    ''' <summary>Picks an action link, fills the connection fields with a SQL login and clicks Test Connection.</summary>
    Private Sub Connect(ByVal strLink As String, ByVal strServerName As String, ByVal strDatabase As String)
        ' The whole sequence runs in one ui.Run call. The link chooses which action the connection
        ' is for. When strDatabase is Nothing, txtDatabase is left as it is, which the
        ' new-installation test relies on.
        ui.Run(Sub()
                   ConsoleUi.ClickLink(Find(Of LinkLabel)(strLink))
                   Find(Of TextBox)("txtServerName").Text = strServerName
                   Find(Of RadioButton)("radUserpass").Checked = True
                   Find(Of TextBox)("txtUsername").Text = "sa"
                   Find(Of TextBox)("txtPassword").Text = "sa"
                   If strDatabase IsNot Nothing Then Find(Of TextBox)("txtDatabase").Text = strDatabase
                   Find(Of Button)("Button1").PerformClick()
               End Sub)
    End Sub

    Private Sub ShowTab(ByVal strTab As String)
        ui.Run(Sub() Find(Of TabControl)("TabControl1").SelectedTab = Find(Of TabPage)(strTab))
    End Sub

    <Fact>
    Public Sub Connect_ShowsTheErrorForAWrongServer_ThenConnectsAndShowsTheSettingsTabs()
        ' FreePort gives a port where nothing listens, so the connection must fail, and only the
        ' first tab page may be present.
        Connect("lblConfig", "127.0.0.1," & StandIn.FreePort(), "BelroLor")
        ui.Run(Sub()
                   Assert.Contains("Connection failed", Find(Of TextBox)("txtConnectLog").Text)
                   Assert.Equal(1, Find(Of TabControl)("TabControl1").TabPages.Count)
               End Sub)

        Connect("lblConfig", strServer, "BelroLor")
        ui.Run(Sub()
                   Assert.Equal("Server=" & strServer & ";Database=BelroLor;User Id=sa;Password=sa", belroLor_SMC.Console.strConnectionString)
                   Assert.Equal("BelroLor", belroLor_SMC.Console.strDatabase)
                   Assert.Contains(Find(Of TabPage)("TabSystem"), Find(Of TabControl)("TabControl1").TabPages.Cast(Of TabPage))
               End Sub)
    End Sub

    <Fact>
    Public Sub NewInstallation_CreatesTheDatabaseFromTheScriptsThroughOsql_AndConnectsToIt()
        ' The scripts are copied into the console's own SQLScripts folder, so the checked-in files
        ' are never touched by the run.
        Dim strScripts As String = Path.Combine(ui.BasePath, "SQLScripts")
        Directory.CreateDirectory(strScripts)
        For Each strFile As String In Directory.GetFiles(Path.Combine(StandIn.RepoRoot(), "Database", "BelroLor"))
            File.Copy(strFile, Path.Combine(strScripts, Path.GetFileName(strFile)))
        Next

        Connect("lblNewInstall", strServer, Nothing)
        ' The file to answer OpenFileDialog1 with is set before the click on btnBrowserXML that
        ' shows that dialog.
        ui.OpenFile(Member(Of FileDialog)(ui.Form, "OpenFileDialog1"), Path.Combine(strScripts, "dbcreate.xml"))
        ui.Run(Sub()
                   Assert.True(Find(Of Panel)("ScriptPanel").Visible)
                   Find(Of Button)("btnBrowserXML").PerformClick()
                   Assert.Equal("belrolor_struct.sql", Find(Of TextBox)("txtStructScript").Text)
                   Find(Of TextBox)("txtScriptDBName").Text = "SmcNew"
                   Find(Of Button)("btnExecuteScripts").PerformClick()
               End Sub)
        ' Polls for up to 90 s, because the scripts are still running when the click returns. Done
        ' means the connection string names SmcNew and the user count label is filled.
        ui.WaitFor(Function() belroLor_SMC.Console.strConnectionString.Contains("Database=SmcNew") AndAlso Find(Of Label)("lblNumUsers").Text <> "", 90, "the new database")

        Dim strNew As String = strConnect.Replace("Database=BelroLor", "Database=SmcNew")
        ' The new database is expected to hold two users after the scripts run, and the label must
        ' show the same count.
        Assert.Equal(2, CInt(StandIn.RunSql(strNew, "SELECT COUNT(*) FROM tbl_Users")))
        ui.Run(Sub()
                   Assert.Contains("Database permission setup successfully!", Find(Of TextBox)("txtConnectLog").Text)
                   Assert.Equal("2", Find(Of Label)("lblNumUsers").Text)
               End Sub)
        ' The scripts are back as they were, placeholders and all.
        Assert.Contains("<BELROLOR_DBNAME>", File.ReadAllText(Path.Combine(strScripts, "belrolor_struct.sql")))
        Assert.Contains("<LOGINNAME>", File.ReadAllText(Path.Combine(strScripts, "GrantPermissions_ForRemote.sql")))
        ' No .bak files may be left in the scripts folder after the run.
        Assert.Empty(Directory.GetFiles(strScripts, "*.bak"))
    End Sub

    <Fact>
    Public Sub Refresh_ShowsLicenceUsersQueuesMailWaitingAndServiceRuns()
        ' The label is compared with datRun.ToString(), so both sides are formatted with the same
        ' current culture.
        Dim datRun As Date = #1/2/2024 3:04:05 AM#
        StandIn.RunSql(strConnect, "UPDATE tbl_ServiceState SET BelroLorScheduler = @p0 WHERE RecID = 1", datRun)
        Connect("lblConfig", strServer, "BelroLor")
        ShowTab("TabSystem")
        ui.Run(Sub() Find(Of Button)("btnRefresh").PerformClick())

        ui.Run(Sub()
                   Assert.Equal("Unlicensed", Find(Of Label)("lblLicenseType").Text)
                   ' Expected counts are read from the database when the assertion runs, so the
                   ' test holds for whatever rows the seed data contains.
                   Assert.Equal(CStr(StandIn.RunSql(strConnect, "SELECT COUNT(*) FROM tbl_Users")), Find(Of Label)("lblNumUsers").Text)
                   Assert.Equal(CStr(StandIn.RunSql(strConnect, "SELECT COUNT(*) FROM tbl_Queues")), Find(Of Label)("lblNumQueues").Text)
                   Assert.Equal(CStr(StandIn.RunSql(strConnect, "SELECT COUNT(*) FROM tbl_CallAudit WHERE SendMail = 1")), Find(Of Label)("lblEmailToSend").Text)
                   Assert.Equal(datRun.ToString(), Find(Of Label)("lblScheduler").Text)
                   Assert.Equal("Never", Find(Of Label)("lblMailIn").Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub StartAndStop_RunAServiceThroughScriptsService_AndFlipItsButtons()
        ' The service manager's stand-in runs scripts/service, which starts the stand-ins it needs on ports of its own.
        Dim strRun As String = Path.Combine(ui.BasePath, "run")
        ' Fresh ports, the run folder and the checkout root are set on the test process.
        ' Process.Start passes its environment on to child processes, so scripts/service sees
        ' them.
        For Each strName As String In {"SQL_PORT", "SMTP_PORT", "POP3_PORT"}
            Environment.SetEnvironmentVariable(strName, CStr(StandIn.FreePort()))
        Next
        Environment.SetEnvironmentVariable("ENTERPRISE_RUN", strRun)
        Environment.SetEnvironmentVariable("ENTERPRISE_ROOT", StandIn.RepoRoot())
        Connect("lblConfig", strServer, "BelroLor")
        ShowTab("TabSystem")
        Try
            ui.Run(Sub() Find(Of Button)("btnSchedulerStart").PerformClick())
            ' scheduler.pid is read right after the click. An existing /proc/<pid> folder means
            ' that process is still alive.
            Dim strPid As String = File.ReadAllText(Path.Combine(strRun, "scheduler.pid")).Trim()
            Assert.True(Directory.Exists("/proc/" & strPid))
            ui.Run(Sub()
                       Assert.False(Find(Of Button)("btnSchedulerStart").Enabled)
                       Assert.True(Find(Of Button)("btnSchedulerStop").Enabled)
                       Find(Of Button)("btnSchedulerStop").PerformClick()
                       Assert.True(Find(Of Button)("btnSchedulerStart").Enabled)
                       Assert.False(Find(Of Button)("btnSchedulerStop").Enabled)
                   End Sub)
            ' The process is given up to 10 s to go away after Stop.
            Assert.True(SpinWait.SpinUntil(Function() Not Directory.Exists("/proc/" & strPid), 10000))
        Finally
            Process.Start(New ProcessStartInfo(Path.Combine(StandIn.RepoRoot(), "scripts/service"), "stop scheduler") With {.UseShellExecute = False}).WaitForExit()
            Process.Start(New ProcessStartInfo(Path.Combine(StandIn.RepoRoot(), "scripts/standins"), "stop") With {.UseShellExecute = False}).WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub ApplyKey_RefusesAWrongKeyWithTheConsolesMessage()
        Connect("lblConfig", strServer, "BelroLor")
        ShowTab("TabSystem")
        ' Messages is cleared so the assertion below sees only what this click produced.
        ui.Messages.Clear()
        ui.Run(Sub()
                   Find(Of TextBox)("lblLicKey").Text = "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY"
                   Find(Of Button)("btnUpdateKey").PerformClick()
               End Sub)

        Assert.Contains("Invalid license key provided. Cannot update!", ui.Messages)
        ' RunSql yields DBNull for a NULL column, so a refused key leaves LicenseKey unset.
        Assert.True(IsDBNull(StandIn.RunSql(strConnect, "SELECT LicenseKey FROM tbl_SystemSettings WHERE RecNum = 1")))
    End Sub

    <Fact>
    Public Sub ApplicationSettings_LoadsEditsAndSavesTextListAndConnectionSettings()
        Connect("lblConfig", strServer, "BelroLor")
        ShowTab("TabApplication")
        ui.Messages.Clear()
        ui.Run(Sub()
                   ' The settings editor is the first control of the tab. Each child of the tree's
                   ' first node is named after a setting, and selecting one shows its
                   ' GroupBox_<name>.
                   Dim objSettings As Control = Find(Of TabPage)("TabApplication").Controls(0)
                   Dim objTree As TreeView = Find(Of TreeView)("TreeView1", objSettings)
                   Find(Of Button)("btnLoadSettings", objSettings).PerformClick()
                   Dim SelectSetting = Function(strName As String) As Control
                                           objTree.SelectedNode = objTree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = strName)
                                           Return Find(Of GroupBox)("GroupBox_" & strName, objSettings)
                                       End Function

                   ' The editor for a setting is the second child of the group box's first child.
                   Dim objTempFolder As TextBox = SelectSetting("tempfolder").Controls(0).Controls(1)
                   Assert.Equal("/tmp/BelroLor/", objTempFolder.Text)
                   objTempFolder.Text = "/tmp/smc-settings/"
                   Dim objSSL As ComboBox = SelectSetting("pop3ssl").Controls(0).Controls(1)
                   Assert.Equal("No", objSSL.SelectedItem.ToString())
                   objSSL.SelectedIndex = 0
                   Dim objForms As Control = SelectSetting("fctdsn")
                   Assert.Equal("VFCT", Find(Of TextBox)("txtDatabase", objForms).Text)
                   Find(Of TextBox)("txtDatabase", objForms).Text = "VFCT2"
                   Find(Of Button)("btnApply", objSettings).PerformClick()
               End Sub)

        Assert.Contains("Application settings updated successfully .", ui.Messages)
        ' tempfolder and pop3ssl are stored in Value1. For fctdsn, Value2 holds the database and
        ' Value3 the login, which is "sa" from the console's connection.
        Assert.Equal("/tmp/smc-settings/", StandIn.RunSql(strConnect, "SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = 'tempfolder'"))
        Assert.Equal("True", StandIn.RunSql(strConnect, "SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = 'pop3ssl'"))
        Assert.Equal("VFCT2", StandIn.RunSql(strConnect, "SELECT Value2 FROM tbl_ApplicationSettings WHERE Name = 'fctdsn'"))
        Assert.Equal("sa", StandIn.RunSql(strConnect, "SELECT Value3 FROM tbl_ApplicationSettings WHERE Name = 'fctdsn'"))
    End Sub

    <Fact>
    Public Sub DatabaseSettings_PointTheRegistryDsnAndWebConfigAtTheConnection_WithBackups()
        ' Matches the layout that ServiceRun writes: LocalMachine followed by the lower-cased key
        ' path. Old values are written here and in web.config so their backups can be checked.
        Dim strKey As String = Path.Combine(ui.RegistryFolder, "LocalMachine", "software", "alreren", "belrolor")
        Directory.CreateDirectory(strKey)
        File.WriteAllText(Path.Combine(strKey, "values.xml"), "<values><value name=""DSN"" type=""string"">Server=old;Database=Old</value></values>")
        Dim strWebConfig As String = Path.Combine(ui.BasePath, "web.config")
        File.WriteAllText(strWebConfig, "<configuration><connectionStrings><add name=""SqlServerConnectionString"" connectionString=""Server=oldweb"" /></connectionStrings></configuration>")

        Connect("lblConfig", strServer, "BelroLor")
        ShowTab("TabDatabase")
        Dim objDatabaseSettings As Control = Nothing
        ui.Run(Sub() objDatabaseSettings = Find(Of TabPage)("TabDatabase").Controls(0))
        ' The file is set before btnConfigBrowse shows the dialog.
        ui.OpenFile(Member(Of FileDialog)(objDatabaseSettings, "OpenFileDialog1"), strWebConfig)
        ui.Run(Sub()
                   ' Each Apply button becomes enabled only after its matching DSN or browse
                   ' button has been clicked.
                   Find(Of Button)("btnRegDSN", objDatabaseSettings).PerformClick()
                   Assert.True(Find(Of Button)("btnRegApply", objDatabaseSettings).Enabled)
                   Find(Of Button)("btnRegApply", objDatabaseSettings).PerformClick()
                   Find(Of Button)("btnConfigBrowse", objDatabaseSettings).PerformClick()
                   Assert.True(Find(Of Button)("btnWebApply", objDatabaseSettings).Enabled)
                   Find(Of Button)("btnWebApply", objDatabaseSettings).PerformClick()
               End Sub)

        ' The registry DSN and web.config must now hold the console's connection string. Single
        ' requires exactly one backup of each, holding the old values, in the Backup folder under
        ' BasePath.
        Dim strNow As String = belroLor_SMC.Console.strConnectionString
        Assert.Contains(">" & strNow & "<", File.ReadAllText(Path.Combine(strKey, "values.xml")))
        Assert.Contains("""DSN""=""Server=old;Database=Old""", File.ReadAllText(Directory.GetFiles(Path.Combine(ui.BasePath, "Backup"), "belroLor_local_*.reg").Single()))
        Assert.Contains("connectionString=""" & strNow & """", File.ReadAllText(strWebConfig))
        Assert.Contains("Server=oldweb", File.ReadAllText(Directory.GetFiles(Path.Combine(ui.BasePath, "Backup"), "Web_*.config").Single()))
    End Sub
End Class
