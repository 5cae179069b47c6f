<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnWebApply As System.Windows.Forms.Button
    Friend WithEvents btnConfigBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWebConfig As System.Windows.Forms.TextBox
    Friend WithEvents txtWebDSN As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRegApply As System.Windows.Forms.Button
    Friend WithEvents txtRegDSN As System.Windows.Forms.TextBox
    Friend WithEvents btnRegDSN As System.Windows.Forms.Button
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtMachineName As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtDSNLog As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label30 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnRegApply = New System.Windows.Forms.Button
        Me.txtRegDSN = New System.Windows.Forms.TextBox
        Me.btnRegDSN = New System.Windows.Forms.Button
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.txtMachineName = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.btnWebApply = New System.Windows.Forms.Button
        Me.txtWebDSN = New System.Windows.Forms.TextBox
        Me.btnConfigBrowse = New System.Windows.Forms.Button
        Me.txtWebConfig = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.txtDSNLog = New System.Windows.Forms.TextBox
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.txtDSNLog)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 246)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Size = New System.Drawing.Size(686, 291)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Source Name Log"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnRegApply)
        Me.GroupBox2.Controls.Add(Me.txtRegDSN)
        Me.GroupBox2.Controls.Add(Me.btnRegDSN)
        Me.GroupBox2.Controls.Add(Me.Label34)
        Me.GroupBox2.Controls.Add(Me.Label33)
        Me.GroupBox2.Controls.Add(Me.Label32)
        Me.GroupBox2.Controls.Add(Me.txtMachineName)
        Me.GroupBox2.Controls.Add(Me.Label26)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 91)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(686, 149)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "belroLor HelpDesk Registry Configuration"
        '
        'btnRegApply
        '
        Me.btnRegApply.Enabled = False
        Me.btnRegApply.Location = New System.Drawing.Point(518, 112)
        Me.btnRegApply.Name = "btnRegApply"
        Me.btnRegApply.Size = New System.Drawing.Size(96, 23)
        Me.btnRegApply.TabIndex = 47
        Me.btnRegApply.Text = "Apply Changes"
        '
        'txtRegDSN
        '
        Me.txtRegDSN.BackColor = System.Drawing.SystemColors.Window
        Me.txtRegDSN.Location = New System.Drawing.Point(48, 160)
        Me.txtRegDSN.Multiline = True
        Me.txtRegDSN.Name = "txtRegDSN"
        Me.txtRegDSN.ReadOnly = True
        Me.txtRegDSN.Size = New System.Drawing.Size(360, 56)
        Me.txtRegDSN.TabIndex = 45
        Me.txtRegDSN.Visible = False
        '
        'btnRegDSN
        '
        Me.btnRegDSN.Location = New System.Drawing.Point(416, 111)
        Me.btnRegDSN.Name = "btnRegDSN"
        Me.btnRegDSN.Size = New System.Drawing.Size(96, 23)
        Me.btnRegDSN.TabIndex = 44
        Me.btnRegDSN.Text = "Locate Registry"
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(48, 88)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(208, 16)
        Me.Label34.TabIndex = 43
        Me.Label34.Text = "eg. MACHINENAME"
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(48, 72)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(208, 16)
        Me.Label33.TabIndex = 42
        Me.Label33.Text = "eg. (local) for Local Machine"
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(32, 56)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(456, 16)
        Me.Label32.TabIndex = 41
        Me.Label32.Text = "Connect to Computer ... (where belroLor HelpDesk Mailing Services are installed)"
        '
        'txtMachineName
        '
        Me.txtMachineName.Location = New System.Drawing.Point(48, 112)
        Me.txtMachineName.Name = "txtMachineName"
        Me.txtMachineName.Size = New System.Drawing.Size(360, 20)
        Me.txtMachineName.TabIndex = 40
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(32, 32)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(456, 24)
        Me.Label26.TabIndex = 39
        Me.Label26.Text = "*** This section is only applicable if Mailing Services have been installed ***"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnWebApply)
        Me.GroupBox3.Controls.Add(Me.txtWebDSN)
        Me.GroupBox3.Controls.Add(Me.btnConfigBrowse)
        Me.GroupBox3.Controls.Add(Me.txtWebConfig)
        Me.GroupBox3.Controls.Add(Me.Label30)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(686, 82)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "belroLor HelpDesk Application Configuration"
        '
        'btnWebApply
        '
        Me.btnWebApply.Enabled = False
        Me.btnWebApply.Location = New System.Drawing.Point(518, 48)
        Me.btnWebApply.Name = "btnWebApply"
        Me.btnWebApply.Size = New System.Drawing.Size(96, 23)
        Me.btnWebApply.TabIndex = 43
        Me.btnWebApply.Text = "Apply Changes"
        '
        'txtWebDSN
        '
        Me.txtWebDSN.BackColor = System.Drawing.SystemColors.Window
        Me.txtWebDSN.Location = New System.Drawing.Point(48, 96)
        Me.txtWebDSN.Multiline = True
        Me.txtWebDSN.Name = "txtWebDSN"
        Me.txtWebDSN.ReadOnly = True
        Me.txtWebDSN.Size = New System.Drawing.Size(360, 48)
        Me.txtWebDSN.TabIndex = 42
        Me.txtWebDSN.Visible = False
        '
        'btnConfigBrowse
        '
        Me.btnConfigBrowse.Location = New System.Drawing.Point(416, 47)
        Me.btnConfigBrowse.Name = "btnConfigBrowse"
        Me.btnConfigBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnConfigBrowse.TabIndex = 40
        Me.btnConfigBrowse.Text = "Browse ..."
        '
        'txtWebConfig
        '
        Me.txtWebConfig.BackColor = System.Drawing.SystemColors.Window
        Me.txtWebConfig.Location = New System.Drawing.Point(48, 48)
        Me.txtWebConfig.Name = "txtWebConfig"
        Me.txtWebConfig.ReadOnly = True
        Me.txtWebConfig.Size = New System.Drawing.Size(360, 20)
        Me.txtWebConfig.TabIndex = 39
        Me.txtWebConfig.Text = "C:\Program Files\AlreRen\BelroLor\BelroLor"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(32, 32)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(240, 16)
        Me.Label30.TabIndex = 38
        Me.Label30.Text = "Locate belroLor HelpDesk ""web.config"" file"
        '
        'txtDSNLog
        '
        Me.txtDSNLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtDSNLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDSNLog.Location = New System.Drawing.Point(10, 23)
        Me.txtDSNLog.Multiline = True
        Me.txtDSNLog.Name = "txtDSNLog"
        Me.txtDSNLog.ReadOnly = True
        Me.txtDSNLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDSNLog.Size = New System.Drawing.Size(666, 258)
        Me.txtDSNLog.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox3, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 10)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 155.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(692, 540)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'DatabaseSettings
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "DatabaseSettings"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.Size = New System.Drawing.Size(712, 560)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
