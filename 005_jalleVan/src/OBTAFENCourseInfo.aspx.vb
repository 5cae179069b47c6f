' Shows one course record in a popup form, lets the user pick its organization, and on postback
' deletes or saves the course and then closes the window. On first load, a numeric CourseID in the
' query string is copied to a hidden field, and Get_CourseInfo fills the inputs and records the
' course's organization ID. Set_Organization then reads that ID to preselect a list entry, so it
' must run after Get_CourseInfo. On postback, the hidden delete flag chooses between DeleteCourse
' and SaveCourse, and both use the hidden course ID. Dates go through a region-aware formatter
' both when shown and when saved.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Public Class CourseInfo
    Inherits System.Web.UI.Page

    Dim strConnect As String = ConfigurationSettings.AppSettings("CRMDSN")
    Dim strSQL As String = ""
    ''' <summary>
    ''' Each load assigns this value to the formatter before any date is shown or parsed.
    ''' </summary>
    Dim intRegion As Integer = CInt(ConfigurationSettings.AppSettings("Region"))
    Dim objDateFormat As New DateFormat
    ''' <summary>
    ''' Set by Get_CourseInfo and read by Set_Organization in the same request; while it is empty,
    ''' no organization is preselected.
    ''' </summary>
    Dim strOrganizationID As String = ""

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
            ' A missing or non-numeric CourseID leaves the hidden ID empty, so the form acts as a
            ' new-course form and a later save inserts.
            If IsNumeric(Request.QueryString("CourseID")) Then
                hdnCourseID.Value = Request.QueryString("CourseID")
                Get_CourseInfo()
            End If
            Set_Organization()
        Else
            ' A numeric flag other than 1 neither deletes nor saves, while a non-numeric flag,
            ' such as an empty one, saves.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then
                    DeleteCourse()
                End If
            Else
                SaveCourse()
            End If

            ' Runs after either branch, so the popup closes once the response is rendered.
            Dim objLiteral As New Web.UI.LiteralControl
            objLiteral.Text = "<script>window.close();</script>"
            Page.Controls.Add(objLiteral)

        End If

    End Sub 'Page_Load

    Public Sub Get_CourseInfo()
        If IsNumeric(hdnCourseID.Value) Then
            strSQL = "Select * From tbl_OBTAFENCourses " _
                   & " Where CourseID = " & CInt(hdnCourseID.Value)
            Dim drGet As SqlDataReader
            drGet = SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL)
            ' When no row matches, the hidden ID is cleared, which makes a later save insert
            ' instead of update.
            If drGet.Read Then
                If Not IsDBNull(drGet("CourseName")) Then
                    txtCourseName.Value = drGet("CourseName")
                End If
                If Not IsDBNull(drGet("OrganizationID")) Then
                    ' Stored as the Guid's string form so it can be compared with the option
                    ' values built in Set_Organization.
                    strOrganizationID = CType(drGet("OrganizationID"), Guid).ToString()
                End If
                If Not IsDBNull(drGet("Cost")) Then
                    ' Under a culture that uses "$" and "," this shows, for example, 1234.5 as
                    ' "$1,234.50"; SaveCourse strips those symbols again.
                    txtCost.Value = FormatCurrency(CDbl(drGet("Cost")), 2)
                End If
                If Not IsDBNull(drGet("StartDate")) Then
                    txtStartDate.Value = objDateFormat.DisplayShortFormat(CDate(drGet("StartDate")))
                End If
                If Not IsDBNull(drGet("EndDate")) Then
                    txtEndDate.Value = objDateFormat.DisplayShortFormat(CDate(drGet("EndDate")))
                End If
                If Not IsDBNull(drGet("Notes")) Then
                    txtCourseNotes.Value = drGet("Notes")
                End If
            Else
                hdnCourseID.Value = ""
            End If
            drGet.Close()
            drGet = Nothing
        End If
    End Sub


    Public Sub Set_Organization()
        ' The placeholder takes index 0, and its empty value makes SaveCourse store a null
        ' organization.
        selOrganization.Items.Add(New System.Web.UI.WebControls.ListItem("{Select Below}", ""))
        Dim strFilter As String = ""
        strFilter = "Select OrganizationID, Name1 From tbl_VCRMOrganization Where ToBeDeleted = 0 " _
                  & " Order By Name1"
        Dim intCounter As Integer = 0
        Dim drGet As SqlDataReader
        drGet = SqlHelper.ExecuteReader(strConnect, CommandType.Text, strFilter)
        While drGet.Read()
            ' Because the placeholder fills index 0, the counter after the increment is the index
            ' of the item about to be added; for example, the first row becomes index 1.
            intCounter = intCounter + 1
            selOrganization.Items.Add(New System.Web.UI.WebControls.ListItem(CType(drGet.Item("Name1"), String), CType(drGet.Item("OrganizationID"), Guid).ToString()))
            ' A Guid string is never empty, so when no organization was loaded, only the
            ' placeholder stays selected.
            If CType(drGet.Item("OrganizationID"), Guid).ToString() = strOrganizationID Then
                selOrganization.Items(intCounter).Selected = True
            End If
        End While
        drGet.Close()
        drGet = Nothing
    End Sub


    Public Sub DeleteCourse()
        ' Without a numeric hidden ID, nothing is deleted.
        If IsNumeric(hdnCourseID.Value) Then
            strSQL = "Delete From tbl_OBTAFENCourses " _
                   & "Where CourseID = " & CInt(hdnCourseID.Value)
            Dim intResult As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL)
        End If
    End Sub

    Public Sub SaveCourse()
        ' The six parameters, at indexes 0 to 5, serve both the UPDATE and the INSERT, which name
        ' the same six placeholders.
        Dim objParams(5) As SqlParameter
        objParams(0) = New SqlParameter("@OrganizationID", SqlDbType.UniqueIdentifier, 16, "OrganizationID")
        If selOrganization.Value <> "" Then
            objParams(0).Value = New Guid(selOrganization.Value)
        Else
            objParams(0).Value = DBNull.Value
        End If
        objParams(1) = New SqlParameter("@CourseName", SqlDbType.NVarChar, 255, "CourseName")
        objParams(1).Value = txtCourseName.Value
        objParams(2) = New SqlParameter("@Cost", SqlDbType.Money, 8, "Cost")
        ' For example, "$1,234.50" becomes "1234.50", and the provider converts that string to
        ' Money.
        Dim strCost As String = Replace(Replace(txtCost.Value, "$", ""), ",", "")
        ' A blank cost is stored as NULL instead of zero.
        If Trim(strCost) = "" Then
            objParams(2).Value = DBNull.Value
        Else
            objParams(2).Value = strCost
        End If
        objParams(3) = New SqlParameter("@StartDate", SqlDbType.DateTime, 8, "StartDate")
        ' CorrectFormat turns the entered text into a value for the DateTime parameter using the
        ' region set in Page_Load.
        objParams(3).Value = objDateFormat.CorrectFormat(txtStartDate.Value)
        objParams(4) = New SqlParameter("@EndDate", SqlDbType.DateTime, 8, "EndDate")
        objParams(4).Value = objDateFormat.CorrectFormat(txtEndDate.Value)
        objParams(5) = New SqlParameter("@Notes", SqlDbType.NVarChar, 2000, "Notes")
        objParams(5).Value = txtCourseNotes.Value

        ' A numeric hidden ID comes either from the query string on first load or from a matching
        ' record, and it selects UPDATE.
        If IsNumeric(hdnCourseID.Value) Then 'This is an existing course, so update the info
            strSQL = "UPDATE tbl_OBTAFENCourses SET OrganizationID = @OrganizationID, CourseName = @CourseName, Cost = @Cost," _
                   & " StartDate = @StartDate, EndDate = @EndDate, Notes = @Notes " _
                   & " Where CourseID = " & CInt(hdnCourseID.Value)
        Else 'We are saving a new course
            Dim strInsertFieldString As String = ""
            Dim strInsertValueString As String = ""
            strInsertFieldString = "(OrganizationID, CourseName, Cost, StartDate, EndDate, Notes)"
            strInsertValueString = "(@OrganizationID, @CourseName, @Cost, @StartDate, @EndDate, @Notes)"
            strSQL = "INSERT INTO tbl_OBTAFENCourses " & strInsertFieldString & " Values " & strInsertValueString
        End If

        Dim intResult As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, objParams)
    End Sub
End Class
