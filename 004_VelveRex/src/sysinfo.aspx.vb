Option Compare Text
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Imports AlreRen.velveRex
Imports AlreRen.velveRex.Library

Public Class sysinfo
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden field posted back by the client; a value of 1 asks Page_Load to reload the global
    ''' settings, and Page_Load resets it to 0 on every request.
    ''' </summary>
    Protected WithEvents hdnReload As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblDebug As System.Web.UI.WebControls.Label
    Protected WithEvents lblLicenseKey As System.Web.UI.WebControls.Label
    Protected WithEvents lblLicenseMode As System.Web.UI.WebControls.Label
    Protected WithEvents lblLicenseType As System.Web.UI.WebControls.Label
    Protected WithEvents lblLicenseUsers As System.Web.UI.WebControls.Label
    Dim strSQL As String
    ''' <summary>
    ''' Public, and filled by Get_WaitingEmail in Page_Load with the number of correspondence rows
    ''' still flagged for sending.
    ''' </summary>
    Public intWaitingEmail As Integer

    Dim oServiceState As New ServiceState
    Dim oDateFormat As New DateFormatTools

    Public oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Captured when the page object is built, before any reload, so the license lookup and the
    ''' email count keep using this value even after settings are reloaded.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    ''' <summary>
    ''' Stays 0 until Page_Load copies the region from the settings, which happens after the
    ''' optional reload.
    ''' </summary>
    Dim intRegion As Integer = 0
    Protected WithEvents lblBelroLorMailOut As System.Web.UI.WebControls.Label
    Protected WithEvents lblBelroLorMailIn As System.Web.UI.WebControls.Label
    Protected WithEvents lblBelroLorScheduler As System.Web.UI.WebControls.Label
    Protected WithEvents lblBelroLorReplication As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, in this order: it may reload the settings, reads and publishes the
    ''' license, fills the license labels, counts waiting email, shows the mail-out service time,
    ''' and finally data-binds the page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intPos As Integer = 0

        ' The service state object needs its connection string before GetServiceState is called
        ' further down.
        oServiceState.ConnectionString = oVelveRexGlobalSettings.ConnectionString

        If Page.IsPostBack Then

            ' Non-numeric values and any number other than 1 are ignored; only exactly 1 triggers
            ' the reload.
            If IsNumeric(hdnReload.Value) Then
                Dim intValue As Integer = CInt(hdnReload.Value)
                If intValue = 1 Then
                    oVelveRexGlobalSettings.LoadGlobalSettings()
                End If
            End If

        End If

        ' Read after the reload, so date formatting uses the current region.
        intRegion = oVelveRexGlobalSettings.Region

        'Show the current App License
        Dim oLicense As New ApplicationLicense
        oLicense.ConnectionString = strConnect
        ' The key is checked and stored only when it is found; otherwise the labels below show
        ' whatever the new ApplicationLicense object holds.
        If oLicense.GetLicenseKey Then
            oLicense.CheckLicenseKey("")

            'This sets the Activation global (ie to all user sessions)
            Application.Lock()
            Application("CRM_APPLICENSE") = oLicense
            Application.UnLock()

        End If


        'Display the details
        lblLicenseKey.Text = oLicense.LicenseKey
        ' For example, a mode of "d" or "D" shows Demo with users N/A and leaves the edition label
        ' untouched; any other mode shows Full and sets both the edition and the user count.
        If oLicense.LicenseMode.ToUpper = "D" Then
            lblLicenseMode.Text = "Demo"
            lblLicenseUsers.Text = "N/A"
        Else
            lblLicenseMode.Text = "Full"

            If oLicense.LicenseType.ToUpper = "E" Then
                lblLicenseType.Text = "Professional Edition"
            Else
                lblLicenseType.Text = "Standard Edition"
            End If

            ' A value of 999 is shown as Unlimited; any other value, such as 25, is shown as the
            ' number itself.
            If oLicense.MaxUsers = 999 Then
                lblLicenseUsers.Text = "Unlimited"
            Else
                lblLicenseUsers.Text = oLicense.MaxUsers.ToString
            End If

        End If

        intWaitingEmail = Get_WaitingEmail()


        'Service Status
        oServiceState.GetServiceState()

        ' The region must be set before DisplayFormat so the mail-out time is formatted for that
        ' region.
        oDateFormat.Region = intRegion

        lblBelroLorMailOut.Text = oDateFormat.DisplayFormat(oServiceState.VelveRexMailOut)

        oLicense = Nothing

        Dim blnDebug As Boolean = False
        Dim strDebug As String = ""
        If blnDebug = True Then
            strDebug = strDebug & oVelveRexGlobalSettings.SysAdminEmail & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.AppTitle & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.AppPath & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.AttachmentMode & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ConnectionString & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.DefaultCountryName & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.DefaultListView & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.DefaultOwnerID & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.DefaultStateName & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.EnableCustomControls & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.Fullscreen & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.EnableBelroLor & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ErrorServiceDomain & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ErrorServicePassword & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ErrorServiceTimeout & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ErrorServiceUsername & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.LoadErrors & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.NumClassificationLevel & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.CRMPageSize & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.PWDEncryption & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.Refresh1 & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.Region & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SearchPageSize & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.ShowCustomButtonBar & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SMTPPassword & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SMTPPort & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SMTPServer & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SMTPAccount & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.SplashDuration & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.TrackErrorFrame & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.TrackErrors & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.TrimPath & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.VelveRexURL & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.IxvadorMenuLicenseKey & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.BelroLorDSN & "<br>"
            strDebug = strDebug & oVelveRexGlobalSettings.BelroLorURL & "<br>"

            lblDebug.Text = strDebug
        End If


        ' Reset so that later postbacks do not reload the settings unless the client sets the
        ' field to 1 again.
        hdnReload.Value = "0"

        ' Runs last, so binding expressions see the finished values, including intWaitingEmail.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Counts correspondence rows where SendMail = 1; for example, three flagged rows return 3, and
    ''' if no row or a null count comes back the result stays 0.
    ''' </summary>
    Public Function Get_WaitingEmail() As Integer

        Dim intReturn As Integer = 0

        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        ' COUNT over the cast id counts only the rows whose id is not null.
        strSQL = "Select Count(CAST(CorrespondenceID As varchar(50))) As EmailCount From tbl_VCRMCorrespondence Where SendMail = 1"
        Dim objDR As System.Data.SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If objDR.Read Then
            If Not IsDBNull(objDR("EmailCount")) Then
                intReturn = CInt(objDR("EmailCount"))
            End If
        End If
        ' The reader is closed as soon as the single count has been read, before the function
        ' returns.
        objDR.Close()
        objDR = Nothing


        db = Nothing

        Return intReturn

    End Function

End Class
