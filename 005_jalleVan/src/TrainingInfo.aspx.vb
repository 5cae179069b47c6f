Imports Microsoft.ApplicationBlocks.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Edits one contact's record for one course in tbl_OBTAFENTraining through a popup-style form. On
''' first load it copies ContactID and an optional numeric CourseID from the query string into
''' hidden fields, fills the course list, and loads the stored values when a course id is present.
''' On postback it deletes when hdnDelete is 1 or saves when hdnDelete is not numeric, then writes a
''' script that closes the window. The hidden fields carry the keys between requests, and a numeric
''' hdnCourseID makes SaveCourseTraining update rather than insert. Dates pass through objDateFormat
''' both ways.
''' </summary>
Public Class TrainingInfo
    Inherits System.Web.UI.Page
    Protected WithEvents txtExpiryDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtDateAttended As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDateCompleted As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCertificate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnContactID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtTrainingPts As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCourses As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents hdnCourseID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTrainingNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' These settings are read each time a page instance is created, so every request gets fresh
    ''' values.
    ''' </summary>
    Dim strConnect As String = System.Configuration.ConfigurationSettings.AppSettings("CRMDSN")
    ''' <summary>
    ''' Shared by all the data methods; each one assigns it just before running its own command.
    ''' </summary>
    Dim strSQL As String
    Dim intRegion As Integer = System.Configuration.ConfigurationSettings.AppSettings("Region")
    Dim guidOrganizationID As Guid
    Dim objDateFormat As New DateFormat

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        objDateFormat.Region = intRegion

        If Not Page.IsPostBack Then
            ' Without a ContactID nothing is loaded and the course list stays empty.
            If Request.QueryString("ContactID") <> "" Then
                hdnContactID.Value = Request.QueryString("ContactID")

                ' A missing or non-numeric CourseID is dropped, so the form opens as a new record
                ' and the save later inserts.
                If IsNumeric(Request.QueryString("CourseID")) Then
                    hdnCourseID.Value = Request.QueryString("CourseID")
                End If

                ' Runs after hdnCourseID is set so it can preselect and lock the matching course.
                Call DisplayCourses()
                If IsNumeric(hdnCourseID.Value) Then
                    Call GetTrainingInfo()
                End If
            End If
        Else
            ' A numeric hdnDelete other than 1 neither deletes nor saves, yet the window is still
            ' closed below.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then Call DeleteTraining()
            Else
                Call SaveCourseTraining()
            End If
            ' Only reached when the delete or save did not throw, so a failed save leaves the
            ' window open.
            Dim scriptClose As New LiteralControl
            scriptClose.Text = "<script>window.close();</script>"
            Page.Controls.Add(scriptClose)
        End If

    End Sub

    Public Sub DisplayCourses()
        Dim dsTraining As DataSet
        Dim strCourse As String
        Dim intCourseID As Integer

        strSQL = "Select CourseID, CourseName From tbl_OBTAFENCourses " & _
                " Order By StartDate DESC, CourseName"

        dsTraining = SqlHelper.ExecuteDataset(strConnect, CommandType.Text, strSQL)

        selCourses.Items.Clear()
        ' The placeholder takes index 0, which shifts every course one place down in the list.
        selCourses.Items.Add(New ListItem("{Select Below}", 0))

        For i As Integer = 0 To dsTraining.Tables(0).Rows.Count - 1
            strCourse = dsTraining.Tables(0).Rows(i)("CourseName")
            intCourseID = dsTraining.Tables(0).Rows(i)("CourseID")
            selCourses.Items.Add(New ListItem(strCourse, intCourseID.ToString()))
            If IsNumeric(hdnCourseID.Value) Then
                If intCourseID = CInt(hdnCourseID.Value) Then
                    ' Because of the placeholder, row i is list item i + 1; for example, the third
                    ' row (i = 2) is item 3. A disabled select is not posted by browsers, so
                    ' updates take the course from hdnCourseID instead.
                    selCourses.Items(i + 1).Selected = True
                    selCourses.Disabled = True
                End If
            End If
        Next

        dsTraining = Nothing
    End Sub

    Public Sub GetTrainingInfo()

        ' CourseID goes through CInt before concatenation, so only an integer enters the SQL text;
        ' ContactID goes in as a parameter.
        strSQL = "Select CourseName, tbl_OBTAFENTraining.* From tbl_OBTAFENTraining" & _
                " INNER JOIN tbl_OBTAFENCourses ON tbl_OBTAFENCourses.CourseID = tbl_OBTAFENTraining.CourseID WHERE ContactID = @ContactID" & _
                " AND tbl_OBTAFENTraining.CourseID = " & CInt(hdnCourseID.Value)

        Dim objTrainingInfo As SqlDataReader

        objTrainingInfo = SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL, New SqlParameter("@ContactID", hdnContactID.Value))

        ' Only the first matching row is used; with no row the fields stay empty.
        If objTrainingInfo.Read() Then
            ' A NULL column leaves its input blank; dates are shown in the region's short format.
            If Not IsDBNull(objTrainingInfo("LicenseExpiry")) Then txtExpiryDate.Value = objDateFormat.DisplayShortFormat(objTrainingInfo("LicenseExpiry"))
            If Not IsDBNull(objTrainingInfo("DateAttended")) Then txtDateAttended.Value = objDateFormat.DisplayShortFormat(objTrainingInfo("DateAttended"))
            If Not IsDBNull(objTrainingInfo("DateCompleted")) Then txtDateCompleted.Value = objDateFormat.DisplayShortFormat(objTrainingInfo("DateCompleted"))
            If Not IsDBNull(objTrainingInfo("CertificateNo")) Then txtCertificate.Value = objTrainingInfo("CertificateNo")
            If Not IsDBNull(objTrainingInfo("TrainingPoints")) Then txtTrainingPts.Value = objTrainingInfo("TrainingPoints")
            If Not IsDBNull(objTrainingInfo("Notes")) Then txtTrainingNotes.Value = objTrainingInfo("Notes")
        End If

        objTrainingInfo.Close()
        objTrainingInfo = Nothing
    End Sub

    Public Sub SaveCourseTraining()
        ' Eight slots (0 to 7); the update path fills only 0 to 6 because CourseID is then part of
        ' the SQL text.
        Dim arParams(7) As SqlParameter
        Dim rowsAffected As Integer
        Dim strCol, strParam As String

        arParams(0) = New SqlParameter("@LicenseExpiry", SqlDbType.DateTime, 8, "LicenseExpiry")

        ' An empty box stores NULL; any other text must parse with CDate under the server culture,
        ' or the exception reaches the user.
        If txtExpiryDate.Value <> "" Then
            arParams(0).Value = objDateFormat.CorrectFormat(CDate(txtExpiryDate.Value))
        Else
            arParams(0).Value = DBNull.Value
        End If


        arParams(1) = New SqlParameter("@DateAttended", SqlDbType.DateTime, 8, "DateAttended")

        If txtDateAttended.Value <> "" Then
            arParams(1).Value = objDateFormat.CorrectFormat(CDate(txtDateAttended.Value))
        Else
            arParams(1).Value = DBNull.Value
        End If


        arParams(2) = New SqlParameter("@DateCompleted", SqlDbType.DateTime, 8, "DateCompleted")

        If txtDateCompleted.Value <> "" Then
            arParams(2).Value = objDateFormat.CorrectFormat(CDate(txtDateCompleted.Value))
        Else
            arParams(2).Value = DBNull.Value
        End If

        arParams(3) = New SqlParameter("@CertificateNo", SqlDbType.NVarChar, 255, "CertificateNo")

        ' Certificate and notes are sent as entered, so a blank box stores an empty string, not
        ' NULL.
        arParams(3).Value = txtCertificate.Value

        arParams(4) = New SqlParameter("@TrainingPoints", SqlDbType.Int, 4, "TrainingPoints")
        ' Non-numeric text stores NULL; numeric text is rounded by CInt, so "12" gives 12 and
        ' "2.5" gives 2.
        If IsNumeric(txtTrainingPts.Value) Then
            arParams(4).Value = CInt(txtTrainingPts.Value)
        Else
            arParams(4).Value = DBNull.Value
        End If


        arParams(5) = New SqlParameter("@Notes", SqlDbType.NVarChar, 2000, "Notes")

        arParams(5).Value = txtTrainingNotes.Value

        ' A numeric hdnCourseID means the record was opened for an existing course, so it is
        ' updated; otherwise a new row is inserted with the course picked in the list.
        If IsNumeric(hdnCourseID.Value) Then
            arParams(6) = New SqlParameter("@ContactID", hdnContactID.Value)

            strSQL = "UPDATE tbl_OBTAFENTraining " & _
                    "SET LicenseExpiry = @LicenseExpiry, " & _
                    "DateAttended = @DateAttended, " & _
                    "DateCompleted = @DateCompleted, " & _
                    "CertificateNo = @CertificateNo, " & _
                    "TrainingPoints = @TrainingPoints, " & _
                    "Notes = @Notes " & _
                    "Where ContactID = @ContactID" & _
                    " AND CourseID = " & CInt(hdnCourseID.Value)
        Else
            ' The contact id must be GUID text here; any other value makes the Guid constructor
            ' throw.
            arParams(6) = New SqlParameter("@ContactID", SqlDbType.UniqueIdentifier, 16, "ContactID")
            arParams(6).Value = New Guid(hdnContactID.Value)

            arParams(7) = New SqlParameter("@CourseID", SqlDbType.Int, 4, "CourseID")
            ' If the placeholder is still selected, this inserts CourseID 0.
            arParams(7).Value = CInt(selCourses.Value)

            strCol = "(LicenseExpiry, DateAttended, DateCompleted, CertificateNo, TrainingPoints, Notes, ContactID, CourseID)"
            strParam = "(@LicenseExpiry, @DateAttended, @DateCompleted, @CertificateNo, @TrainingPoints, @Notes, @ContactID, @CourseID)"

            strSQL = "INSERT INTO tbl_OBTAFENTraining " & strCol & " Values " & strParam
        End If

        ' The catch rethrows unchanged, so errors propagate and skip the close script in
        ' Page_Load.
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, arParams)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub DeleteTraining()
        Dim arParams(1) As SqlParameter

        ' Both keys come from the hidden fields and are passed as parameters, with types inferred
        ' from their string values.
        strSQL = "Delete From tbl_OBTAFENTraining Where ContactID = @ContactID" & _
                    " AND CourseID = @CourseID"

        arParams(0) = New SqlParameter("@ContactID", hdnContactID.Value)
        arParams(1) = New SqlParameter("@CourseID", hdnCourseID.Value)

        ' A delete that matches no row raises no error.
        Dim rowsAffected As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, arParams)

    End Sub

End Class
