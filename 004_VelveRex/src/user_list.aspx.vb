Option Compare Text

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


'Import Database specific namespaces
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient

Imports AlreRen.velveRex.Library

Public Class user_list
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    Dim oSecurityCheck As New SecurityCheck
    Private objUserDetails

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

        ' Deletion and listing happen only on the first request, not on postbacks.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("del")) Then
                ' Verify User
                If CInt(Request.QueryString("del")) = 1 AndAlso IsNumeric(Request.QueryString("userid")) Then
                    If oSecurityCheck.RunCheck(objUserDetails) Then
                        If oSecurityCheck.IsAdministrator Then
                            ' The query-string text is converted to Integer when passed to the
                            ' ByVal Integer parameter.
                            Call Delete_SystemUser(Request.QueryString("userid"))
                        End If
                    End If
                End If
            End If

            ' Runs after any delete, so the grid reflects the removal.
            Call Set_SystemUsers()
        End If

    End Sub

    Sub Delete_SystemUser(ByVal intUserID As Integer)

        Dim intReturn As Integer
        ' The parameter is an Integer, so only its numeric text is appended to the statement.
        Dim strSQL As String = "DELETE FROM tbl_Users WHERE UserID = " & intUserID

        ' Both methods switch the shared strConnect field to BelroLorDSN when BelroLor is enabled,
        ' so users are listed and deleted in the same database.
        If oVelveRexGlobalSettings.EnableBelroLor Then
            strConnect = oVelveRexGlobalSettings.BelroLorDSN
        End If

        Dim objectDB As New SqlDatabase(strConnect)
        intReturn = objectDB.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    Sub Set_SystemUsers()

        strSQL = "SELECT UserID, Username, FirstName, LastName FROM tbl_Users ORDER BY LastName"

        If oVelveRexGlobalSettings.EnableBelroLor Then
            strConnect = oVelveRexGlobalSettings.BelroLorDSN
        End If

        Dim objectDB As New SqlDatabase(strConnect)
        Dim DS As DataSet = objectDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' Binds the first table's default view, which keeps the LastName order from the query.
        dgUsers.DataSource = DS.Tables(0).DefaultView
        dgUsers.DataBind()

    End Sub


    Public Sub CheckUser(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        'Check to see if the current row if an item or an alternating item:
        If ((objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem)) Then

            'Use a typecast to get the data element of the current row:
            Dim objItem As DataRowView
            objItem = CType(objArgs.Item.DataItem, DataRowView)

            Dim objHyper As Label = CType(objArgs.Item.FindControl("lblUserFullName"), Label)


            ' A NULL UserID is passed to cmdSelect as 0.
            Dim intUserID As Integer = 0
            Dim strFullname As String = ""

            If Not IsDBNull(objItem("UserID")) Then
                intUserID = objItem("UserID")
            End If

            strFullname = "" & objItem("LastName") & ", " & objItem("FirstName")

            ' The name is encoded two ways: the JavaScript-escaped form goes inside the
            ' single-quoted cmdSelect argument, so a name like "O'Neil, Ann" has its apostrophe
            ' escaped rather than ending the string, while the label gets the HTML-encoded form.
            Dim strFullnamecleaned As String = HttpUtility.JavaScriptStringEncode(strFullname)

            objHyper.Text = HttpUtility.HtmlEncode(strFullname)

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intUserID.ToString & "', '" & strFullnamecleaned & "');"

        End If
    End Sub

End Class
