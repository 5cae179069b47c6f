Option Compare Text
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library

''' <summary>
''' Shows and edits one report record: the first request loads it, and a postback saves it and
''' closes. On first load a numeric reportid from the query string fills the form from
''' ReportDetails, and a date of 01/01/0001 is replaced with today's date. That load also builds the
''' security list and puts the ID in a hidden field. On postback, an administrator who passes the
''' security check has the form values copied back and saved. Every postback then redirects to
''' close.htm.
''' </summary>
Public Class manage_report
  Inherits System.Web.UI.Page

  Private oVelveRexGlobalSettings As GlobalSettings = New GlobalSettings()
  Dim strSQL As String
  ''' <summary>
  ''' Works only because oVelveRexGlobalSettings is declared above, since field initializers run in
  ''' declaration order.
  ''' </summary>
  Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
  Dim intRegionID As Integer = oVelveRexGlobalSettings.Region()
  Dim oReportDetails As New ReportDetails()
  Dim oDateFormat As New DateFormatTools()
  Dim oSecurityCheck As New SecurityCheck()

  Dim objUserDetails

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    btnOK.Disabled = True
    If oSecurityCheck.RunCheck(objUserDetails) Then
      If oSecurityCheck.IsAdministrator() Then
        btnOK.Disabled = False

      End If

    End If

    Dim intReportID As Integer = 0

    LiteralTitle.Text = "Manage Report"
    oDateFormat.Region = intRegionID

    If Page.IsPostBack = False Then
      If IsNumeric(Request.QueryString("reportid")) Then
        intReportID = CInt(Request.QueryString("reportid"))
        oReportDetails.ID = intReportID
        ' A failed lookup resets the ID to 0, so a later save treats the form as a report with no
        ' stored ID.
        If oReportDetails.GetReportDetails() = False Then
          intReportID = 0
        End If
      End If

      txtReportName.Text = oReportDetails.Name
      txtDescription.Text = oReportDetails.Description
      txtReport.Text = oReportDetails.Report
      ' 01/01/0001 is how an unset DateTime displays, so today's date is shown in its place.
      If oDateFormat.DisplayShortFormat(oReportDetails.DateEntered) <> "01/01/0001" Then
        txtDateEntered.Text = oDateFormat.DisplayShortFormat(oReportDetails.DateEntered)
      Else
        txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now)
      End If
      If oDateFormat.DisplayShortFormat(oReportDetails.LastUpdated) <> "01/01/0001" Then
        txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oReportDetails.LastUpdated)
      Else
        txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now)
      End If
      txtDateEntered.Enabled = False
      txtLastUpdated.Enabled = False
      cboxStatus.Checked = oReportDetails.Status
      Set_Security(oReportDetails.Security)
      ' The hidden field carries the ID to the postback, where it is read back before saving.
      txtReportID.Value = intReportID.ToString
      Page.DataBind()
    Else
      If oSecurityCheck.RunCheck(objUserDetails) Then
        If oSecurityCheck.IsAdministrator() Then
          oReportDetails.ID = CInt(txtReportID.Value)
          oReportDetails.Name = txtReportName.Text
          oReportDetails.Description = txtDescription.Text
          oReportDetails.Report = txtReport.Text
          oReportDetails.Security = CInt(lstType.Value)
          oReportDetails.Status = cboxStatus.Checked
          oReportDetails.SetReportDetails()
        End If

      End If

      ' Runs whether or not the save happened.
      Response.Redirect("close.htm")
    End If
  End Sub

  Sub Set_Security(ByVal intListValue As Integer)
    lstType.Items.Add(New ListItem("{ Select Below }", "0"))

    'create a list of values for the listbox
    lstType.Items.Add(New ListItem("Administrator", "1"))
    lstType.Items.Add(New ListItem("User", "2"))

    lstType.DataBind()

    ' With 0, or a value not in the list, the placeholder stays selected because FindByValue finds
    ' nothing and IndexOf returns -1.
    If intListValue <> 0 Then
      Dim intCount As Integer
      intCount = lstType.Items.IndexOf(lstType.Items.FindByValue(intListValue.ToString()))
      If intCount <> -1 Then
        lstType.SelectedIndex = intCount
      End If
    End If
  End Sub

End Class
