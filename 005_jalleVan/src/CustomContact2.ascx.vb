' Shows a contact's training-related data in a user control: one label filled from the contact's
' extended record, and three DataGrids listing all courses, the contact's training and the
' contact's endorsements. Page_Load passes Region to the shared DateFormat object. Only when
' ContactID is set does it call LoadControlData, which runs the four loaders in turn. Each loader
' builds its query in the shared strSQL field and reads through SqlHelper with ConnectionString.
' The Bind_ handlers give each data row client-side click and double-click script calls carrying
' that row's numeric key. Each loader also turns its grid's first column header into a link that
' calls the same script with an empty key.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports velveRex

Public Class CustomContact2
    Inherits velveRex.ModuleControl

    Protected WithEvents selCourses As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents dgTraining As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgCourses As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnSaveCourse As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtCost As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selOrganization As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents hdnTrainingAct As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtCourseName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnTrainingCourseID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnAddTraining As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents dgEndorsements As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnAddEndorsement As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtEndDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStartDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCourseNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents lblCITBNo As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ' Current Region
    Private _intRegion As Integer = 0
    ''' <summary>
    ''' Region is copied into objDateFormat in Page_Load, so it must be set before the Load event
    ''' for training dates to be formatted with it.
    ''' </summary>
    Public Property Region() As Integer
        Get
            Return (_intRegion)
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property

    ' Conection String
    Private _strConnect As String = ""
    ''' <summary>
    ''' Every database call in this control passes this string to SqlHelper; it starts empty and
    ''' must be set before Page_Load loads data.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return (_strConnect)
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property

    ' Contact ID
    Private _guidContactID As Guid = Guid.Empty
    ''' <summary>
    ''' Guid.Empty means no contact: Page_Load then skips all loading, and SetCITBNo does nothing
    ''' while it holds.
    ''' </summary>
    Public Property ContactID() As Guid
        Get
            Return (_guidContactID)
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property

    ' Organization ID
    Private _guidOrganizationID As Guid = Guid.Empty
    Public Property OrganizationID() As Guid
        Get
            Return (_guidOrganizationID)
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared scratch field for query text; each loader overwrites it just before executing, so no
    ''' loader depends on a value left by another.
    ''' </summary>
    Dim strSQL As String = ""
    ''' <summary>
    ''' Public so the same instance is reachable from the item-bound handlers; its Region is
    ''' assigned on every Load before any grid is bound.
    ''' </summary>
    Public objDateFormat As New DateFormat()

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Set before LoadControlData so that Bind_CourseTraining formats dates for this region.
        objDateFormat.Region = _intRegion

        If Not _guidContactID.Equals(Guid.Empty) Then
            ' Load Data
            LoadControlData()
        End If

        ' Runs on every Load, including when ContactID is empty and no grid was given a data
        ' source.
        Page.DataBind()
    End Sub

    ' Loads data into the controls
    Public Sub LoadControlData()
        ' The label is filled first, then the three grids; each step issues its own query, so an
        ' exception in one stops the steps after it.
        SetCITBNo()
        DisplayCourses()
        DisplayContactsTraining()
        DisplayContactsEndorsement()
    End Sub

#Region " Courses Functions "

    ''' <summary>
    ''' Reads only the first matching row; when there is no row or CITBNo is DBNull, the label keeps
    ''' whatever text it already had.
    ''' </summary>
    Public Sub SetCITBNo()
        Dim objReader As SqlDataReader
        If Not _guidContactID.Equals(Guid.Empty) Then
            strSQL = "Select CITBNo From tbl_OBTAFENContactExtend Where ContactID = '" & _guidContactID.ToString() & "'"
            objReader = SqlHelper.ExecuteReader(_strConnect, CommandType.Text, strSQL)
            If objReader.Read() Then
                If Not IsDBNull(objReader("CITBNo")) Then
                    ' HTML-encoded because a Label writes its Text into the page without escaping.
                    lblCITBNo.Text = System.Web.HttpUtility.HtmlEncode(CStr(objReader("CITBNo")))
                End If
            End If
            ' The reader keeps its connection in use until it is closed, so it is closed as soon
            ' as the single value has been read.
            objReader.Close()
            objReader = Nothing
        End If
    End Sub

    Public Sub DisplayCourses()
        Dim objDataSet As DataSet


        ' Lists every course regardless of ContactID; the LEFT OUTER JOIN keeps courses with no
        ' matching organization, whose OrganizationID and Organization come back null. Rows are
        ' sorted newest StartDate first, with ties ordered by CourseName.
        strSQL = "Select CourseID, CourseName, tbl_VCRMOrganization.OrganizationID As OrganizationID, Name1 As Organization, Cost, StartDate, EndDate, Notes " & _
                "From tbl_OBTAFENCourses " & _
                "LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_OBTAFENCourses.OrganizationID " & _
                " Order By StartDate DESC, CourseName"
        objDataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL)
        ' Binds the DataView of the first result table; setting objDataSet to Nothing afterwards
        ' only drops the local reference, since the view still refers to its table.
        dgCourses.DataSource = objDataSet.Tables(0).DefaultView
        dgCourses.DataBind()
        objDataSet = Nothing
        ' Column 0's header becomes an icon link calling CmdEditCourse with an empty argument, the
        ' add-new counterpart of the numeric id that rows pass on double click.
        dgCourses.Columns(0).HeaderText = "<a href=""javascript:CmdEditCourse('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"
    End Sub

    ''' <summary>
    ''' Expects objArgs.Item.DataItem to be a DataRowView, which is why only Item and
    ''' AlternatingItem rows are handled and header, footer and separator items are skipped.
    ''' </summary>
    Public Sub Bind_Courses(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvItem As DataRowView
            Dim nCourseID As Integer

            drvItem = CType(objArgs.Item.DataItem, DataRowView)
            ' CInt throws if CourseID is DBNull; for example, CourseID 42 produces the
            ' double-click script CmdEditCourse(42);.
            nCourseID = CInt(drvItem("CourseID"))

            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "CmdEditCourse(" & nCourseID.ToString() & ");"
            objArgs.Item.Attributes("title") = "double click to edit record"


        End If
    End Sub
#End Region

#Region " Training Methods "
    Public Sub DisplayContactsTraining()
        Dim objDataSet As DataSet


        ' The inner join keeps only training rows whose CourseID exists in tbl_OBTAFENCourses,
        ' filtered to the current contact; there is no ORDER BY, so rows come in whatever order
        ' the server returns them.
        strSQL = "Select tbl_OBTAFENCourses.CourseID, CourseName, DateAttended, DateCompleted, LicenseExpiry, DateCompleted, CertificateNo, TrainingPoints " & _
                "From tbl_OBTAFENTraining " & _
                "INNER JOIN tbl_OBTAFENCourses ON tbl_OBTAFENCourses.CourseID = tbl_OBTAFENTraining.CourseID " & _
                "Where ContactID = '" & _guidContactID.ToString() & "'"
        objDataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL)
        dgTraining.DataSource = objDataSet.Tables(0).DefaultView
        dgTraining.DataBind()
        objDataSet = Nothing
        ' Same add-new header link as the courses grid, calling CmdEditTraining with an empty
        ' argument.
        dgTraining.Columns(0).HeaderText = "<a href=""javascript:CmdEditTraining('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"
    End Sub

    Public Sub Bind_CourseTraining(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvItem As DataRowView
            Dim lblDateAttended, lblDateCompleted, lblLicenseExpiry As Label

            drvItem = CType(objArgs.Item.DataItem, DataRowView)
            ' These labels come from the grid's item template; if an ID is not found, FindControl
            ' gives Nothing and the Text assignment below throws whenever that date is not null.
            lblDateAttended = CType(objArgs.Item.FindControl("lblDateAttended"), Label)
            lblDateCompleted = CType(objArgs.Item.FindControl("lblDateCompleted"), Label)
            lblLicenseExpiry = CType(objArgs.Item.FindControl("lblLicenseExpiry"), Label)

            ' A DBNull date leaves the label's template text untouched; other dates go through
            ' objDateFormat, whose Region was set in Page_Load.
            If Not IsDBNull(drvItem("DateAttended")) Then lblDateAttended.Text = objDateFormat.DisplayShortFormat(CDate(drvItem("DateAttended")))
            If Not IsDBNull(drvItem("DateCompleted")) Then lblDateCompleted.Text = objDateFormat.DisplayShortFormat(CDate(drvItem("DateCompleted")))
            If Not IsDBNull(drvItem("LicenseExpiry")) Then lblLicenseExpiry.Text = objDateFormat.DisplayShortFormat(CDate(drvItem("LicenseExpiry")))

            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes("title") = "double click to edit record"
            ' The training row is identified to the script by its CourseID; for example, CourseID
            ' 7 gives CmdEditTraining(7);.
            objArgs.Item.Attributes("ondblclick") = "CmdEditTraining(" & CStr(CInt(drvItem("CourseID"))) & ");"

        End If
    End Sub
#End Region

#Region " Endorsements Methods "
    Public Sub DisplayContactsEndorsement()
        Dim objDataSet As DataSet


        ' The INNER JOIN shows only the contact's endorsements whose EndorsementID exists in
        ' tbl_OBTAFENEndorsements.
        strSQL = "Select tbl_OBTAFENEndorsements.EndorsementID, Endorsement, LicenseNo, Notes " & _
                "From tbl_OBTAFENContactEndorsement " & _
                "INNER JOIN tbl_OBTAFENEndorsements ON tbl_OBTAFENEndorsements.EndorsementID = tbl_OBTAFENContactEndorsement.EndorsementID " & _
                "Where ContactID = '" & _guidContactID.ToString() & "'"
        objDataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL)
        dgEndorsements.DataSource = objDataSet.Tables(0).DefaultView
        dgEndorsements.DataBind()
        objDataSet = Nothing
        ' Add-new header link for endorsements, calling CmdEditEndorsement with an empty argument.
        dgEndorsements.Columns(0).HeaderText = "<a href=""javascript:CmdEditEndorsement('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"

    End Sub

    Public Sub Bind_Endorsements(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvItem As DataRowView

            drvItem = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            ' Keyed by EndorsementID; for example, 3 gives CmdEditEndorsement(3);, while a DBNull
            ' value would make CInt throw.
            objArgs.Item.Attributes("ondblclick") = "CmdEditEndorsement(" & CStr(CInt(drvItem("EndorsementID"))) & ");"
            objArgs.Item.Attributes("title") = "double click to edit record"

        End If
    End Sub
#End Region
End Class
