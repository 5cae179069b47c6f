Option Compare Text
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library

Public Class report_list
    Inherits System.Web.UI.Page

    Private oVelveRexGlobalSettings As GlobalSettings = New GlobalSettings()
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim oSecurityCheck As New SecurityCheck()

    Dim oUserDetails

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnCanRunReports As Boolean
        Dim intDMode As Integer
        Dim intReportSecurityLevel As Integer = 1 'Must be at least user

        blnCanRunReports = False

        'check who has rights to run reports...

        Dim secCheck As New SecurityCheck()
        If secCheck.RunCheck(oUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            If oUserDetails.CanRunReports = True Then
                blnCanRunReports = True
                intReportSecurityLevel = 2
            End If

            If oUserDetails.CanRunAdminReports = True Then
                blnCanRunReports = True
                intReportSecurityLevel = 1
            End If

        End If

        If (Not blnCanRunReports) Then
            Server.Transfer("denied.aspx")
        End If

        If Not Page.IsPostBack Then
            'see if we can load the previously open DD... 0 = closed 1 = open
            If IsNumeric(Request.QueryString("dmode")) Then
                intDMode = CInt(Request.QueryString("dmode"))
            Else
                intDMode = 0
            End If

            If IsNumeric(Request.QueryString("del")) = True Then
                If CInt(Request.QueryString("del")) = 1 Then
                    'do a bit of validation...
                    If IsNumeric(Request.QueryString("reportid")) Then
                        'do the delete...
                        If oSecurityCheck.RunCheck(oUserDetails) Then
                            If oSecurityCheck.IsAdministrator() Then
                                Delete_Report(CInt(Request.QueryString("reportid")))
                            End If

                        End If

                    End If
                End If
            End If

            'build our list of reports
            Set_Reports(intReportSecurityLevel, intDMode)

        End If

    End Sub

    Sub Delete_Report(ByVal intReportID As Integer)

        Dim intNonQuery As Integer
        Dim objSQLHelper As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim strDeleteSQL As String

        strDeleteSQL = "DELETE FROM tbl_Reports WHERE ReportID = " & intReportID.ToString

        objSQLHelper = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        intNonQuery = objSQLHelper.ExecuteNonQuery(CommandType.Text, strDeleteSQL)

    End Sub

    Sub Set_Reports(ByVal intSecurity As Integer, ByVal intDMode As Integer)
        'work out which starting letter to filter the reports on
        Dim intAlpha As Integer
        Dim strAlpha As String

        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        'use the security variable to decide which types of reports to show
        strSQL = "SELECT ReportID, ReportName, Security, LastUpdated FROM tbl_Reports"

        Select Case intSecurity
            Case 1 'Administrators should see all
                strSQL = strSQL & " WHERE Security IN (1,2)"
            Case 2 'Users should only see user reports...
                strSQL = strSQL & " WHERE Security IN (2)"
        End Select

        If strAlpha <> "" Then
            strSQL = strSQL & " AND ReportName Like '" & strAlpha & "%'"
        End If

        If intDMode = 1 Then strSQL = strSQL & " AND Status = 1"

        strSQL = strSQL & " ORDER BY ReportName"

        Dim dsGrid As New DataSet
        Dim objSQLHelper As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase

        objSQLHelper = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        dsGrid = objSQLHelper.ExecuteDataSet(CommandType.Text, strSQL)

        dgReports.DataSource = dsGrid.Tables(0).DefaultView
        dgReports.DataBind()

        dsGrid.Dispose()
        dsGrid = Nothing

    End Sub

    Sub CheckReport(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        'this gets run for every row in the datagrid and allows us to individually format columns etc...
        'we can add an attribute to each row and use this for row clicking...
        Dim drvRowView As DataRowView
        Dim strReportName As String

        'this particular line identifies that this row exists in the Datagrid and
        'not in the Header, Pager or Footer regions.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'we call a public function which takes in the ID and does the selecting for us.
            drvRowView = objArgs.Item.DataItem

            Dim intReportID As Integer = 0

            strReportName = ""

            'do some spot checks to make sure that we display the correct information.
            If Not IsDBNull(drvRowView("ReportID")) Then intReportID = drvRowView("ReportID")

            If Not IsDBNull(drvRowView("ReportName")) Then
                strReportName = drvRowView("ReportName")
                strReportName = Replace(strReportName, "\", "\\")
                strReportName = Replace(strReportName, "'", "\'")
            End If

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intReportID.ToString & "', '" & strReportName & "');"

            Dim oLabel As Label
            'get the type of report from the security...
            oLabel = objArgs.Item.FindControl("lblType")

            If Not IsDBNull(drvRowView("Security")) Then
                Select Case drvRowView("Security")
                    Case 1
                        oLabel.Text = "Administrator"
                    Case 2
                        oLabel.Text = "User"
                End Select
            End If

            Dim dateLast As Date
            Dim strDate As String

            oLabel = objArgs.Item.FindControl("lastdate")

            If Not IsDBNull(drvRowView("LastUpdated")) Then
                dateLast = drvRowView("LastUpdated")
                Select Case intRegion
                    Case 1
                        strDate = Format(dateLast, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDate = Format(dateLast, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDate = Format(dateLast, "dd/MM/yyyy h:mm:ss tt")
                End Select
                oLabel.Text = strDate
            End If
        End If
    End Sub

End Class
