Option Compare Text

Imports AlreRen.velveRex.Library

' A document of tbl_VCRMAttachments, as DocumentList.aspx links it (RecordID, SeqNum): its file sent back under its
' name, as getattachment.aspx sends a correspondence attachment.
Public Class DocumentView
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iSeqNum As Integer = 0
        Dim bytFileObject As Object = Nothing
        Dim strFileName As String = ""
        Dim blnFound As Boolean = False
        Dim oFileTypes As New getattachment

        If IsNumeric(Request.QueryString("SeqNum")) Then
            iSeqNum = CInt(Request.QueryString("SeqNum"))
        End If

        If iSeqNum <> 0 Then

            strSQL = "Select FileName, FileObject From tbl_VCRMAttachments Where RecordID = @RecordID And SeqNum = @SeqNum"

            Dim dr As SqlClient.SqlDataReader
            Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@RecordID", DbType.String, Request.QueryString("RecordID"))
            db.AddInParameter(cmd, "@SeqNum", DbType.Int32, iSeqNum)

            dr = db.ExecuteReader(cmd)

            If dr.Read() Then
                blnFound = True
                If Not IsDBNull(dr("FileName")) Then strFileName = dr("FileName")
                If Not IsDBNull(dr("FileObject")) Then bytFileObject = dr("FileObject")
            End If

            dr.Close()
            dr = Nothing

            If blnFound Then
                oFileTypes.Load_FileTypes()
                Response.Clear()
                Response.ContentType = oFileTypes.SetContentType(strFileName)
                Response.AddHeader("Content-Disposition", "filename=" & strFileName)
                Response.BinaryWrite(bytFileObject)
                Response.End()
            End If

        Else
            Server.Transfer("denied.aspx")
        End If

    End Sub

End Class
