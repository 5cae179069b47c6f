' Lets an administrator delete or add secondary categories for either organizations or contacts.
' The ParentTypeID query value picks which one on the first request and is kept in a hidden field
' for every later postback. Page_Load checks access, then on a postback reads hidden delete and
' save flags. A flag of 1 calls Delete_SecondaryCategory or Add_SecondaryCategory, and each one
' builds a parameterized command against the table the parent type selects. Page.DataBind runs
' last so bound controls show the result.
Option Compare Text
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

Public Class ManageSecondaryCategory
    Inherits System.Web.UI.Page
    Dim oVelveRexGlobalSettings As New GlobalSettings()
    Dim objUserDetails
    ''' <summary>
    ''' The connection string is taken from the global settings when the page object is created and
    ''' is shared by both data methods.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' SQL text shared by the two data methods; it is set only for parent type 1 or 2.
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
        ' A valid session is required first, then administrator status checked through a separate
        ' SecurityCheck. Either failure redirects and ends the request, so the data methods cannot
        ' run.
        If chkSession.RunCheck(objUserDetails) = False Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            Dim chkAdmin As New SecurityCheck()
            chkAdmin.UserID = objUserDetails.UserID
            If chkAdmin.IsAdministrator = False Then
                Response.Redirect("denied.aspx")
            End If
        End If

        ' Only the first request reads the query string. A value of 1 titles the tab Organization,
        ' 2 titles it Contact, and any other number is redirected away. Postbacks rely on the
        ' hidden field instead.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                If CInt(hdnParentTypeID.Value) = 1 Then
                    lblTabTitle.Text = "Organization"
                ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                    lblTabTitle.Text = "Contact"
                Else
                    Response.Redirect("denied.aspx")
                End If
            End If
        Else
            ' Deletion is processed before saving. Each numeric flag is reset to empty after it is
            ' read, so resubmitting the form does not repeat an action, while a flag such as "0"
            ' is cleared without acting.
            If IsNumeric(hdnDelete.Value) = True Then
                If CInt(hdnDelete.Value) = 1 Then
                    Delete_SecondaryCategory()
                End If
                hdnDelete.Value = ""
            End If
            If IsNumeric(hdnSave.Value) = True Then
                If CInt(hdnSave.Value) = 1 Then
                    Add_SecondaryCategory()
                End If
                hdnSave.Value = ""
            End If
        End If

        Page.DataBind()

    End Sub

    Sub Delete_SecondaryCategory()
        ' 1 selects the organization secondary table and 2 selects the contact one. The ID from
        ' the hidden field is bound as an Int32 parameter.
        If CInt(hdnParentTypeID.Value) = 1 Then
            strSQL = "Delete From tbl_VCRMOrganizationSecondaryCategory Where SecondaryCategoryID = @SecondaryCategoryID"
        ElseIf CInt(hdnParentTypeID.Value) = 2 Then
            strSQL = "Delete From tbl_VCRMContactSecondaryCategory Where SecondaryCategoryID = @SecondaryCategoryID"
        End If

        ' Executes only when a table branch above has supplied the SQL text.
        If strSQL <> "" Then
            Dim strrowsaffected As Integer
            Dim dbVcrm As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim cmdVcrm As System.Data.Common.DbCommand = dbVcrm.GetSqlStringCommand(strSQL)
            dbVcrm.AddInParameter(cmdVcrm, "@SecondaryCategoryID", DbType.Int32, hdnSecondaryCategoryID.Value)
            strrowsaffected = DirectCast(dbVcrm, Database).ExecuteNonQuery(cmdVcrm)
        End If
    End Sub

    Sub Add_SecondaryCategory()
        ' A blank name inserts nothing. Otherwise the parent type chooses the table, and only the
        ' SecondaryCategory column is written.
        If txtSecondaryCategory.Value <> "" Then
            If CInt(hdnParentTypeID.Value) = 1 Then
                strSQL = "Insert Into tbl_VCRMOrganizationSecondaryCategory (SecondaryCategory) " & _
                    " Values (@SecondaryCategory)"
            ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                strSQL = "Insert Into tbl_VCRMContactSecondaryCategory (SecondaryCategory) " & _
                    " Values (@SecondaryCategory)"
            End If

            If strSQL <> "" Then
                Dim strrowsaffected As Integer
                Dim dbVcrm As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim cmdVcrm As System.Data.Common.DbCommand = dbVcrm.GetSqlStringCommand(strSQL)
                dbVcrm.AddInParameter(cmdVcrm, "@SecondaryCategory", DbType.String, txtSecondaryCategory.Value)
                strrowsaffected = DirectCast(dbVcrm, Database).ExecuteNonQuery(cmdVcrm)
            End If
        End If
    End Sub
End Class
