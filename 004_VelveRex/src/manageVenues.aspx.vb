Option Compare Text

Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Page that admits only users with ManageFunctions and sets or clears a venue's ToBeDeleted flag
''' on postback, then reloads itself.
''' </summary>
Public Class ManageVenues
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnVenueID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnEdit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRefresh As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClose As System.Web.UI.HtmlControls.HtmlInputButton

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' The connection string is read when each page instance is built.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' Declared As Object, so the ManageFunctions lookup in Page_Load is late-bound and resolved at
    ''' run time.
    ''' </summary>
    Dim objUserDetails As Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim numrows As Integer
        Dim oSecurityCheck As New SecurityCheck
        ' A failed check redirects with ErrorID 1001, and a user without ManageFunctions is
        ' redirected without one. Response.Redirect ends the response, so nothing below runs in
        ' either case.
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            If Not (objUserDetails.ManageFunctions) Then
                Response.Redirect("denied.aspx")
            End If
        End If

        If Page.IsPostBack Then
            ' A value of 1 flags the venue and -1 clears the flag, so the row itself is never
            ' removed. Any other number, or an empty venue ID, changes nothing.
            If IsNumeric(hdnDelete.Value) = True Then
                If Not (hdnVenueID.Value = "") Then

                    Dim db As New SqlDatabase(strConnect)

                    If CInt(hdnDelete.Value) = 1 Then
                        strSQL = "Update tbl_VCRMVenue Set ToBeDeleted = 1 Where VenueID = @VenueID"
                        Dim cmdDelete As DbCommand = db.GetSqlStringCommand(strSQL)
                        ' The ID is sent as a parameter rather than concatenated into the SQL
                        ' text.
                        db.AddInParameter(cmdDelete, "@VenueID", DbType.String, hdnVenueID.Value)
                        numrows = db.ExecuteNonQuery(cmdDelete)

                    ElseIf CInt(hdnDelete.Value) = -1 Then
                        strSQL = "Update tbl_VCRMVenue Set ToBeDeleted = 0 Where VenueID = @VenueID"
                        Dim cmdRestore As DbCommand = db.GetSqlStringCommand(strSQL)
                        db.AddInParameter(cmdRestore, "@VenueID", DbType.String, hdnVenueID.Value)
                        numrows = db.ExecuteNonQuery(cmdRestore)
                    End If

                End If
            End If
            ' Every postback ends in a plain GET of the same page, so a browser refresh does not
            ' resend the delete or restore.
            Response.Redirect("ManageVenues.aspx")
        End If
    End Sub

End Class
