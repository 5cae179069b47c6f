Option Compare Text

Imports AlreRen.velveRex.Library

''' <summary>
''' Sends one contact's stored photo as the whole response. It is scaled down when the stored size
''' exceeds the square whose side is the requested width.
''' </summary>
Public Class GetContactPhoto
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
    ''' Fields are initialised when the page is constructed, so the connection string comes from a
    ''' fresh settings object on each request.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack Then

            ' Without a ContactID nothing is written, and the page renders as normal.
            If Request.QueryString("ContactID") <> "" Then
                Dim strContactID As String = Request.QueryString("ContactID")
                Me.Get_PhotoFromDB(strContactID)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads only the first matching row. The content type comes from the stored file name. The
    ''' bytes are sent either unchanged or re-encoded at a smaller size, and then the response is
    ''' ended.
    ''' </summary>
    Public Sub Get_PhotoFromDB(ByVal ContactID As String)

        Dim dr As SqlClient.SqlDataReader
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim strFileName As String = ""
        Dim strMimeType As String = ""
        Dim bytImageBinary As Object = Nothing
        Dim iImageSize As Integer = Nothing
        Dim iWidth As Integer = Nothing
        Dim iOldWidth As Integer = Nothing
        Dim iOldHeight As Integer = Nothing
        Dim iHeight As Integer = Nothing


        strSQL = "Select * From tbl_VCRMContactPhoto " & _
                    "Where ContactID = @ContactID"

        db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, ContactID)

        dr = db.ExecuteReader(cmd)

        Try
        If dr.Read() Then

            If Not IsDBNull(dr("ImageFileName1")) Then
                strFileName = dr("ImageFileName1")
            End If

            ' Only the GIF and JPG extensions get a type. Any other extension leaves the content
            ' type empty.
            strMimeType = Me.SetContentType(strFileName)

            Response.Clear()
            Response.ContentType = strMimeType

            Response.AddHeader("Content-Disposition", "filename=" & strFileName)


            ' The target edge defaults to the stored width, and a numeric iWidth query value
            ' replaces it. When the stored width is null, both stay 0 unless the query gives one.
            If Not IsDBNull(dr("ImageWidth1")) Then
                iOldWidth = CInt(dr("ImageWidth1"))
                iWidth = iOldWidth
            End If

            If IsNumeric(Request.QueryString("iWidth")) Then
                iWidth = CInt(Request.QueryString("iWidth"))
            End If

            If Not IsDBNull(dr("ImageHeight1")) Then
                iOldHeight = CInt(dr("ImageHeight1"))
            End If


            If Not IsDBNull(dr("ImageBinary1")) Then

                ' iWidth acts as the side of a bounding square. For example, 800x600 with
                ' iWidth=200 gives width 200 and height 600*(200/800)=150. For 300x600, width
                ' becomes 300*(200/600)=100 and height becomes 200. When both sides already fit,
                ' iWidth is set to 0, which selects the unscaled path below.
                If (iOldWidth > iWidth) Or (iOldHeight > iWidth) Then

                    If iOldWidth > iOldHeight Then
                        iOldHeight = iOldHeight * (iWidth / iOldWidth)
                        iOldWidth = iWidth
                    Else
                        iOldWidth = iOldWidth * (iWidth / iOldHeight)
                        iOldHeight = iWidth
                    End If

                Else
                    iWidth = 0
                End If

                bytImageBinary = dr("ImageBinary1")
                ' ImageSize1 limits how many bytes are copied into the memory stream, so it must
                ' not exceed the stored array's length.
                iImageSize = dr("ImageSize1")

                If iWidth <> 0 Then

                    Dim bytImage As Byte() = CType(bytImageBinary, Byte())
                    Dim iMemStream As New System.IO.MemoryStream

                    iMemStream.Write(bytImage, 0, iImageSize)

                    ' Image.FromStream needs its stream to stay open while the image is used,
                    ' which is why the stream is disposed only after saving.
                    Dim iImage As System.Drawing.Image = System.Drawing.Image.FromStream(iMemStream)
                    Dim iBitmap As New Drawing.Bitmap(iImage, iOldWidth, iOldHeight)

                    ' Scaled GIFs are sent as PNG. They are encoded into a memory stream first,
                    ' because the PNG encoder needs a seekable stream, and then copied to the
                    ' output.
                    If strMimeType = "image/gif" Then
                        Response.ContentType = "image/png"
                        Dim oPngStream As New System.IO.MemoryStream
                        iBitmap.Save(oPngStream, Drawing.Imaging.ImageFormat.Png)
                        oPngStream.WriteTo(Response.OutputStream)
                        oPngStream.Dispose()
                    Else
                        ' Other formats are re-encoded in the source image's own format.
                        iBitmap.Save(Response.OutputStream, iImage.RawFormat)
                    End If

                    iBitmap.Dispose()
                    iImage.Dispose()
                    iMemStream.Dispose()

                Else
                    Response.BinaryWrite(bytImageBinary)
                End If

            End If

        End If

        Finally
        ' The Finally block closes the reader even if decoding or writing throws. Response.End
        ' comes after it, so the reader is already closed when End aborts the request.
        dr.Close()
        dr = Nothing
        End Try

        Response.End()

    End Sub

    ''' <summary>
    ''' Takes the text after the last dot and compares it case-insensitively. A name with no dot is
    ''' compared as a whole. "photo.jpeg" returns an empty type.
    ''' </summary>
    Public Function SetContentType(ByVal strFileName As String) As String
        Dim strMimeType As String = ""


        If Len(strFileName) <> 0 Then

            If UCase(Mid(strFileName, InStrRev(strFileName, ".") + 1)) = "GIF" Then
                strMimeType = "image/gif"
            End If

            If UCase(Mid(strFileName, InStrRev(strFileName, ".") + 1)) = "JPG" Then
                strMimeType = "image/jpeg"
            End If

        End If

        Return strMimeType

    End Function

End Class
