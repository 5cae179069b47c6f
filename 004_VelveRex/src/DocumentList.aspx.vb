Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class DocumentList
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnRecordID As HtmlInputHidden
    Protected WithEvents hdnSeqNum As HtmlInputHidden
    Protected WithEvents dgDocuments As System.Web.UI.WebControls.DataGrid

    Private oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Read once for each page instance from the settings object created just above.
    ''' </summary>
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String
    Private objUserDetails

#Region " Web Form Designer Generated Code "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objSecurityCheck As New SecurityCheck

        ' Response.Redirect ends the request by default, so nothing below runs for a user who
        ' fails the check.
        If Not objSecurityCheck.RunCheck(objUserDetails) Then Response.Redirect("Denied.aspx?ErrorID=1001")

        ' On the first request, RecordID goes into a hidden field so that postbacks keep it. A
        ' non-numeric value leaves the field empty, and the list then finds no rows.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("RecordID")) Then
                hdnRecordID.Value = Request.QueryString("RecordID")
            End If
        Else
            ' Every postback is handled as a delete request. The delete runs before the list is
            ' rebuilt, so the grid already leaves out the removed row.
            DeleteAttachment()
        End If
        Show_Contract_Attachments()
    End Sub

    Public Sub DeleteAttachment()
        ' Nothing is deleted unless SeqNum holds a number; the RecordID and SeqNum together pick
        ' out the row.
        If IsNumeric(hdnSeqNum.Value) Then
            strSQL = "DELETE FROM tbl_VCRMAttachments WHERE RecordID = @RecordID AND SeqNum = @SeqNum"

            Dim intRes As Integer
            Dim db As New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@RecordID", DbType.String, hdnRecordID.Value)
            db.AddInParameter(cmd, "@SeqNum", DbType.String, hdnSeqNum.Value)
            intRes = db.ExecuteNonQuery(cmd)
        End If
    End Sub

    Public Sub Show_Contract_Attachments()
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet()

        ' The inner join leaves out any attachment whose CreatedBy has no matching user.
        ' UploadedBy joins the first and last name with a space.
        strSQL = "SELECT RecordID, SeqNum, DateEntered, FileName, FileSize, FirstName + ' ' + LastName As UploadedBy FROM tbl_VCRMAttachments INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_VCRMAttachments.CreatedBy WHERE RecordID = @RecordID"

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.String, hdnRecordID.Value)
        ds = db.ExecuteDataSet(cmd)

        ' The query returns a single result set, so Tables(0) holds all the rows.
        dgDocuments.DataSource = ds.Tables(0).DefaultView
        dgDocuments.DataBind()
    End Sub

    ''' <summary>
    ''' Runs once for each grid row; only Item and AlternatingItem rows carry a DataItem, so header
    ''' and footer rows are skipped.
    ''' </summary>
    Public Sub CheckDocuments(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objDRV As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim objFormatTool As DateFormatTools

            Dim lnkAttach As HtmlAnchor = CType(objArgs.Item.FindControl("hypAttach"), HtmlAnchor)
            Dim lblDateEntered As Label = CType(objArgs.Item.FindControl("lblDateEntered"), Label)

            objFormatTool = New DateFormatTools
            objFormatTool.Region = oVelveRexGlobalSettings.Region

            ' A null DateEntered leaves the label with the text set in the markup.
            If Not IsDBNull(objDRV.Item("DateEntered")) Then
                lblDateEntered.Text = objFormatTool.DisplayFormat(CDate(objDRV.Item("DateEntered")))
            End If

            ' Builds the viewer link from the row's keys. For example, RecordID 12 with SeqNum 3
            ' gives DocumentView.aspx?RecordID=12&SeqNum=3.
            lnkAttach.HRef = "DocumentView.aspx?RecordID=" & objDRV.Item("RecordID").ToString & "&SeqNum=" & objDRV.Item("SeqNum")
        End If
    End Sub

#End Region


End Class 'DocumentList
