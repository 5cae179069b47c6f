Option Compare Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.VelveRex

Public Class attachments : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies TrimPath, the prefix for links to rows that hold a reference rather than stored
    ''' bytes.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strTrimPath As String = oVelveRexGlobalSettings.TrimPath
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' Page mode 2 replaces the grid with a plain list of names. The value is kept across postbacks
    ''' in hdnPageMode.
    ''' </summary>
    Dim intPageMode As Integer = 0
    Public strUpdateGUID, strCorrespondenceID As String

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
    ''' After the security check, the first request either purges this edit's unsaved rows or lists
    ''' them. A postback can delete one row named by hdnSeqNum and then relists.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objUserDetails As Object = Nothing
        ' When the check fails, the user is redirected to the denied page with error 1001.
        If Not New SecurityCheck().RunCheck(objUserDetails) Then Response.Redirect("Denied.aspx?ErrorID=1001")
        ' Both IDs start empty, and every check below treats an empty string as "not given".
        strCorrespondenceID = ""
        strUpdateGUID = ""
        If Not (Page.IsPostBack) Then

            If IsNumeric(Request.QueryString.Item("pagemode")) Then
                intPageMode = CInt(Request.QueryString.Item("pagemode"))
            End If

            If Not CStr(Request.QueryString.Item("CorrespondenceID")) = "" Then
                strCorrespondenceID = CStr(Request.QueryString.Item("CorrespondenceID"))
                hdnCorrespondenceID.Value = strCorrespondenceID
            End If

            strUpdateGUID = CStr(Request.QueryString.Item("UpdateGuid"))
            hdnUpdateGuid.Value = strUpdateGUID

            ' A numeric ClearAll of 1 purges rows and skips the listing. Any other numeric
            ' ClearAll neither purges nor lists.
            If IsNumeric(Request.QueryString.Item("ClearAll")) Then
                If CInt(Request.QueryString.Item("ClearAll")) = 1 Then
                    'Delete any null values from the Attachment table since they occurred on a cancelled entry and serve no purpose)
                    Call Delete_Null_Attachments(strUpdateGUID)
                End If
            Else
                'Show Attachments based on the navigation of Page
                Call Show_Attachments(strCorrespondenceID, strUpdateGUID)
                ' Stored so that postbacks keep the same layout.
                hdnPageMode.Value = intPageMode.ToString
            End If

        Else

            'a postback occurred
            If IsNumeric(hdnPageMode.Value) Then
                intPageMode = CInt(hdnPageMode.Value)
            End If

            strUpdateGUID = hdnUpdateGuid.Value
            Dim intSeqNum As Integer
            ' A non-numeric or empty hdnSeqNum becomes 0, which means no row is deleted.
            If IsNumeric(hdnSeqNum.Value) Then
                intSeqNum = CInt(hdnSeqNum.Value)
            Else
                intSeqNum = 0
            End If
            If Not hdnCorrespondenceID.Value = "" Then
                strCorrespondenceID = hdnCorrespondenceID.Value
            Else
                strCorrespondenceID = ""
            End If

            ' A delete needs both a sequence number and an update GUID. The grid is rebuilt
            ' afterwards, so it reflects the removal.
            If (Not intSeqNum = 0 And Not strUpdateGUID = "") Then
                Call Delete_Attachment(strUpdateGUID, strCorrespondenceID, intSeqNum)
            End If
            Call Show_Attachments(strCorrespondenceID, strUpdateGUID)
        End If

        Page.DataBind()
    End Sub
    ''' <summary>
    ''' The query depends on which IDs are present. The rows are ordered by ABS(SeqNum), so negative
    ''' and positive numbers interleave by magnitude. Both parameters are always added, even when
    ''' the statement uses only one.
    ''' </summary>
    Sub Show_Attachments(ByVal CorrespondenceID As String, ByVal UpdateGUID As String)
        If Not UpdateGUID = "" Then
            strSQL = "SELECT CorrespondenceID, UpdateGUID, SeqNum, FileName, FileSize, DateEntered FROM tbl_VCRMContactCorrespondenceAttachments " & _
                     "WHERE UpdateGUID = @UpdateGUID Order By ABS(SeqNum)"

        End If
        ' When both IDs are present, this narrower query replaces the one chosen above.
        If Not UpdateGUID = "" And Not CorrespondenceID = "" Then
            strSQL = "SELECT CorrespondenceID, UpdateGUID, SeqNum, FileName, FileSize, DateEntered FROM tbl_VCRMContactCorrespondenceAttachments  " & _
                     "WHERE CorrespondenceID = @CorrespondenceID  AND UpdateGUID = @UpdateGUID Order By ABS(SeqNum)"
        End If
        Dim db As New SqlDatabase(strConnect)
        Dim cmdDatabaseCommand As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.NVarChar, UpdateGUID)
        db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.NVarChar, CorrespondenceID)

        Dim dset As DataSet = db.ExecuteDataSet(cmdDatabaseCommand)
        dgAttachments.DataSource = dset.Tables(0).DefaultView
        dgAttachments.DataBind()
        ' In mode 2 an empty result hides the grid here. When there are rows, CheckAttachment
        ' hides it as each row binds.
        If intPageMode = 2 AndAlso dset.Tables(0).Rows.Count = 0 Then
            dgAttachments.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' The delete is narrowed by CorrespondenceID when one is known. Returns the number of rows
    ''' removed, or 0 when no statement was built.
    ''' </summary>
    Function Delete_Attachment(ByVal UpdateGUID As String, ByVal CorrespondenceID As String, ByVal intSeqNum As Integer) As Integer
        Dim rowsAffected As Integer = 0
        strSQL = ""
        If Not UpdateGUID = "" And Not intSeqNum = 0 Then
            ' intSeqNum is an Integer, so its text is always a plain number.
            strSQL = "DELETE FROM tbl_VCRMContactCorrespondenceAttachments  WHERE UpdateGUID = @UpdateGUID AND SeqNum = " & intSeqNum.ToString
        End If
        If Not UpdateGUID = "" And Not CorrespondenceID = "" And Not intSeqNum = 0 Then
            strSQL = "DELETE FROM tbl_VCRMContactCorrespondenceAttachments  WHERE UpdateGUID = @UpdateGUID AND SeqNum = " & intSeqNum.ToString & " And CorrespondenceID = @CorrespondenceID"
        End If
        If Not strSQL = "" Then
            Dim db As New SqlDatabase(strConnect)
            Dim cmdDatabaseCommand As Common.DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.NVarChar, UpdateGUID)
            db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.NVarChar, CorrespondenceID)
            rowsAffected = db.ExecuteNonQuery(cmdDatabaseCommand)
        End If
        Return rowsAffected
    End Function
    ''' <summary>
    ''' Removes this edit's rows that either lack a correspondence or have a negative sequence. For
    ''' example, rows with SeqNum -1 and -2 go, while a row with SeqNum 3 and a CorrespondenceID
    ''' stays.
    ''' </summary>
    Sub Delete_Null_Attachments(ByVal UpdateGUID As String)
        Dim rowsAffected As Integer
        strSQL = "DELETE FROM tbl_VCRMContactCorrespondenceAttachments  " & _
                 "Where UPDateGUID = @UpdateGUID " & _
                 " AND (CorrespondenceID IS NULL OR SeqNum < 0)"
        Dim db As New SqlDatabase(strConnect)
        Dim cmdDatabaseCommand As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.NVarChar, UpdateGUID)
        rowsAffected = db.ExecuteNonQuery(cmdDatabaseCommand)
    End Sub
    ''' <summary>
    ''' Runs as each grid item binds. For data rows it formats the date, points the link at stored
    ''' bytes or at TrimPath, and in mode 2 adds the link text to the literal.
    ''' </summary>
    Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' Header and footer items have no DataItem, so only item and alternating-item rows are
        ' handled.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objDataRowView As DataRowView
            Dim HypAttach As HtmlControls.HtmlAnchor
            objDataRowView = CType(objArgs.Item.DataItem, System.Data.DataRowView)
            HypAttach = CType(objArgs.Item.FindControl("hypAttach"), HtmlControls.HtmlAnchor)
            Dim objDateFormatTools As New AlreRen.velveRex.Library.DateFormatTools
            objDateFormatTools.Region = intRegion
            Dim lblDateEntered As Label
            lblDateEntered = CType(objArgs.Item.FindControl("lblDateEntered"), Label)
            ' A NULL DateEntered leaves the label as the template set it.
            If Not IsDBNull(objDataRowView("DateEntered")) Then
                lblDateEntered.Text = objDateFormatTools.DisplayFormat(CDate(objDataRowView("DateEntered")))
            End If
            'determine if it is a database stored attachment or a trimfilereference
            If CInt(objDataRowView("FileSize")) > 0 Then
                'this is an attachment stored in the database
                HypAttach.HRef = "getattachment.aspx?updateGUID=" & objDataRowView("UpdateGUID").ToString & "&SeqNum=" & CStr(objDataRowView("SeqNum"))
            Else
                'this could be a TRIMFileReference or external file reference
                'use the trim path and the filename
                HypAttach.HRef = strTrimPath & CStr(objDataRowView("FileName"))
            End If

            'If the pagemode=2, hide the datagrid and list each attachment name once in the literal
            If intPageMode = 2 Then
                dgAttachments.Visible = False
                ' This is a case-insensitive substring search, so a name that is already contained
                ' in the list, such as "a.pdf" inside "data.pdf", is not added again.
                If InStr(ltAttachmentList.Text, HypAttach.InnerText, CompareMethod.Text) = 0 Then
                    ltAttachmentList.Text = ltAttachmentList.Text & HypAttach.InnerText & "&nbsp;"
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Exposes the field that Page_Load resets and fills on every request.
    ''' </summary>
    Public Property UpdateGUID() As String
        Get
            Return strUpdateGUID
        End Get
        Set(ByVal Value As String)
            strUpdateGUID = Value
        End Set
    End Property

    Public Property CorrespondenceID() As String
        Get
            Return strCorrespondenceID
        End Get
        Set(ByVal Value As String)
            strCorrespondenceID = Value
        End Set
    End Property

End Class
