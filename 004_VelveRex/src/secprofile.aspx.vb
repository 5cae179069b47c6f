Option Compare Text
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

''' <summary>
''' Admin edit form for one security profile, with a dropdown of existing profiles plus a "New
''' Profile" entry and a script array of descriptions that the page script can look up by list
''' position.
''' </summary>
Public Class secprofile
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' One SecurityCheck instance is shared by Page_Load and Update_Click.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' This is public so the markup can write the spDesc script built in Set_SecurityProfiles.
    ''' </summary>
    Public strJS1 As String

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

    Private objUserDetails
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Page.IsPostBack = False Then

            ' The list and the script array are filled before the rights check, so a user who
            ' passes RunCheck but is not an administrator still sees the profiles, with updating
            ' disabled.
            Set_SecurityProfiles()

            'Disable the submit button, and then re-enable it if they have Admin rights
            btnUpdate.Enabled = False

            If oSecurityCheck.RunCheck(objUserDetails) Then
                If oSecurityCheck.IsAdministrator() Then
                    btnUpdate.Enabled = True
                End If
            Else
                Response.Redirect("denied.aspx?ErrorID=1001")
            End If

        End If

    End Sub

    ''' <summary>
    ''' A selected value of 0, the inserted "New Profile" item, inserts a new row; any other value
    ''' updates the profile with that ID.
    ''' </summary>
    Sub Update_Click(ByVal objSender As System.Object, ByVal objArgs As System.EventArgs)

        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        ElseIf Not oSecurityCheck.IsAdministrator() Then
            Response.Redirect("denied.aspx")
        End If

        ' The item's string value is converted to Integer by assignment.
        Dim intSecurityProfileID As Integer = lstSecProfiles.SelectedItem.Value
        Dim intRowsAffected As Integer
        Dim strSQL As String
        Dim db As SqlDatabase

        If intSecurityProfileID = 0 Then

            Dim strHeader As String = "(ProfileName, ProfileDesc, CanEditRecords, CantEditPrivate, CantViewPrivate)"
            ' New profiles start with all three flag columns set to 0.
            Dim strValues As String = "(@ProfileName, @ProfileDesc, 0, 0, 0)"
            strSQL = "INSERT INTO tbl_VCRMSecurityProfiles " & strHeader & " VALUES " & strValues

        Else

            ' The Integer ID is concatenated into the SQL, while the name and description go in as
            ' parameters.
            strSQL = "UPDATE tbl_VCRMSecurityProfiles Set ProfileName = @ProfileName, ProfileDesc = @ProfileDesc WHERE SecProfileID = " & intSecurityProfileID

        End If

        db = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ProfileName", DbType.String, txtProfileName.Text)
        db.AddInParameter(cmd, "@ProfileDesc", DbType.String, txtProfileDesc.Text)
        intRowsAffected = db.ExecuteNonQuery(cmd)

        ' After the write the browser is sent to close.htm.
        Response.Redirect("close.htm")

    End Sub

    Sub Set_SecurityProfiles()

        strSQL = "Select SecProfileID, ProfileName, ProfileDesc From tbl_VCRMSecurityProfiles Order By SecProfileID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsOrg As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        ' intCount is incremented before use, so the array starts at index 1, matching list
        ' positions once "New Profile" takes index 0. With profiles A and B the list is New(0),
        ' A(1), B(2), and spDesc[1] holds A's description.
        strJS1 = "var spDesc = new Array()" & vbCrLf
        Dim intCount As Integer = 0
        While dsOrg.Read = True
            intCount += 1
            lstSecProfiles.Items.Add(New ListItem(dsOrg.Item("ProfileName"), dsOrg.Item("SecProfileID")))

            Dim strDesc As String = dsOrg.Item("ProfileDesc")
            ' Backslashes are escaped first so the escapes added afterwards are not doubled:
            ' "it's" becomes "it\'s", whereas reversing the order would give "it\\'s".
            strDesc = Replace(strDesc, "\", "\\")
            strDesc = Replace(strDesc, "'", "\'")
            strDesc = Replace(strDesc, vbCrLf, "")
            strDesc = Replace(strDesc, vbLf, "")
            strDesc = Replace(strDesc, vbCr, "")
            strDesc = Replace(strDesc, "<", "\u003C")
            strJS1 &= "spDesc[" & intCount & "] = '" & strDesc & "';" & vbCrLf

        End While

        dsOrg.Close()

        lstSecProfiles.DataBind()
        ' This is inserted after the loop so it sits at index 0 with value "0", which Update_Click
        ' treats as an insert.
        lstSecProfiles.Items.Insert(0, New ListItem("New Profile", "0"))

    End Sub


End Class
