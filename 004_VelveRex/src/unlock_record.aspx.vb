Option Compare Text

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient


Imports AlreRen.velveRex.Library


Public Class unlock_record
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region

    Private objUserDetails
    Dim strParentID As String = ""
    ''' <summary>
    ''' Defaults to 1 (the organization table) and is overwritten only when ParentTypeID in the
    ''' query string is numeric.
    ''' </summary>
    Dim intParentTypeID As Integer = 1
    Dim oSecurityCheck As New SecurityCheck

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

        ' User Verification
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            ' Response.Redirect with a single argument ends the response, so the unlock code below
            ' never runs when the check fails.
            Response.Redirect("denied.aspx")
        End If

        If IsNumeric(Request.QueryString("ParentTypeID")) Then
            ' IsNumeric guards the implicit conversion; a value such as "1.5" passes the check and
            ' is rounded to 2 on assignment.
            intParentTypeID = Request.QueryString("ParentTypeID")

            If Request.QueryString("ParentID") <> "" Then

                strParentID = Request.QueryString("ParentID")
                Unlock_Record(strParentID, intParentTypeID)

            End If
        End If

        ' Every request that passes the security check ends here, whether or not an unlock was
        ' attempted.
        Response.Redirect("system_module.aspx")

    End Sub

    Function Unlock_Record(ByVal ParentID As String, ByVal ParentTypeID As Integer) As Boolean

        ' Lock_Lookup runs first and sets the shared strSQL field, which is then overwritten with
        ' the UPDATE text below.
        Dim intLock As Integer = Lock_Lookup(ParentID, ParentTypeID)

        ' Unlocks only when the stored lock holder equals the current UserID or UserType is 1; for
        ' example, a record locked by user 7 is released for user 7 but not for user 9 of type 2.
        If intLock = objUserDetails.UserID Or (objUserDetails.UserType = 1) Then
            'Unlock record

            If ParentTypeID = 1 Then
                ' Setting RecordLockedBy to 0 matches what Lock_Lookup reports for an unlocked or
                ' NULL lock.
                strSQL = "Update tbl_VCRMOrganization SET RecordLockedBy = 0  Where OrganizationID = @ParentID"
            Else
                strSQL = "Update tbl_VCRMContact SET RecordLockedBy = 0  Where ContactID = @ParentID"
            End If

            Dim intReturn As Integer
            Dim objectDB As New SqlDatabase(strConnect)
            Dim objCommand As DbCommand = objectDB.GetSqlStringCommand(strSQL)
            objectDB.AddInParameter(objCommand, "@ParentID", DbType.String, ParentID)
            intReturn = objectDB.ExecuteNonQuery(objCommand)

        End If

        ' Returns True whether or not the update ran or matched any rows.
        Return True

    End Function

    Function Lock_Lookup(ByVal ParentID As String, ByVal ParentTypeID As Integer) As Integer

        Dim intRecordLockedBy As Integer = 0

        If ParentTypeID = 1 Then
            strSQL = "SELECT RecordLockedBy FROM tbl_VCRMOrganization WHERE OrganizationID = @ParentID"
        ElseIf ParentTypeID = 2 Then
            strSQL = "SELECT RecordLockedBy FROM tbl_VCRMContact WHERE ContactID = @ParentID"
        End If

        ' For a type other than 1 or 2 no SELECT text is assigned; on a fresh page strSQL is still
        ' Nothing, which VB compares equal to "", so no query runs and 0 is returned.
        If strSQL <> "" Then

            Dim objectDB As New SqlDatabase(strConnect)
            Dim objCommand As DbCommand = objectDB.GetSqlStringCommand(strSQL)
            objectDB.AddInParameter(objCommand, "@ParentID", DbType.String, ParentID)
            Dim objRecord As SqlDataReader = CType(objectDB.ExecuteReader(objCommand), SqlDataReader)

            If objRecord.Read Then
                If Not IsDBNull(objRecord.Item("RecordLockedBy")) Then
                    intRecordLockedBy = objRecord.Item("RecordLockedBy")
                End If
            End If
            objRecord.Close()
            objRecord = Nothing

        End If

        Return intRecordLockedBy

    End Function

End Class
