Option Compare Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.VelveRex

Partial Public Class AttachmentMgr : Inherits System.Web.UI.Page

    ''' <summary>
    ''' The fields below read region, connection string and attachment mode from this settings
    ''' object while the page instance is being built, so it must be declared before them.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' These are refilled on every request, from the query string on the first load and from the
    ''' hidden fields on postback, because page fields are not kept between requests.
    ''' </summary>
    Public strUpdateGUID, strCorrespondenceID As String
    Dim strSQL As String
    ''' <summary>
    ''' Passed to DateFormatTools so that DateEntered is formatted for this region before it is
    ''' inserted.
    ''' </summary>
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Public intAttachmentMode As Int32 = oVelveRexGlobalSettings.AttachmentMode


    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' On the first request the IDs are copied from the query string into hidden fields. On
    ''' postback they are read back, and either a typed reference or the uploaded file is saved,
    ''' depending on the checkbox.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not (Page.IsPostBack) Then
            ' CorrespondenceID is optional. When it is absent the hidden field stays empty, and
            ' both save routines then store NULL for that column.
            If Not CStr(Request.QueryString.Item("CorrespondenceID")) = "" Then
                strCorrespondenceID = CStr(Request.QueryString.Item("CorrespondenceID"))
                hdnCorrespondenceID.Value = strCorrespondenceID
            End If
            ' UpdateGuid is copied even when it is empty. It groups every attachment row of one
            ' edit and scopes the sequence numbering.
            strUpdateGUID = CStr(Request.QueryString.Item("UpdateGuid"))
            hdnUpdateGuid.Value = strUpdateGUID

        Else
            ' The hidden fields are the only carrier of the IDs across the postback.
            If Not hdnCorrespondenceID.Value = "" Then
                strCorrespondenceID = hdnCorrespondenceID.Value
            End If

            strUpdateGUID = hdnUpdateGuid.Value
            ' A checked box means the text box holds a reference name rather than a file. The form
            ' is cleared afterwards so that the next postback does not store the same reference
            ' again.
            If chkTrimRef.Checked Then
                SaveTrimReference()
                ClearData()
            Else
                ' Every other postback is treated as a file upload.
                SaveFileAttachment()
            End If
        End If

        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Resets only the reference inputs. The posted file is not retained by the page.
    ''' </summary>
    Sub ClearData()

        ' Clear Check Box Fields
        chkTrimRef.Checked = False

        ' Clear Text Boxes
        txtTrimRef.Value = ""


    End Sub
    ''' <summary>
    ''' Inserts a row with no content: FileSize 0 and a NULL FileObject, with the typed text as the
    ''' filename. The attachments listing treats a size of 0 as a link built from TrimPath and the
    ''' name.
    ''' </summary>
    Sub SaveTrimReference()
        Dim intFileSize, rowsAffected, intSeqNum As Integer
        Dim cmdDatabaseCommand As Common.DbCommand
        Dim strFileName As String
        Dim sqlDR As SqlClient.SqlDataReader
        Dim objDateFormatTools As New AlreRen.velveRex.Library.DateFormatTools
        objDateFormatTools.Region = intRegion

        ' Starting from 0 means the first row for an UpdateGUID gets -1.
        intSeqNum = 0
        'find the next sequence number
        strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMContactCorrespondenceAttachments WHERE UpdateGUID = @UpdateGUID"
        Dim db As New SqlDatabase(strConnect)
        cmdDatabaseCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
        sqlDR = db.ExecuteReader(cmdDatabaseCommand)
        If sqlDR.Read Then
            If Not IsDBNull(sqlDR.Item("MaxSeqNum")) Then
                intSeqNum = CInt(sqlDR.Item("MaxSeqNum"))
            End If
        End If
        'we want the next sequence to be a negative value...this way, when we use Min instead of Max if NULL values are needed we get the proper sequence number
        intSeqNum = (intSeqNum + 1) * -1
        ' The reader is closed before the same database object runs the insert.
        sqlDR.Close()
        sqlDR = Nothing

        strFileName = txtTrimRef.Value
        intFileSize = 0
        Dim strInsertCols, strInsertValues As String
        strInsertCols = "(CorrespondenceID, SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
        strInsertValues = "(@CorrespondenceID, @SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
        strSQL = "Insert Into tbl_VCRMContactCorrespondenceAttachments " & strInsertCols & " Values " & strInsertValues
        cmdDatabaseCommand = db.GetSqlStringCommand(strSQL)
        ' An empty ID is stored as NULL. Otherwise New Guid requires GUID-formatted text and
        ' throws a FormatException if it gets anything else.
        If strCorrespondenceID = "" Then
            db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
        Else
            db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, New Guid(strCorrespondenceID))
        End If
        db.AddInParameter(cmdDatabaseCommand, "SeqNum", SqlDbType.Int, intSeqNum)
        db.AddInParameter(cmdDatabaseCommand, "Filename", SqlDbType.NVarChar, strFileName)
        db.AddInParameter(cmdDatabaseCommand, "FileSize", SqlDbType.Int, intFileSize)
        db.AddInParameter(cmdDatabaseCommand, "FileObject", SqlDbType.Image, System.DBNull.Value)
        If strUpdateGUID = "" Then
            db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
        Else
            db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.UniqueIdentifier, New Guid(strUpdateGUID))
        End If
        ' The current time is turned into a string and passed through CorrectFormat for the
        ' configured region before it is bound as a DateTime.
        db.AddInParameter(cmdDatabaseCommand, "DateEntered", SqlDbType.DateTime, objDateFormatTools.CorrectFormat(CStr(Date.Now)))
        rowsAffected = db.ExecuteNonQuery(cmdDatabaseCommand)
    End Sub
    ''' <summary>
    ''' Takes the posted file, strips any client path from its name and reads its bytes. It then
    ''' inserts them using the same negative sequence scheme as SaveTrimReference.
    ''' </summary>
    Sub SaveFileAttachment()
        Dim objDateFormatTools As New AlreRen.velveRex.Library.DateFormatTools
        objDateFormatTools.Region = intRegion
        Dim _postedFile As HttpPostedFile
        Dim reqContent As HttpFileCollection
        Dim reqStream As Stream
        Dim intStreamLength As Int32
        Dim reqArray() As Byte
        Dim FilePos3, LenPath As Integer
        Dim strFileName As String
        reqContent = Request.Files
        ' Only the first file in the request is stored.
        _postedFile = reqContent(0)
        intStreamLength = _postedFile.ContentLength
        ' The upper bound is length minus one, so the array holds exactly ContentLength bytes for
        ' the Read below.
        ReDim reqArray(intStreamLength - 1)
        'find the file name of the uploaded file
        strFileName = _postedFile.FileName
        LenPath = Len(strFileName)
        FilePos3 = InStrRev(strFileName, "\")
        ' Worked example: "C:\docs\a.pdf" has length 13 and its last backslash at position 8, so
        ' Mid from 9 for 5 characters yields "a.pdf". A name without a backslash gives position 0
        ' and is kept whole.
        strFileName = Mid(strFileName, FilePos3 + 1, LenPath - FilePos3)

        reqStream = _postedFile.InputStream
        reqStream.Read(reqArray, 0, intStreamLength)
        Dim rowsAffected, intSeqNum As Integer
        Dim cmdDatabaseCommand As Common.DbCommand
        Dim sqlDR As SqlClient.SqlDataReader
        intSeqNum = 0
        'find the next sequence number
        strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMContactCorrespondenceAttachments WHERE UpdateGUID = @UpdateGUID"
        Dim db As New SqlDatabase(strConnect)
        cmdDatabaseCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
        sqlDR = db.ExecuteReader(cmdDatabaseCommand)
        If sqlDR.Read Then
            If Not IsDBNull(sqlDR.Item("MaxSeqNum")) Then
                intSeqNum = CInt(sqlDR.Item("MaxSeqNum"))
            End If
        End If
        'we want the next sequence to be a negative value...this way, when we use Min instead of Max if NULL values are needed we get the proper sequence number
        intSeqNum = (intSeqNum + 1) * -1
        sqlDR.Close()
        sqlDR = Nothing
        Dim strInsertCols, strInsertValues As String
        strInsertCols = "(CorrespondenceID, SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
        strInsertValues = "(@CorrespondenceID, @SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
        strSQL = "Insert Into tbl_VCRMContactCorrespondenceAttachments " & strInsertCols & " Values " & strInsertValues
        cmdDatabaseCommand = db.GetSqlStringCommand(strSQL)
        If strCorrespondenceID = "" Then
            db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
        Else
            db.AddInParameter(cmdDatabaseCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, New Guid(strCorrespondenceID))
        End If
        db.AddInParameter(cmdDatabaseCommand, "SeqNum", SqlDbType.Int, intSeqNum)
        db.AddInParameter(cmdDatabaseCommand, "Filename", SqlDbType.NVarChar, strFileName)
        ' The real byte count makes FileSize positive, which the listing page uses to link the row
        ' to getattachment.aspx instead of TrimPath.
        db.AddInParameter(cmdDatabaseCommand, "FileSize", SqlDbType.Int, intStreamLength)
        db.AddInParameter(cmdDatabaseCommand, "FileObject", SqlDbType.Image, reqArray)
        If strUpdateGUID = "" Then
            db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.UniqueIdentifier, System.DBNull.Value)
        Else
            db.AddInParameter(cmdDatabaseCommand, "UpdateGUID", SqlDbType.UniqueIdentifier, New Guid(strUpdateGUID))
        End If
        db.AddInParameter(cmdDatabaseCommand, "DateEntered", SqlDbType.DateTime, objDateFormatTools.CorrectFormat(CStr(Date.Now)))
        rowsAffected = db.ExecuteNonQuery(cmdDatabaseCommand)

    End Sub


    ''' <summary>
    ''' Exposes the same field that Page_Load fills.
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
