Option Compare Text
Option Strict On
Option Explicit On

#Region " Imports "
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
#End Region

''' <summary>
''' Lets an administrator choose which security profiles a user holds, using two list boxes: every
''' profile in lstAvailable and the user's current ones in lstCurrent. On first load, the UserID
''' from the query string is kept in a hidden field, both lists are filled, and OK is enabled only
''' for administrators. On postback, the comma-separated profile IDs posted in memlist replace the
''' user's rows in tbl_VCRMUserSecurityProfiles inside one TransactionScope, and the page then
''' redirects to close.htm. Because the delete runs before the inserts, the stored set ends up
''' matching the posted list.
''' </summary>
Public Class apply_security_profile
    Inherits System.Web.UI.Page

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

#Region " Private variables "
    Dim oSecurityCheck As New SecurityCheck
    Dim aryMemList As String()

    ''' <summary>
    ''' strConnect is set at the top of Page_Load, and every data method below relies on it being
    ''' set first.
    ''' </summary>
    Dim strConnect As String
    Dim strSQL As String

    Dim oVelveRexGlobalSettings As New GlobalSettings

    Dim objUserDetails As Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Set objects
        strConnect = oVelveRexGlobalSettings.ConnectionString

        'Check if load..
        If Page.IsPostBack = False Then
            ' The hidden field carries the user id into the postback, where the delete and insert
            ' methods read it.
            hdnUserID.Value = Request.QueryString("UserID")
            'Populate Lists.
            Set_SecurityProfiles()
            ' Current profiles are loaded only for a numeric id. Anything else becomes "0", so the
            ' later CInt calls do not throw.
            If IsNumeric(hdnUserID.Value) Then
                Set_UserProfiles()
            Else
                hdnUserID.Value = "0"
            End If
            '-------------------------
            ' Disable Save button
            '-------------------------
            btnOK.Disabled = True
            ' The OK button stays disabled unless RunCheck passes and the caller is an
            ' administrator.
            If oSecurityCheck.RunCheck(objUserDetails) Then
                If oSecurityCheck.IsAdministrator Then
                    btnOK.Disabled = False
                End If
            End If
        Else
            'Process list.
            Dim strMemList As String
            strMemList = memlist.Value
            ' The administrator check is repeated on postback, so saving depends on this
            ' server-side test and not on the button's disabled state.
            If IsNumeric(hdnUserID.Value) AndAlso oSecurityCheck.RunCheck(objUserDetails) AndAlso oSecurityCheck.IsAdministrator Then
                ' The delete and the inserts commit together. If an insert throws (for example,
                ' CInt on a non-numeric entry), Complete is never reached and the delete is rolled
                ' back, leaving the earlier profiles in place.
                Using tsProfiles As New System.Transactions.TransactionScope
                    If strMemList <> "" Then
                        ' For example, "3,7" splits into "3" and "7", which gives two inserted
                        ' rows after the delete.
                        aryMemList = Split(strMemList, ",", -1, CompareMethod.Text)
                        Delete_UserSecurityProfiles()
                        Assign_UserSecurityProfiles()
                    Else
                        'Nothing assigned so lets delete all.
                        Delete_UserSecurityProfiles()
                    End If
                    tsProfiles.Complete()
                End Using
            End If
            'Close this window.
            Response.Redirect("close.htm")
        End If

    End Sub

    ''' <summary>
    ''' Removes every profile row for the user held in hdnUserID, which clears the way for
    ''' Assign_UserSecurityProfiles.
    ''' </summary>
    Sub Delete_UserSecurityProfiles()

        'This sub clears all the user profiles on the lists.

        strSQL = "Delete From tbl_VCRMUserSecurityProfiles Where UserID = @UserID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@UserID", DbType.Int32, CInt(hdnUserID.Value))
        Dim RowsAffected As Integer
        RowsAffected = db.ExecuteNonQuery(cmd)

    End Sub

    ''' <summary>
    ''' Inserts one row for each entry of aryMemList, creating a new database object and command on
    ''' each pass. Duplicate IDs in the list lead to repeated insert attempts for the same pair.
    ''' </summary>
    Sub Assign_UserSecurityProfiles()

        'This sub assigns all the user profiles on the list.

        Dim intCounter As Integer
        Dim strListValues As String
        Dim strProfileSafe As String
        Dim RowsAffected As Integer
        strProfileSafe = "(UserID, SecProfileID)"
        For intCounter = 0 To aryMemList.Length - 1
            strListValues = "(@UserID, @SecProfileID)"
            ' The column list and parameter placeholders never change; only the two parameter
            ' values differ from row to row.
            strSQL = "INSERT INTO tbl_VCRMUserSecurityProfiles " & strProfileSafe & " VALUES " & strListValues
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@UserID", DbType.Int32, CInt(hdnUserID.Value))
            db.AddInParameter(cmd, "@SecProfileID", DbType.Int32, CInt(aryMemList(intCounter)))
            RowsAffected = db.ExecuteNonQuery(cmd)
        Next

    End Sub

    Sub Set_SecurityProfiles()

        ' Fills lstAvailable with every profile sorted by name, using ProfileName as the text and
        ' SecProfileID as the value; profiles the user already holds are not filtered out here.
        strSQL = "Select SecProfileID, ProfileName From tbl_VCRMSecurityProfiles Order By ProfileName"
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        While dr.Read()
            lstAvailable.Items.Add(New ListItem(CType(dr("ProfileName"), String), CType(dr("SecProfileID"), String)))
        End While
        lstAvailable.DataBind()
        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' This is called only after hdnUserID has passed IsNumeric, and CInt turns it into an integer
    ''' before it is placed in the SQL text.
    ''' </summary>
    Sub Set_UserProfiles()

        strSQL = "Select tbl_VCRMSecurityProfiles.SecProfileID, " & _
            "tbl_VCRMSecurityProfiles.ProfileName " & _
            "From tbl_VCRMSecurityProfiles " & _
            "Inner Join tbl_VCRMUserSecurityProfiles ON " & _
            "tbl_VCRMUserSecurityProfiles.SecProfileID = tbl_VCRMSecurityProfiles.SecProfileID " & _
            " Where UserID = " & CInt(hdnUserID.Value) & " Order By ProfileName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        While dr.Read()
            lstCurrent.Items.Add(New ListItem(CType(dr("ProfileName"), String), CType(dr("SecProfileID"), String)))
        End While
        lstCurrent.DataBind()
        dr.Close()
        dr = Nothing

    End Sub

End Class
