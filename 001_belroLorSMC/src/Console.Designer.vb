Partial Class Console
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Console))
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.lnkAlreRen = New System.Windows.Forms.LinkLabel
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblInstallMail = New System.Windows.Forms.LinkLabel
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.lblUpgrade = New System.Windows.Forms.LinkLabel
        Me.lblConfig = New System.Windows.Forms.LinkLabel
        Me.lblNewInstall = New System.Windows.Forms.LinkLabel
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.Label19 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.IntroPanel = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabConnection = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtConnectLog = New System.Windows.Forms.TextBox
        Me.ScriptPanel = New System.Windows.Forms.Panel
        Me.pnlDBName = New System.Windows.Forms.Panel
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtScriptDBName = New System.Windows.Forms.TextBox
        Me.btnExecuteScripts = New System.Windows.Forms.Button
        Me.txtDataScript = New System.Windows.Forms.TextBox
        Me.txtStructScript = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.txtXMLScript = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.btnBrowserXML = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.ImageProgress = New System.Windows.Forms.PictureBox
        Me.ConnectPanel = New System.Windows.Forms.Panel
        Me.txtConnString = New System.Windows.Forms.TextBox
        Me.chkRemConnect = New System.Windows.Forms.CheckBox
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.radUserpass = New System.Windows.Forms.RadioButton
        Me.radWinNT = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDatabase = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.TabWinServices = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.txtServicesLog = New System.Windows.Forms.TextBox
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.btnRun = New System.Windows.Forms.Button
        Me.txtWinsInstaller = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.TabDatabase = New System.Windows.Forms.TabPage
        Me.TabApplication = New System.Windows.Forms.TabPage
        Me.TabSystem = New System.Windows.Forms.TabPage
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnCRMMailOutStop = New System.Windows.Forms.Button
        Me.btnCRMMailOutStart = New System.Windows.Forms.Button
        Me.btnCRMMailOut = New System.Windows.Forms.Button
        Me.lblCRMMailOut = New System.Windows.Forms.Label
        Me.lblCRMEmailToSend = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnSchedulerStop = New System.Windows.Forms.Button
        Me.btnSchedulerStart = New System.Windows.Forms.Button
        Me.btnMailOutStop = New System.Windows.Forms.Button
        Me.btnMailOutStart = New System.Windows.Forms.Button
        Me.btnMailInStop = New System.Windows.Forms.Button
        Me.btnMailInStart = New System.Windows.Forms.Button
        Me.btnScheduler = New System.Windows.Forms.Button
        Me.btnMailOut = New System.Windows.Forms.Button
        Me.btnMailIn = New System.Windows.Forms.Button
        Me.btnUpdateKey = New System.Windows.Forms.Button
        Me.lblScheduler = New System.Windows.Forms.Label
        Me.lblMailOut = New System.Windows.Forms.Label
        Me.lblMailIn = New System.Windows.Forms.Label
        Me.lblEmailToSend = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.lblNumQueues = New System.Windows.Forms.Label
        Me.lblNumUsers = New System.Windows.Forms.Label
        Me.lblLicenseType = New System.Windows.Forms.Label
        Me.lblLicKey = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutBelroLorSMCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel3.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel11.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel12.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabConnection.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ScriptPanel.SuspendLayout()
        Me.pnlDBName.SuspendLayout()
        CType(Me.ImageProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectPanel.SuspendLayout()
        Me.TabWinServices.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabSystem.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.lnkAlreRen)
        Me.Panel3.Controls.Add(Me.StatusBar1)
        Me.Panel3.Controls.Add(Me.Panel7)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 552)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(882, 24)
        Me.Panel3.TabIndex = 1
        '
        'lnkAlreRen
        '
        Me.lnkAlreRen.Location = New System.Drawing.Point(115, 5)
        Me.lnkAlreRen.Name = "lnkAlreRen"
        Me.lnkAlreRen.Size = New System.Drawing.Size(100, 16)
        Me.lnkAlreRen.TabIndex = 4
        Me.lnkAlreRen.TabStop = True
        Me.lnkAlreRen.Text = "AlreRen Pty Ltd"
        '
        'StatusBar1
        '
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusBar1.Location = New System.Drawing.Point(0, 0)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(882, 24)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 2
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 882
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Panel7.Size = New System.Drawing.Size(882, 24)
        Me.Panel7.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.lblInstallMail)
        Me.Panel1.Controls.Add(Me.PictureBox3)
        Me.Panel1.Controls.Add(Me.lblUpgrade)
        Me.Panel1.Controls.Add(Me.lblConfig)
        Me.Panel1.Controls.Add(Me.lblNewInstall)
        Me.Panel1.Controls.Add(Me.Panel11)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(7, 5, 7, 7)
        Me.Panel1.Size = New System.Drawing.Size(184, 528)
        Me.Panel1.TabIndex = 2
        '
        'lblInstallMail
        '
        Me.lblInstallMail.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblInstallMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblInstallMail.Image = CType(resources.GetObject("lblInstallMail.Image"), System.Drawing.Image)
        Me.lblInstallMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblInstallMail.LinkArea = New System.Windows.Forms.LinkArea(8, 23)
        Me.lblInstallMail.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblInstallMail.LinkColor = System.Drawing.Color.Black
        Me.lblInstallMail.Location = New System.Drawing.Point(16, 72)
        Me.lblInstallMail.Name = "lblInstallMail"
        Me.lblInstallMail.Size = New System.Drawing.Size(152, 23)
        Me.lblInstallMail.TabIndex = 7
        Me.lblInstallMail.TabStop = True
        Me.lblInstallMail.Text = "        Install Mail Components"
        Me.lblInstallMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblInstallMail.UseCompatibleTextRendering = True
        Me.lblInstallMail.VisitedLinkColor = System.Drawing.Color.Black
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox3.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(7, 516)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(170, 1)
        Me.PictureBox3.TabIndex = 6
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'lblUpgrade
        '
        Me.lblUpgrade.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblUpgrade.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblUpgrade.Image = CType(resources.GetObject("lblUpgrade.Image"), System.Drawing.Image)
        Me.lblUpgrade.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUpgrade.LinkArea = New System.Windows.Forms.LinkArea(8, 15)
        Me.lblUpgrade.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblUpgrade.LinkColor = System.Drawing.Color.Black
        Me.lblUpgrade.Location = New System.Drawing.Point(16, 120)
        Me.lblUpgrade.Name = "lblUpgrade"
        Me.lblUpgrade.Size = New System.Drawing.Size(152, 23)
        Me.lblUpgrade.TabIndex = 5
        Me.lblUpgrade.TabStop = True
        Me.lblUpgrade.Text = "        Upgrade"
        Me.lblUpgrade.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUpgrade.UseCompatibleTextRendering = True
        Me.lblUpgrade.VisitedLinkColor = System.Drawing.Color.Black
        '
        'lblConfig
        '
        Me.lblConfig.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblConfig.Image = CType(resources.GetObject("lblConfig.Image"), System.Drawing.Image)
        Me.lblConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConfig.LinkArea = New System.Windows.Forms.LinkArea(8, 17)
        Me.lblConfig.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblConfig.LinkColor = System.Drawing.Color.Black
        Me.lblConfig.Location = New System.Drawing.Point(16, 96)
        Me.lblConfig.Name = "lblConfig"
        Me.lblConfig.Size = New System.Drawing.Size(152, 23)
        Me.lblConfig.TabIndex = 4
        Me.lblConfig.TabStop = True
        Me.lblConfig.Text = "        Configure"
        Me.lblConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConfig.UseCompatibleTextRendering = True
        Me.lblConfig.VisitedLinkColor = System.Drawing.Color.Black
        '
        'lblNewInstall
        '
        Me.lblNewInstall.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblNewInstall.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblNewInstall.Image = CType(resources.GetObject("lblNewInstall.Image"), System.Drawing.Image)
        Me.lblNewInstall.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNewInstall.LinkArea = New System.Windows.Forms.LinkArea(8, 19)
        Me.lblNewInstall.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblNewInstall.LinkColor = System.Drawing.Color.Black
        Me.lblNewInstall.Location = New System.Drawing.Point(16, 48)
        Me.lblNewInstall.Name = "lblNewInstall"
        Me.lblNewInstall.Size = New System.Drawing.Size(152, 23)
        Me.lblNewInstall.TabIndex = 3
        Me.lblNewInstall.TabStop = True
        Me.lblNewInstall.Text = "        New Installation"
        Me.lblNewInstall.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNewInstall.UseCompatibleTextRendering = True
        Me.lblNewInstall.VisitedLinkColor = System.Drawing.Color.Black
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel11.Controls.Add(Me.Label19)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(7, 5)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(170, 33)
        Me.Panel11.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.Info
        Me.Label19.Image = CType(resources.GetObject("Label19.Image"), System.Drawing.Image)
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(172, 33)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "              Actions"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox2.Location = New System.Drawing.Point(7, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(170, 516)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.IntroPanel)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(184, 24)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Padding = New System.Windows.Forms.Padding(0, 10, 7, 0)
        Me.Panel12.Size = New System.Drawing.Size(698, 528)
        Me.Panel12.TabIndex = 3
        '
        'IntroPanel
        '
        Me.IntroPanel.BackColor = System.Drawing.Color.Transparent
        Me.IntroPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntroPanel.Location = New System.Drawing.Point(0, 10)
        Me.IntroPanel.Name = "IntroPanel"
        Me.IntroPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 7)
        Me.IntroPanel.Size = New System.Drawing.Size(691, 518)
        Me.IntroPanel.TabIndex = 22
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(184, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 5, 5, 5)
        Me.Panel2.Size = New System.Drawing.Size(698, 528)
        Me.Panel2.TabIndex = 4
        Me.Panel2.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabConnection)
        Me.TabControl1.Controls.Add(Me.TabWinServices)
        Me.TabControl1.Controls.Add(Me.TabDatabase)
        Me.TabControl1.Controls.Add(Me.TabApplication)
        Me.TabControl1.Controls.Add(Me.TabSystem)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ItemSize = New System.Drawing.Size(70, 20)
        Me.TabControl1.Location = New System.Drawing.Point(0, 5)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(8, 3)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(693, 518)
        Me.TabControl1.TabIndex = 24
        '
        'TabConnection
        '
        Me.TabConnection.BackColor = System.Drawing.Color.Transparent
        Me.TabConnection.Controls.Add(Me.GroupBox2)
        Me.TabConnection.Controls.Add(Me.TableLayoutPanel1)
        Me.TabConnection.Location = New System.Drawing.Point(4, 24)
        Me.TabConnection.Name = "TabConnection"
        Me.TabConnection.Padding = New System.Windows.Forms.Padding(10)
        Me.TabConnection.Size = New System.Drawing.Size(685, 490)
        Me.TabConnection.TabIndex = 0
        Me.TabConnection.Text = "Connection"
        Me.TabConnection.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtConnectLog)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(10, 368)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox2.Size = New System.Drawing.Size(665, 112)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Connection Log"
        '
        'txtConnectLog
        '
        Me.txtConnectLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtConnectLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtConnectLog.ForeColor = System.Drawing.Color.Black
        Me.txtConnectLog.Location = New System.Drawing.Point(10, 23)
        Me.txtConnectLog.Multiline = True
        Me.txtConnectLog.Name = "txtConnectLog"
        Me.txtConnectLog.ReadOnly = True
        Me.txtConnectLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConnectLog.Size = New System.Drawing.Size(645, 79)
        Me.txtConnectLog.TabIndex = 0
        '
        'ScriptPanel
        '
        Me.ScriptPanel.BackColor = System.Drawing.Color.Transparent
        Me.ScriptPanel.Controls.Add(Me.pnlDBName)
        Me.ScriptPanel.Controls.Add(Me.btnExecuteScripts)
        Me.ScriptPanel.Controls.Add(Me.txtDataScript)
        Me.ScriptPanel.Controls.Add(Me.txtStructScript)
        Me.ScriptPanel.Controls.Add(Me.Label29)
        Me.ScriptPanel.Controls.Add(Me.txtXMLScript)
        Me.ScriptPanel.Controls.Add(Me.Label28)
        Me.ScriptPanel.Controls.Add(Me.btnBrowserXML)
        Me.ScriptPanel.Controls.Add(Me.Label16)
        Me.ScriptPanel.Controls.Add(Me.ImageProgress)
        Me.ScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScriptPanel.Location = New System.Drawing.Point(335, 3)
        Me.ScriptPanel.Name = "ScriptPanel"
        Me.ScriptPanel.Padding = New System.Windows.Forms.Padding(3)
        Me.ScriptPanel.Size = New System.Drawing.Size(327, 352)
        Me.ScriptPanel.TabIndex = 28
        Me.ScriptPanel.Visible = False
        '
        'pnlDBName
        '
        Me.pnlDBName.Controls.Add(Me.Label27)
        Me.pnlDBName.Controls.Add(Me.txtScriptDBName)
        Me.pnlDBName.Location = New System.Drawing.Point(24, 168)
        Me.pnlDBName.Name = "pnlDBName"
        Me.pnlDBName.Size = New System.Drawing.Size(212, 24)
        Me.pnlDBName.TabIndex = 15
        Me.pnlDBName.Visible = False
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(-2, 5)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(58, 16)
        Me.Label27.TabIndex = 13
        Me.Label27.Text = "DB Name"
        '
        'txtScriptDBName
        '
        Me.txtScriptDBName.BackColor = System.Drawing.SystemColors.Window
        Me.txtScriptDBName.Location = New System.Drawing.Point(56, 2)
        Me.txtScriptDBName.Name = "txtScriptDBName"
        Me.txtScriptDBName.Size = New System.Drawing.Size(153, 20)
        Me.txtScriptDBName.TabIndex = 12
        Me.txtScriptDBName.Text = "BelroLor"
        '
        'btnExecuteScripts
        '
        Me.btnExecuteScripts.Enabled = False
        Me.btnExecuteScripts.Location = New System.Drawing.Point(249, 167)
        Me.btnExecuteScripts.Name = "btnExecuteScripts"
        Me.btnExecuteScripts.Size = New System.Drawing.Size(72, 23)
        Me.btnExecuteScripts.TabIndex = 10
        Me.btnExecuteScripts.Text = "Execute"
        '
        'txtDataScript
        '
        Me.txtDataScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtDataScript.Location = New System.Drawing.Point(24, 144)
        Me.txtDataScript.Name = "txtDataScript"
        Me.txtDataScript.ReadOnly = True
        Me.txtDataScript.Size = New System.Drawing.Size(297, 20)
        Me.txtDataScript.TabIndex = 8
        '
        'txtStructScript
        '
        Me.txtStructScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtStructScript.Location = New System.Drawing.Point(24, 120)
        Me.txtStructScript.Name = "txtStructScript"
        Me.txtStructScript.ReadOnly = True
        Me.txtStructScript.Size = New System.Drawing.Size(296, 20)
        Me.txtStructScript.TabIndex = 6
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(22, 104)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(144, 16)
        Me.Label29.TabIndex = 5
        Me.Label29.Text = "SQL Database Scripts"
        '
        'txtXMLScript
        '
        Me.txtXMLScript.Location = New System.Drawing.Point(24, 56)
        Me.txtXMLScript.Name = "txtXMLScript"
        Me.txtXMLScript.Size = New System.Drawing.Size(297, 20)
        Me.txtXMLScript.TabIndex = 2
        Me.txtXMLScript.Text = "C:\Program Files\AlreRen\BelroLor\Setup\SQLScripts"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(22, 40)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(266, 16)
        Me.Label28.TabIndex = 1
        Me.Label28.Text = "Locate database creation script (dbcreate.xml)"
        '
        'btnBrowserXML
        '
        Me.btnBrowserXML.Location = New System.Drawing.Point(249, 82)
        Me.btnBrowserXML.Name = "btnBrowserXML"
        Me.btnBrowserXML.Size = New System.Drawing.Size(72, 23)
        Me.btnBrowserXML.TabIndex = 3
        Me.btnBrowserXML.Text = "Browse ..."
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 16)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Create new database for belroLor HelpDesk"
        '
        'ImageProgress
        '
        Me.ImageProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ImageProgress.Image = CType(resources.GetObject("ImageProgress.Image"), System.Drawing.Image)
        Me.ImageProgress.Location = New System.Drawing.Point(24, 173)
        Me.ImageProgress.Name = "ImageProgress"
        Me.ImageProgress.Size = New System.Drawing.Size(209, 16)
        Me.ImageProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ImageProgress.TabIndex = 14
        Me.ImageProgress.TabStop = False
        Me.ImageProgress.Visible = False
        '
        'ConnectPanel
        '
        Me.ConnectPanel.BackColor = System.Drawing.Color.Transparent
        Me.ConnectPanel.Controls.Add(Me.txtConnString)
        Me.ConnectPanel.Controls.Add(Me.chkRemConnect)
        Me.ConnectPanel.Controls.Add(Me.LinkLabel1)
        Me.ConnectPanel.Controls.Add(Me.Label5)
        Me.ConnectPanel.Controls.Add(Me.Label4)
        Me.ConnectPanel.Controls.Add(Me.radUserpass)
        Me.ConnectPanel.Controls.Add(Me.radWinNT)
        Me.ConnectPanel.Controls.Add(Me.Label3)
        Me.ConnectPanel.Controls.Add(Me.Label2)
        Me.ConnectPanel.Controls.Add(Me.txtServerName)
        Me.ConnectPanel.Controls.Add(Me.Label1)
        Me.ConnectPanel.Controls.Add(Me.txtDatabase)
        Me.ConnectPanel.Controls.Add(Me.Button1)
        Me.ConnectPanel.Controls.Add(Me.Label6)
        Me.ConnectPanel.Controls.Add(Me.txtPassword)
        Me.ConnectPanel.Controls.Add(Me.txtUsername)
        Me.ConnectPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectPanel.Location = New System.Drawing.Point(3, 3)
        Me.ConnectPanel.Name = "ConnectPanel"
        Me.ConnectPanel.Padding = New System.Windows.Forms.Padding(3)
        Me.ConnectPanel.Size = New System.Drawing.Size(326, 352)
        Me.ConnectPanel.TabIndex = 27
        '
        'txtConnString
        '
        Me.txtConnString.BackColor = System.Drawing.SystemColors.Window
        Me.txtConnString.HideSelection = False
        Me.txtConnString.Location = New System.Drawing.Point(38, 270)
        Me.txtConnString.Multiline = True
        Me.txtConnString.Name = "txtConnString"
        Me.txtConnString.ReadOnly = True
        Me.txtConnString.Size = New System.Drawing.Size(282, 68)
        Me.txtConnString.TabIndex = 14
        Me.txtConnString.Visible = False
        '
        'chkRemConnect
        '
        Me.chkRemConnect.AutoSize = True
        Me.chkRemConnect.Location = New System.Drawing.Point(41, 215)
        Me.chkRemConnect.Name = "chkRemConnect"
        Me.chkRemConnect.Size = New System.Drawing.Size(134, 17)
        Me.chkRemConnect.TabIndex = 13
        Me.chkRemConnect.Text = "Remember Connection"
        Me.chkRemConnect.UseVisualStyleBackColor = True
        Me.chkRemConnect.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(20, 246)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(128, 13)
        Me.LinkLabel1.TabIndex = 12
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Display Connection String"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(56, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Password:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(56, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Username:"
        '
        'radUserpass
        '
        Me.radUserpass.Location = New System.Drawing.Point(40, 104)
        Me.radUserpass.Name = "radUserpass"
        Me.radUserpass.Size = New System.Drawing.Size(240, 16)
        Me.radUserpass.TabIndex = 3
        Me.radUserpass.Text = "Use a specific username and password:"
        '
        'radWinNT
        '
        Me.radWinNT.Checked = True
        Me.radWinNT.Location = New System.Drawing.Point(40, 88)
        Me.radWinNT.Name = "radWinNT"
        Me.radWinNT.Size = New System.Drawing.Size(240, 16)
        Me.radWinNT.TabIndex = 2
        Me.radWinNT.TabStop = True
        Me.radWinNT.Text = "Use Windows NT Integrated Security"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(24, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(280, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "2. Enter information to log on to the server:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(280, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "1. Enter server name:"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(48, 48)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(272, 20)
        Me.txtServerName.TabIndex = 1
        Me.txtServerName.Text = "localhost"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Specify the following to connect to SQL Server data:"
        '
        'txtDatabase
        '
        Me.txtDatabase.Location = New System.Drawing.Point(48, 184)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(272, 20)
        Me.txtDatabase.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(215, 216)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(105, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Test Connection"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 168)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(280, 16)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "3. Enter database you wish to connect to:"
        '
        'txtPassword
        '
        Me.txtPassword.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(112, 144)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(208, 20)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUsername
        '
        Me.txtUsername.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtUsername.Enabled = False
        Me.txtUsername.Location = New System.Drawing.Point(112, 120)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(208, 20)
        Me.txtUsername.TabIndex = 3
        '
        'TabWinServices
        '
        Me.TabWinServices.BackColor = System.Drawing.Color.Transparent
        Me.TabWinServices.Controls.Add(Me.GroupBox4)
        Me.TabWinServices.Controls.Add(Me.Panel5)
        Me.TabWinServices.Location = New System.Drawing.Point(4, 24)
        Me.TabWinServices.Name = "TabWinServices"
        Me.TabWinServices.Size = New System.Drawing.Size(685, 490)
        Me.TabWinServices.TabIndex = 6
        Me.TabWinServices.Text = "Mailing Services"
        Me.TabWinServices.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtServicesLog)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(0, 152)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(685, 338)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Windows Services Log"
        '
        'txtServicesLog
        '
        Me.txtServicesLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtServicesLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtServicesLog.Location = New System.Drawing.Point(3, 16)
        Me.txtServicesLog.Multiline = True
        Me.txtServicesLog.Name = "txtServicesLog"
        Me.txtServicesLog.ReadOnly = True
        Me.txtServicesLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtServicesLog.Size = New System.Drawing.Size(679, 319)
        Me.txtServicesLog.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label31)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Controls.Add(Me.Label26)
        Me.Panel5.Controls.Add(Me.btnRun)
        Me.Panel5.Controls.Add(Me.txtWinsInstaller)
        Me.Panel5.Controls.Add(Me.Label20)
        Me.Panel5.Controls.Add(Me.Button2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(685, 152)
        Me.Panel5.TabIndex = 4
        '
        'Label31
        '
        Me.Label31.Image = CType(resources.GetObject("Label31.Image"), System.Drawing.Image)
        Me.Label31.Location = New System.Drawing.Point(16, 16)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(16, 23)
        Me.Label31.TabIndex = 6
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.ForeColor = System.Drawing.Color.Black
        Me.Label30.Location = New System.Drawing.Point(40, 16)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(100, 16)
        Me.Label30.TabIndex = 5
        Me.Label30.Text = "NOTE:"
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.Black
        Me.Label26.Location = New System.Drawing.Point(40, 32)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(632, 40)
        Me.Label26.TabIndex = 4
        Me.Label26.Text = resources.GetString("Label26.Text")
        '
        'btnRun
        '
        Me.btnRun.Location = New System.Drawing.Point(468, 112)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(48, 23)
        Me.btnRun.TabIndex = 3
        Me.btnRun.Text = "Run"
        '
        'txtWinsInstaller
        '
        Me.txtWinsInstaller.BackColor = System.Drawing.SystemColors.Window
        Me.txtWinsInstaller.Location = New System.Drawing.Point(28, 112)
        Me.txtWinsInstaller.Name = "txtWinsInstaller"
        Me.txtWinsInstaller.ReadOnly = True
        Me.txtWinsInstaller.Size = New System.Drawing.Size(360, 20)
        Me.txtWinsInstaller.TabIndex = 1
        Me.txtWinsInstaller.Text = "C:\Program Files\AlreRen\BelroLor\BelroLorWindowsServices\"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 80)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(660, 32)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "To install Windows Services, please locate Windows Services installer file. (eg. " & _
            "installsrs.cmd)"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(391, 112)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Browse ..."
        '
        'TabDatabase
        '
        Me.TabDatabase.BackColor = System.Drawing.Color.Transparent
        Me.TabDatabase.Location = New System.Drawing.Point(4, 24)
        Me.TabDatabase.Name = "TabDatabase"
        Me.TabDatabase.Size = New System.Drawing.Size(685, 490)
        Me.TabDatabase.TabIndex = 2
        Me.TabDatabase.Text = "Database Settings"
        Me.TabDatabase.UseVisualStyleBackColor = True
        Me.TabDatabase.Visible = False
        '
        'TabApplication
        '
        Me.TabApplication.BackColor = System.Drawing.Color.Transparent
        Me.TabApplication.Location = New System.Drawing.Point(4, 24)
        Me.TabApplication.Name = "TabApplication"
        Me.TabApplication.Size = New System.Drawing.Size(685, 490)
        Me.TabApplication.TabIndex = 1
        Me.TabApplication.Text = "Application Settings"
        Me.TabApplication.UseVisualStyleBackColor = True
        Me.TabApplication.Visible = False
        '
        'TabSystem
        '
        Me.TabSystem.BackColor = System.Drawing.Color.Transparent
        Me.TabSystem.Controls.Add(Me.Panel8)
        Me.TabSystem.Location = New System.Drawing.Point(4, 24)
        Me.TabSystem.Name = "TabSystem"
        Me.TabSystem.Size = New System.Drawing.Size(685, 490)
        Me.TabSystem.TabIndex = 4
        Me.TabSystem.Text = "System Information"
        Me.TabSystem.UseVisualStyleBackColor = True
        Me.TabSystem.Visible = False
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Panel9)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel8.Size = New System.Drawing.Size(685, 490)
        Me.Panel8.TabIndex = 0
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.GroupBox1)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(10, 10)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(665, 470)
        Me.Panel9.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnCRMMailOutStop)
        Me.GroupBox1.Controls.Add(Me.btnCRMMailOutStart)
        Me.GroupBox1.Controls.Add(Me.btnCRMMailOut)
        Me.GroupBox1.Controls.Add(Me.lblCRMMailOut)
        Me.GroupBox1.Controls.Add(Me.lblCRMEmailToSend)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.Label32)
        Me.GroupBox1.Controls.Add(Me.btnRefresh)
        Me.GroupBox1.Controls.Add(Me.btnSchedulerStop)
        Me.GroupBox1.Controls.Add(Me.btnSchedulerStart)
        Me.GroupBox1.Controls.Add(Me.btnMailOutStop)
        Me.GroupBox1.Controls.Add(Me.btnMailOutStart)
        Me.GroupBox1.Controls.Add(Me.btnMailInStop)
        Me.GroupBox1.Controls.Add(Me.btnMailInStart)
        Me.GroupBox1.Controls.Add(Me.btnScheduler)
        Me.GroupBox1.Controls.Add(Me.btnMailOut)
        Me.GroupBox1.Controls.Add(Me.btnMailIn)
        Me.GroupBox1.Controls.Add(Me.btnUpdateKey)
        Me.GroupBox1.Controls.Add(Me.lblScheduler)
        Me.GroupBox1.Controls.Add(Me.lblMailOut)
        Me.GroupBox1.Controls.Add(Me.lblMailIn)
        Me.GroupBox1.Controls.Add(Me.lblEmailToSend)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.Label23)
        Me.GroupBox1.Controls.Add(Me.Label24)
        Me.GroupBox1.Controls.Add(Me.Label25)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.lblNumQueues)
        Me.GroupBox1.Controls.Add(Me.lblNumUsers)
        Me.GroupBox1.Controls.Add(Me.lblLicenseType)
        Me.GroupBox1.Controls.Add(Me.lblLicKey)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(665, 470)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "System Information"
        '
        'btnCRMMailOutStop
        '
        Me.btnCRMMailOutStop.Enabled = False
        Me.btnCRMMailOutStop.Location = New System.Drawing.Point(440, 334)
        Me.btnCRMMailOutStop.Name = "btnCRMMailOutStop"
        Me.btnCRMMailOutStop.Size = New System.Drawing.Size(75, 23)
        Me.btnCRMMailOutStop.TabIndex = 52
        Me.btnCRMMailOutStop.Text = "Stop"
        '
        'btnCRMMailOutStart
        '
        Me.btnCRMMailOutStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCRMMailOutStart.Location = New System.Drawing.Point(360, 334)
        Me.btnCRMMailOutStart.Name = "btnCRMMailOutStart"
        Me.btnCRMMailOutStart.Size = New System.Drawing.Size(75, 23)
        Me.btnCRMMailOutStart.TabIndex = 51
        Me.btnCRMMailOutStart.Text = "Start"
        '
        'btnCRMMailOut
        '
        Me.btnCRMMailOut.Location = New System.Drawing.Point(272, 335)
        Me.btnCRMMailOut.Name = "btnCRMMailOut"
        Me.btnCRMMailOut.Size = New System.Drawing.Size(75, 23)
        Me.btnCRMMailOut.TabIndex = 50
        Me.btnCRMMailOut.Text = "View Log"
        '
        'lblCRMMailOut
        '
        Me.lblCRMMailOut.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCRMMailOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblCRMMailOut.Location = New System.Drawing.Point(136, 343)
        Me.lblCRMMailOut.Name = "lblCRMMailOut"
        Me.lblCRMMailOut.Size = New System.Drawing.Size(128, 16)
        Me.lblCRMMailOut.TabIndex = 49
        '
        'lblCRMEmailToSend
        '
        Me.lblCRMEmailToSend.BackColor = System.Drawing.Color.Transparent
        Me.lblCRMEmailToSend.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCRMEmailToSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblCRMEmailToSend.Location = New System.Drawing.Point(136, 319)
        Me.lblCRMEmailToSend.Name = "lblCRMEmailToSend"
        Me.lblCRMEmailToSend.Size = New System.Drawing.Size(128, 16)
        Me.lblCRMEmailToSend.TabIndex = 48
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 319)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(120, 16)
        Me.Label9.TabIndex = 47
        Me.Label9.Text = "No. of Emails to send:"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label21.Location = New System.Drawing.Point(8, 343)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(120, 16)
        Me.Label21.TabIndex = 46
        Me.Label21.Text = "velveRexMailOut:"
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label32.Location = New System.Drawing.Point(8, 299)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(507, 16)
        Me.Label32.TabIndex = 45
        Me.Label32.Text = "velveRex Services Status"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnRefresh.Location = New System.Drawing.Point(8, 378)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(120, 48)
        Me.btnRefresh.TabIndex = 44
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'btnSchedulerStop
        '
        Me.btnSchedulerStop.Enabled = False
        Me.btnSchedulerStop.Location = New System.Drawing.Point(440, 244)
        Me.btnSchedulerStop.Name = "btnSchedulerStop"
        Me.btnSchedulerStop.Size = New System.Drawing.Size(75, 23)
        Me.btnSchedulerStop.TabIndex = 43
        Me.btnSchedulerStop.Text = "Stop"
        '
        'btnSchedulerStart
        '
        Me.btnSchedulerStart.Location = New System.Drawing.Point(360, 244)
        Me.btnSchedulerStart.Name = "btnSchedulerStart"
        Me.btnSchedulerStart.Size = New System.Drawing.Size(75, 23)
        Me.btnSchedulerStart.TabIndex = 42
        Me.btnSchedulerStart.Text = "Start"
        '
        'btnMailOutStop
        '
        Me.btnMailOutStop.Enabled = False
        Me.btnMailOutStop.Location = New System.Drawing.Point(440, 220)
        Me.btnMailOutStop.Name = "btnMailOutStop"
        Me.btnMailOutStop.Size = New System.Drawing.Size(75, 23)
        Me.btnMailOutStop.TabIndex = 41
        Me.btnMailOutStop.Text = "Stop"
        '
        'btnMailOutStart
        '
        Me.btnMailOutStart.Location = New System.Drawing.Point(360, 220)
        Me.btnMailOutStart.Name = "btnMailOutStart"
        Me.btnMailOutStart.Size = New System.Drawing.Size(75, 23)
        Me.btnMailOutStart.TabIndex = 40
        Me.btnMailOutStart.Text = "Start"
        '
        'btnMailInStop
        '
        Me.btnMailInStop.Enabled = False
        Me.btnMailInStop.Location = New System.Drawing.Point(440, 196)
        Me.btnMailInStop.Name = "btnMailInStop"
        Me.btnMailInStop.Size = New System.Drawing.Size(75, 23)
        Me.btnMailInStop.TabIndex = 39
        Me.btnMailInStop.Text = "Stop"
        '
        'btnMailInStart
        '
        Me.btnMailInStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMailInStart.Location = New System.Drawing.Point(360, 196)
        Me.btnMailInStart.Name = "btnMailInStart"
        Me.btnMailInStart.Size = New System.Drawing.Size(75, 23)
        Me.btnMailInStart.TabIndex = 38
        Me.btnMailInStart.Text = "Start"
        '
        'btnScheduler
        '
        Me.btnScheduler.Location = New System.Drawing.Point(272, 245)
        Me.btnScheduler.Name = "btnScheduler"
        Me.btnScheduler.Size = New System.Drawing.Size(75, 23)
        Me.btnScheduler.TabIndex = 35
        Me.btnScheduler.Text = "View Log"
        '
        'btnMailOut
        '
        Me.btnMailOut.Location = New System.Drawing.Point(272, 221)
        Me.btnMailOut.Name = "btnMailOut"
        Me.btnMailOut.Size = New System.Drawing.Size(75, 23)
        Me.btnMailOut.TabIndex = 34
        Me.btnMailOut.Text = "View Log"
        '
        'btnMailIn
        '
        Me.btnMailIn.Location = New System.Drawing.Point(272, 197)
        Me.btnMailIn.Name = "btnMailIn"
        Me.btnMailIn.Size = New System.Drawing.Size(75, 23)
        Me.btnMailIn.TabIndex = 33
        Me.btnMailIn.Text = "View Log"
        '
        'btnUpdateKey
        '
        Me.btnUpdateKey.Location = New System.Drawing.Point(496, 43)
        Me.btnUpdateKey.Name = "btnUpdateKey"
        Me.btnUpdateKey.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdateKey.TabIndex = 32
        Me.btnUpdateKey.Text = "Apply Key"
        '
        'lblScheduler
        '
        Me.lblScheduler.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScheduler.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblScheduler.Location = New System.Drawing.Point(136, 253)
        Me.lblScheduler.Name = "lblScheduler"
        Me.lblScheduler.Size = New System.Drawing.Size(128, 16)
        Me.lblScheduler.TabIndex = 29
        '
        'lblMailOut
        '
        Me.lblMailOut.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMailOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMailOut.Location = New System.Drawing.Point(136, 229)
        Me.lblMailOut.Name = "lblMailOut"
        Me.lblMailOut.Size = New System.Drawing.Size(128, 16)
        Me.lblMailOut.TabIndex = 28
        '
        'lblMailIn
        '
        Me.lblMailIn.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMailIn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMailIn.Location = New System.Drawing.Point(136, 205)
        Me.lblMailIn.Name = "lblMailIn"
        Me.lblMailIn.Size = New System.Drawing.Size(128, 16)
        Me.lblMailIn.TabIndex = 27
        '
        'lblEmailToSend
        '
        Me.lblEmailToSend.BackColor = System.Drawing.Color.Transparent
        Me.lblEmailToSend.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEmailToSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblEmailToSend.Location = New System.Drawing.Point(136, 181)
        Me.lblEmailToSend.Name = "lblEmailToSend"
        Me.lblEmailToSend.Size = New System.Drawing.Size(128, 16)
        Me.lblEmailToSend.TabIndex = 26
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label22.Location = New System.Drawing.Point(8, 181)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(120, 16)
        Me.Label22.TabIndex = 25
        Me.Label22.Text = "No. of Emails to send:"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label23.Location = New System.Drawing.Point(8, 205)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(120, 16)
        Me.Label23.TabIndex = 24
        Me.Label23.Text = "belroLorMailIn:"
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label24.Location = New System.Drawing.Point(8, 229)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(120, 16)
        Me.Label24.TabIndex = 23
        Me.Label24.Text = "belroLorMailOut:"
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label25.Location = New System.Drawing.Point(8, 253)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(120, 16)
        Me.Label25.TabIndex = 22
        Me.Label25.Text = "belroLorScheduler:"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label18.Location = New System.Drawing.Point(8, 161)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(507, 16)
        Me.Label18.TabIndex = 21
        Me.Label18.Text = "belroLor Services Status"
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label17.Location = New System.Drawing.Point(8, 24)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(100, 16)
        Me.Label17.TabIndex = 20
        Me.Label17.Text = "License Details"
        '
        'lblNumQueues
        '
        Me.lblNumQueues.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumQueues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblNumQueues.Location = New System.Drawing.Point(112, 110)
        Me.lblNumQueues.Name = "lblNumQueues"
        Me.lblNumQueues.Size = New System.Drawing.Size(376, 16)
        Me.lblNumQueues.TabIndex = 19
        '
        'lblNumUsers
        '
        Me.lblNumUsers.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumUsers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblNumUsers.Location = New System.Drawing.Point(112, 89)
        Me.lblNumUsers.Name = "lblNumUsers"
        Me.lblNumUsers.Size = New System.Drawing.Size(376, 16)
        Me.lblNumUsers.TabIndex = 18
        '
        'lblLicenseType
        '
        Me.lblLicenseType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLicenseType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblLicenseType.Location = New System.Drawing.Point(112, 68)
        Me.lblLicenseType.Name = "lblLicenseType"
        Me.lblLicenseType.Size = New System.Drawing.Size(376, 16)
        Me.lblLicenseType.TabIndex = 17
        '
        'lblLicKey
        '
        Me.lblLicKey.BackColor = System.Drawing.SystemColors.Window
        Me.lblLicKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.lblLicKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblLicKey.Location = New System.Drawing.Point(112, 44)
        Me.lblLicKey.Name = "lblLicKey"
        Me.lblLicKey.Size = New System.Drawing.Size(374, 20)
        Me.lblLicKey.TabIndex = 16
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 45)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(104, 16)
        Me.Label15.TabIndex = 15
        Me.Label15.Text = "License Key:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 68)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(104, 16)
        Me.Label14.TabIndex = 14
        Me.Label14.Text = "License Type:"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 89)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, 16)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "Number of Users: "
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 110)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 16)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Number of Queues:"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(882, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutBelroLorSMCToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutBelroLorSMCToolStripMenuItem
        '
        Me.AboutBelroLorSMCToolStripMenuItem.Name = "AboutBelroLorSMCToolStripMenuItem"
        Me.AboutBelroLorSMCToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AboutBelroLorSMCToolStripMenuItem.Text = "About belroLor-SMC"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ConnectPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ScriptPanel, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 10)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(665, 358)
        Me.TableLayoutPanel1.TabIndex = 29
        '
        'Console
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(882, 576)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel12)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(890, 610)
        Me.Name = "Console"
        Me.Text = "belroLor HelpDesk :: System Management Console"
        Me.Panel3.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel11.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel12.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabConnection.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ScriptPanel.ResumeLayout(False)
        Me.ScriptPanel.PerformLayout()
        Me.pnlDBName.ResumeLayout(False)
        Me.pnlDBName.PerformLayout()
        CType(Me.ImageProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectPanel.ResumeLayout(False)
        Me.ConnectPanel.PerformLayout()
        Me.TabWinServices.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabSystem.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
