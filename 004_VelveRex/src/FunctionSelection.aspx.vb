Option Compare Text
Option Strict On
Option Explicit On 

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.velveRex.Library
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class FunctionSelection
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region()
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString()
    Dim strSQL As String
    Public intSelectMode As Integer = 0
    ''' <summary>
    ''' Both fields are public and filled from the query string, and they are set only on first
    ''' load.
    ''' </summary>
    Public strUpdateField As String
    Public strHiddenField As String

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
    ''' updateField is required: without it the user is redirected before the list is built.
    ''' hiddenField is optional, and Page.DataBind runs on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intOrganizationID As Integer = 0

        If Page.IsPostBack = False Then

            If Request.QueryString("updateField") <> "" Then
                strUpdateField = CStr(Request.QueryString("updateField"))
                Display_Managed_Organizations()
            Else
                Response.Redirect("Denied.aspx")
            End If

            If Request.QueryString("hiddenField") <> "" Then
                strHiddenField = CStr(Request.QueryString("hiddenField"))
            End If

        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Lists functions dated today or later, ordered by name. Each item shows as "Name (short
    ''' date)" and uses the function ID as its value.
    ''' </summary>
    Public Sub Display_Managed_Organizations()
        Dim dtrData As SqlClient.SqlDataReader
        Dim strActive As String = ""
        Dim dbGetUser As Sql.SqlDatabase
        Dim strText As String
        Dim strValue As String
        Dim dtmToday As String = CStr(DateTime.Now)
        Dim objDateFormat As New DateFormatTools
        objDateFormat.Region = intRegion

        selFunctions.Items.Clear()
        ' DateDiff counts day boundaries from FunctionDate to @Today, so 0 or less keeps today and
        ' later dates. A function dated tomorrow gives -1 and is listed; one dated yesterday gives
        ' 1 and is dropped. A NULL date gives NULL and fails the comparison.
        strSQL = "Select FunctionID, FunctionName, FunctionDate From tbl_VCRMFunction " & _
                        " WHERE DateDiff(d, FunctionDate, @Today) <= 0 Order By FunctionName"
        strText = ""
        strValue = ""
        dbGetUser = New Sql.SqlDatabase(strConnect)
        Dim cmdFunctions As System.Data.Common.DbCommand = dbGetUser.GetSqlStringCommand(strSQL)
        ' Today's date is passed as a string, produced by CorrectFormat from the local date-time
        ' text, so SQL Server has to parse it into a date.
        dbGetUser.AddInParameter(cmdFunctions, "@Today", DbType.String, objDateFormat.CorrectFormat(dtmToday))
        ' Option Strict On requires the explicit cast, which succeeds only if the reader returned
        ' for this SQL database is a SqlDataReader.
        dtrData = DirectCast(dbGetUser.ExecuteReader(cmdFunctions), SqlClient.SqlDataReader)
        While dtrData.Read()
            If IsDBNull(dtrData("FunctionDate")) = False Then strActive = objDateFormat.DisplayShortFormat(CDate(dtrData("FunctionDate")))
            strText = CStr(dtrData("FunctionName")) & " (" & strActive & ")"
            strValue = dtrData("FunctionID").ToString
            selFunctions.Items.Add(New ListItem(strText, strValue))
        End While
        dtrData.Close()
        dtrData = Nothing
    End Sub

End Class
