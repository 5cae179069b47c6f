' Lets a user who is an administrator and holds the ManageFunctions right delete or add rows in
' the function category table. Page_Load checks access first. On a postback it then reads two
' hidden flag fields set on the client. A flag of 1 calls Delete_FunctionCategory or
' Add_FunctionCategory, and each one runs a single parameterized statement through an Enterprise
' Library SqlDatabase. Page.DataBind runs last, so bound controls show the table after any change.
Option Compare Text
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

Public Class ManageFunctionCategory
    Inherits System.Web.UI.Page
    Dim oVelveRexGlobalSettings As New GlobalSettings()
    Dim objUserDetails
    ''' <summary>
    ''' The connection string is read once, when the page object is built, and both data methods
    ''' reuse it.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Holds the SQL text of the current command; each data method sets it just before building its
    ''' command.
    ''' </summary>
    Dim strSQL As String
    
    
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim chkSession As SecurityCheck = New SecurityCheck()

        ' Three checks run in order: a valid session, administrator status for that user, then the
        ' ManageFunctions right. A single-argument Response.Redirect ends the request, so a user
        ' who fails any check never reaches the postback handling below.
        If chkSession.RunCheck(objUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            chkSession.UserID = objUserDetails.UserID
            If chkSession.IsAdministrator = False Then
                Response.Redirect("denied.aspx")
            Else
                If Not objUserDetails.ManageFunctions Then
                    Response.Redirect("denied.aspx")
                End If
            End If
        End If

        ' Delete is handled before save, so a postback that carries both flags removes a row first
        ' and then inserts one. A numeric flag is cleared after it is read, so the next post does
        ' not repeat the action. An empty or non-numeric flag is skipped.
        If Page.IsPostBack = True Then
            If IsNumeric(hdnDelete.Value) = True Then
                If CInt(hdnDelete.Value) = 1 Then
                    Delete_FunctionCategory()
                End If
                hdnDelete.Value = ""
            End If
            If IsNumeric(hdnSave.Value) = True Then
                If CInt(hdnSave.Value) = 1 Then
                    Add_FunctionCategory()
                End If
                hdnSave.Value = ""
            End If
        End If

        ' Runs after any delete or insert, so data-bound controls reflect the change.
        Page.DataBind()

    End Sub

    Sub Delete_FunctionCategory()
        strSQL = "Delete From tbl_VCRMFunctionCategory Where FunctionCategoryID = @FunctionCategoryID"
        Dim strrowsaffected As Integer
        Dim dbVcrm As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim cmdVcrm As System.Data.Common.DbCommand = dbVcrm.GetSqlStringCommand(strSQL)
        ' The category ID comes from a hidden field as text and is passed as a typed Int32
        ' parameter instead of being joined into the SQL text.
        dbVcrm.AddInParameter(cmdVcrm, "@FunctionCategoryID", DbType.Int32, hdnFunctionCategoryID.Value)
        strrowsaffected = DirectCast(dbVcrm, Database).ExecuteNonQuery(cmdVcrm)
    End Sub

    Sub Add_FunctionCategory()
        ' An empty name inserts nothing; only the FunctionCategory column is written.
        If txtFunctionCategory.Value <> "" Then
            strSQL = "Insert Into tbl_VCRMFunctionCategory (FunctionCategory) " & _
                " Values (@FunctionCategory)"
            Dim strrowsaffected As Integer
            Dim dbVcrm As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim cmdVcrm As System.Data.Common.DbCommand = dbVcrm.GetSqlStringCommand(strSQL)
            dbVcrm.AddInParameter(cmdVcrm, "@FunctionCategory", DbType.String, txtFunctionCategory.Value)
            strrowsaffected = DirectCast(dbVcrm, Database).ExecuteNonQuery(cmdVcrm)
        End If
    End Sub
End Class
