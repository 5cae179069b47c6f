Option Compare Text

Imports AlreRen.velveRex.Library

''' <summary>
''' Streams one correspondence attachment after a security check. It is selected by SeqNum together
''' with either an update GUID or a correspondence ID.
''' </summary>
Public Class getattachment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Fields are initialised per page instance. hshFileTypes stays empty until Load_FileTypes
    ''' fills it.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim hshFileTypes As New Hashtable

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bAttachmentDenied As Boolean
        Dim iSeqNum As Integer = 0
        Dim strCorrespondenceID As String = ""
        Dim bytFileObject As Object = Nothing
        Dim strFileName As String = ""
        Dim strUpdateGuid As String = ""
        Dim iFileSize As Integer = Nothing
        Dim strMimeType As String = ""
        Dim bDownloadThumbNail As Boolean = False


        Dim objUserDetails As Object = Nothing
        ' When the check fails, the request is redirected. Response.Redirect with one argument
        ' ends the response, so nothing below runs.
        bAttachmentDenied = Not New SecurityCheck().RunCheck(objUserDetails)
        If bAttachmentDenied Then Response.Redirect("Denied.aspx?ErrorID=1001")

        If Not Page.IsPostBack Then

            ' SeqNum must be numeric and non-zero. Otherwise the request is transferred to
            ' denied.aspx.
            If IsNumeric(Request.QueryString("SeqNum")) Then
                iSeqNum = CInt(Request.QueryString("SeqNum"))
            End If

            If Request.QueryString("CorrespondenceID") <> "" Then
                strCorrespondenceID = Request.QueryString("CorrespondenceID")
            End If

            If Request.QueryString("updateGuid") <> "" Then
                strUpdateGuid = Request.QueryString("updateGuid")
            End If

            If iSeqNum <> 0 Then

                ' Must run before SetContentType, which looks extensions up in the table filled
                ' here.
                Me.Load_FileTypes()

                ' updateGuid takes precedence over CorrespondenceID. SeqNum is an Integer, so only
                ' its digits are joined into the SQL text, and the other key is passed as a
                ' parameter.
                If strUpdateGuid <> "" Then
                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMContactCorrespondenceAttachments Where " & _
                              "UpdateGUID = @UpdateGUID" & _
                              " And SeqNum = " & iSeqNum.ToString
                Else
                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMContactCorrespondenceAttachments Where " & _
                                "CorrespondenceID = @CorrespondenceID" & _
                                " And SeqNum = " & iSeqNum.ToString
                End If

                Dim dr As SqlClient.SqlDataReader
                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

                Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
                If strUpdateGuid <> "" Then
                    db.AddInParameter(cmd, "@UpdateGUID", DbType.String, strUpdateGuid)
                Else
                    db.AddInParameter(cmd, "@CorrespondenceID", DbType.String, strCorrespondenceID)
                End If

                dr = db.ExecuteReader(cmd)

                ' Only the first row is used. Null columns leave the name empty, the size 0 or the
                ' file object Nothing.
                If dr.Read() Then

                    If Not IsDBNull(dr("FileName")) Then
                        strFileName = dr("FileName")
                    End If

                    If Not IsDBNull(dr("FileSize")) Then
                        iFileSize = dr("FileSize")
                    End If

                    If Not IsDBNull(dr("FileObject")) Then
                        bytFileObject = dr("FileObject")
                    End If

                    ' An extension missing from the loaded table gives an empty content type.
                    strMimeType = SetContentType(strFileName)


                    Response.Clear()
                    Response.ContentType = strMimeType

                    Response.AddHeader("Content-Disposition", "filename=" & strFileName)
                    Response.BinaryWrite(bytFileObject)
                    ' The reader is closed before Response.End, because End aborts the request and
                    ' the Close below would never run.
                    dr.Close()
                    Response.End()

                End If

                ' Reached only when no row matched, and the page then renders normally.
                dr.Close()
                dr = Nothing

            Else
                Server.Transfer("denied.aspx")
            End If


        End If

    End Sub

    ''' <summary>
    ''' Takes the text after the last dot, or the whole name when there is no dot, and uppercases it
    ''' to match the keys stored by Load_FileTypes.
    ''' </summary>
    Public Function SetContentType(ByVal strFileName As String) As String
        Dim strFileExtension As String = ""
        Dim strMimeType As String = ""


        If Len(strFileName) <> 0 Then

            strFileExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1)

            If hshFileTypes.ContainsKey(UCase(strFileExtension)) Then
                strMimeType = CStr(hshFileTypes(UCase(strFileExtension)))
            End If

        End If

        Return strMimeType

    End Function

    ''' <summary>
    ''' Fills the extension-to-MIME-type table once per request. Rows with a null in either column
    ''' are skipped.
    ''' </summary>
    Public Sub Load_FileTypes()

        strSQL = "SELECT FileExtension, MimeType FROM tbl_VCRMFileTypes"

        Dim dr As SqlClient.SqlDataReader
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        dr = db.ExecuteReader(CommandType.Text, strSQL)

        Do While dr.Read()

            If (Not IsDBNull(dr("FileExtension"))) AndAlso (Not IsDBNull(dr("MimeType"))) Then
                ' Keys are uppercased, so two rows whose extensions differ only by case, or a
                ' second call on the same instance, make Hashtable.Add throw.
                hshFileTypes.Add(UCase(dr("FileExtension")), CStr(dr("MimeType")))
            End If

        Loop

        dr.Close()
        dr = Nothing

    End Sub

End Class
