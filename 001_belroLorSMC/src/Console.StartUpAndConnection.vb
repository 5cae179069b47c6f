Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class Console
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Database Settings tab's control; Button1 hands it the connection for the registry and
    ''' web.config DSN.
    ''' </summary>
    Private oDatabaseSettings As DatabaseSettings

#Region " Start-up and actions "

    ''' <summary>
    ''' Puts the introduction in IntroPanel and the settings controls in their tabs, and keeps the
    ''' full tab list in aryOriginalTabs so that each action can show only its own tabs.
    ''' </summary>
    Private Sub Console_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSplashControl As New SplashControl
        Dim oApplicationSettings As New ApplicationSettings
        Dim oTab As TabPage

        oSplashControl.Dock = DockStyle.Fill
        IntroPanel.Controls.Add(oSplashControl)

        oDatabaseSettings = New DatabaseSettings
        oDatabaseSettings.Dock = DockStyle.Fill
        TabDatabase.Controls.Add(oDatabaseSettings)

        oApplicationSettings.Dock = DockStyle.Fill
        TabApplication.Controls.Add(oApplicationSettings)

        For Each oTab In TabControl1.TabPages
            aryOriginalTabs.Add(oTab)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the introduction with the tab control, showing the given tabs in their original
    ''' order.
    ''' </summary>
    Private Sub ShowTabs(ByVal ParamArray aryTabs() As TabPage)
        Dim oTab As TabPage

        blnPopulatingTabs = True
        TabControl1.TabPages.Clear()
        For Each oTab In aryOriginalTabs
            If Array.IndexOf(aryTabs, oTab) >= 0 Then TabControl1.TabPages.Add(oTab)
        Next
        TabControl1.SelectedTab = aryTabs(0)
        aryTabs(0).Visible = True
        blnPopulatingTabs = False

        Panel12.Visible = False
        Panel2.Visible = True
    End Sub

    Private Sub lblNewInstall_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblNewInstall.LinkClicked
        ' A new installation connects to the server only; the database name comes with the scripts.
        intActionID = 1
        txtDatabase.Text = ""
        txtDatabase.Enabled = False
        ConnectPanel.Enabled = True
        ScriptPanel.Visible = False
        ShowTabs(TabConnection)
    End Sub

    Private Sub lblInstallMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblInstallMail.LinkClicked
        intActionID = 3
        ShowTabs(TabWinServices)
    End Sub

    Private Sub lblConfig_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblConfig.LinkClicked
        ' The settings tabs follow once Button1 has connected to the database.
        intActionID = 2
        txtDatabase.Enabled = True
        ConnectPanel.Enabled = True
        ScriptPanel.Visible = False
        ShowTabs(TabConnection)
    End Sub

    Private Sub lblUpgrade_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblUpgrade.LinkClicked
        ' An upgrade runs its scripts against the database it connects to.
        intActionID = 4
        txtDatabase.Enabled = True
        ConnectPanel.Enabled = True
        ScriptPanel.Visible = False
        ShowTabs(TabConnection)
    End Sub

#End Region

#Region " Connection "

    Private Sub radWinNT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radWinNT.CheckedChanged
        txtUsername.Enabled = Not radWinNT.Checked
        txtPassword.Enabled = Not radWinNT.Checked
    End Sub

    Private Sub radUserpass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radUserpass.CheckedChanged
        txtUsername.Enabled = radUserpass.Checked
        txtPassword.Enabled = radUserpass.Checked
    End Sub

    ''' <summary>
    ''' Test Connection: opens a connection built from the server, database and login fields. On
    ''' success the shared connection fields are set; a new installation or upgrade goes on to the
    ''' scripts, any other action to the settings and system information tabs.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strConnect As String
        Dim oConnection As SqlConnection

        strConnect = "Server=" & txtServerName.Text
        If txtDatabase.Text <> "" Then strConnect = strConnect & ";Database=" & txtDatabase.Text
        If radWinNT.Checked Then
            strConnect = strConnect & ";Integrated Security=SSPI"
        Else
            strConnect = strConnect & ";User Id=" & txtUsername.Text & ";Password=" & txtPassword.Text
        End If

        RecordConnectionLog("Connecting to server '" & txtServerName.Text & "'")
        Try
            oConnection = New SqlConnection(strConnect)
            oConnection.Open()
            oConnection.Close()
        Catch ex As Exception
            RecordConnectionLog("Connection failed: " & ex.Message)
            Exit Sub
        End Try

        strConnectionString = strConnect
        strServerName = txtServerName.Text
        strDatabase = txtDatabase.Text
        strUsername = txtUsername.Text
        strPassword = txtPassword.Text
        If radWinNT.Checked Then
            strAuthenticationType = "WinNT"
        Else
            strAuthenticationType = "Userpass"
        End If
        txtConnString.Text = strConnect
        RecordConnectionLog("Connection successful")

        If intActionID = 1 Or intActionID = 4 Then
            ConnectPanel.Enabled = False
            ScriptPanel.Visible = True
        Else
            oGlobalSettings.ConnectionString = strConnect
            oGlobalSettings.LoadGlobalSettings()
            ' The registry and web.config DSN are set to this connection.
            oDatabaseSettings.txtRegDSN.Text = strConnect
            oDatabaseSettings.txtWebDSN.Text = strConnect
            blnDSNLoaded = True
            ShowTabs(TabConnection, TabDatabase, TabApplication, TabSystem)
        End If
    End Sub

    ''' <summary>
    ''' Locates dbcreate.xml, which names the database and its structure and data scripts.
    ''' </summary>
    Private Sub btnBrowserXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowserXML.Click
        Dim xmlDocument As New XmlDocument

        OpenFileDialog1.InitialDirectory = txtXMLScript.Text
        OpenFileDialog1.Filter = "Database creation script (dbcreate.xml)|*.xml"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName = "" Then Exit Sub

        txtXMLScript.Text = OpenFileDialog1.FileName
        Try
            xmlDocument.Load(txtXMLScript.Text)
            txtStructScript.Text = xmlDocument.DocumentElement.SelectSingleNode("structscript").InnerText
            txtDataScript.Text = xmlDocument.DocumentElement.SelectSingleNode("datascript").InnerText
            If Not xmlDocument.DocumentElement.SelectSingleNode("dbname") Is Nothing Then
                txtScriptDBName.Text = xmlDocument.DocumentElement.SelectSingleNode("dbname").InnerText
            End If
            RecordConnectionLog("Scripts '" & txtStructScript.Text & "' and '" & txtDataScript.Text & "' located")
            pnlDBName.Visible = True
            btnExecuteScripts.Enabled = True
        Catch ex As Exception
            RecordConnectionLog("Cannot read '" & txtXMLScript.Text & "': " & ex.Message)
            btnExecuteScripts.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' New installation: drops an existing database of the name to create, once the user agrees.
    ''' False stops the installation.
    ''' </summary>
    Public Function RemoveDatabase() As Boolean
        Dim oCommand As SqlCommand

        Try
            Using oConnection As New SqlConnection(strConnectionString)
                oConnection.Open()
                oCommand = New SqlCommand("SELECT DB_ID(@Name)", oConnection)
                oCommand.Parameters.AddWithValue("@Name", txtScriptDBName.Text)
                If IsDBNull(oCommand.ExecuteScalar()) Then Return True

                If MsgBox("Database '" & txtScriptDBName.Text & "' already exists. Do you want to remove it and create it again?", _
                          MsgBoxStyle.YesNo, "New Installation") <> MsgBoxResult.Yes Then Return False

                oCommand = New SqlCommand("DROP DATABASE [" & Replace(txtScriptDBName.Text, "]", "]]") & "]", oConnection)
                oCommand.ExecuteNonQuery()
                RecordConnectionLog("Database '" & txtScriptDBName.Text & "' removed")
            End Using
        Catch ex As Exception
            RecordConnectionLog(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The end of the script chain (raised on its worker thread): connects to the new database on
    ''' the form's thread.
    ''' </summary>
    Public Sub OnScriptComplete()
        ' Execute adds this handler on every click, so it is taken off again here.
        RemoveHandler eventScriptComplete, AddressOf OnScriptComplete
        RecordConnectionLog("Database '" & txtScriptDBName.Text & "' is ready")
        Me.Invoke(New MethodInvoker(AddressOf InitialiseNewConnectionString))
    End Sub

    Public Sub RecordConnectionLog(ByVal strMessage As String)
        Dim dtmDate As DateTime : dtmDate = Now

        ' The script chain logs from its worker threads.
        If txtConnectLog.InvokeRequired Then
            txtConnectLog.Invoke(New Action(Of String)(AddressOf RecordConnectionLog), strMessage)
            Exit Sub
        End If
        txtConnectLog.AppendText(dtmDate.ToShortDateString & " " & dtmDate.ToShortTimeString & vbTab & strMessage & vbNewLine)
        txtConnectLog.ScrollToCaret()
        txtConnectLog.Refresh()
    End Sub

#End Region

#Region " System Information "

    ''' <summary>
    ''' Licence, users, queues, mail waiting and the services' last runs (tbl_ServiceState). Throws
    ''' when the database cannot be read; btnRefresh reports that as not connected.
    ''' </summary>
    Public Sub GetSystemInfo()
        Dim oAppLicense As New AlreRen.velveRex.Library.ApplicationLicense
        Dim objSQLDB As New SqlDatabase(strConnectionString)
        Dim dsInfo As DataSet
        Dim oRow As DataRow

        oAppLicense.ConnectionString = strConnectionString
        If oAppLicense.CheckLicenseKey() Then
            If oAppLicense.LicenseMode = "D" Then
                lblLicenseType.Text = "Demo"
            ElseIf oAppLicense.LicenseType = "E" Then
                lblLicenseType.Text = "Professional Edition"
            Else
                lblLicenseType.Text = "Standard Edition"
            End If
        Else
            lblLicenseType.Text = "Unlicensed"
        End If
        lblLicKey.Text = oAppLicense.LicenseKey

        dsInfo = objSQLDB.ExecuteDataSet(CommandType.Text, "SELECT (SELECT COUNT(UserID) FROM tbl_Users) AS NumUsers, " & _
            "(SELECT COUNT(QueueID) FROM tbl_Queues) AS NumQueues, " & _
            "(SELECT COUNT(ActionCount) FROM tbl_CallAudit WHERE SendMail = 1) AS EmailToSend, " & _
            "BelroLorMailIn, BelroLorMailOut, BelroLorScheduler, VelveRexMailOut FROM tbl_ServiceState WHERE RecID = 1")
        oRow = dsInfo.Tables(0).Rows(0)
        lblNumUsers.Text = CStr(oRow("NumUsers"))
        lblNumQueues.Text = CStr(oRow("NumQueues"))
        lblEmailToSend.Text = CStr(oRow("EmailToSend"))
        lblMailIn.Text = LastRun(oRow("BelroLorMailIn"))
        lblMailOut.Text = LastRun(oRow("BelroLorMailOut"))
        lblScheduler.Text = LastRun(oRow("BelroLorScheduler"))
        lblCRMMailOut.Text = LastRun(oRow("VelveRexMailOut"))
        lblCRMEmailToSend.Text = GetCRMEmailToSend(objSQLDB)
    End Sub

    Private Function LastRun(ByVal objValue As Object) As String
        If IsDBNull(objValue) Then Return "Never"
        Return CDate(objValue).ToString()
    End Function

    ''' <summary>
    ''' Mail waiting in the CRM database that the crmdsn setting names; "N/A" without one.
    ''' </summary>
    Private Function GetCRMEmailToSend(ByVal objSQLDB As SqlDatabase) As String
        Dim dsSetting As DataSet
        Dim oRow As DataRow
        Dim strCRMConnection As String

        dsSetting = objSQLDB.ExecuteDataSet(CommandType.Text, "Select * From tbl_ApplicationSettings Where Status = 1 And Name = 'crmdsn'")
        If dsSetting.Tables(0).Rows.Count = 0 Then Return "N/A"
        oRow = dsSetting.Tables(0).Rows(0)
        strCRMConnection = "Server=" & CStr(oRow("Value1")) & ";Database=" & CStr(oRow("Value2"))
        If IsDBNull(oRow("Value3")) OrElse CStr(oRow("Value3")) = "SSPI" Then
            strCRMConnection = strCRMConnection & ";Integrated Security=SSPI"
        Else
            strCRMConnection = strCRMConnection & ";User Id=" & CStr(oRow("Value3")) & ";Password=" & CStr(oRow("Value4"))
        End If
        Try
            Return CStr(New SqlDatabase(strCRMConnection).ExecuteDataSet(CommandType.Text, _
                "Select Count(CorrespondenceID) As EmailCount From tbl_VCRMCorrespondence Where SendMail = 1").Tables(0).Rows(0)("EmailCount"))
        Catch ex As Exception
            Return "N/A"
        End Try
    End Function

#End Region

End Class
