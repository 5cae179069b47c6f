' Edits an organization's extended membership and operational details and its set of work types,
' reading and writing two SQL tables through SqlHelper with the host-supplied ConnectionString. On
' a postback, Page_Load first writes the posted form back (SaveControlData, then
' Save_WorkSelection). Only after that does it refill the controls from the database
' (Get_OperationalDetails, then Display_WorkType). The host must set OrganizationID and
' ConnectionString before Load; while OrganizationID is Guid.Empty nothing is saved or loaded.
' Region selects the date format used both when parsing posted dates and when displaying stored
' ones.
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class CustomOrganization1
    Inherits ModuleControl
    ''' <summary>
    ''' Peak and off-peak time pickers; their Time values are saved as SmallDateTime text and
    ''' refilled with SetFormTime on load.
    ''' </summary>
    Protected WithEvents tboxPeakStart As VelveRex.TimeBoxes
    Protected WithEvents tboxPeakEnd As VelveRex.TimeBoxes
    Protected WithEvents tboxOffPeakStart As VelveRex.TimeBoxes
    ''' <summary>
    ''' Disabled by Get_OperationalDetails once a stored MembershipID is loaded.
    ''' </summary>
    Protected WithEvents btnCreateMember As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents txtCITBNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDateJoined As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDateSuspended As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tboxOffPeakEnd As VelveRex.TimeBoxes
    ''' <summary>
    ''' Connection string passed to every SqlHelper call in this control.
    ''' </summary>
    Private _strConnect As String = ""
    Private _guidContactID As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' Key for every query and statement here; Guid.Empty turns off both saving and loading in
    ''' Page_Load.
    ''' </summary>
    Private _guidOrganizationID As System.Guid = System.Guid.Empty
    ''' <summary>
    ''' Passed to DateFormat so dates are parsed and shown in the matching regional format.
    ''' </summary>
    Private _intRegion As Integer
    ''' <summary>
    ''' Shared SQL text; each method assigns it just before executing, so no value carries from one
    ''' method to the next.
    ''' </summary>
    Private strSQL As String = ""

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMembershipID As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Holds a number, the word Auto, or other text; SaveControlData turns these into the given ID,
    ''' the next free ID, or NULL.
    ''' </summary>
    Protected WithEvents txtMemberID As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPostcodes As System.Web.UI.HtmlControls.HtmlTextArea
    ''' <summary>
    ''' Filled at run time by Display_WorkType with one checkbox per active work type, three per
    ''' row.
    ''' </summary>
    Protected WithEvents tblWorkType As System.Web.UI.HtmlControls.HtmlTable

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Public Property ConnectionString() As String
        Get
            Return _strConnect
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property
    Public Property Region() As Integer
        Get
            Return _intRegion
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property
    Public Property ContactID() As System.Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As System.Guid)
            _guidContactID = Value
        End Set
    End Property
    Public Property OrganizationID() As System.Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As System.Guid)
            _guidOrganizationID = Value
        End Set
    End Property
    ''' <summary>
    ''' On the first request the peak pickers get today's 9:00 and 17:30 as defaults, and stored
    ''' values loaded afterwards override them. Saving reads Request.Form directly, so it works even
    ''' though the work-type checkboxes are only recreated later, in Display_WorkType.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtDefaultPeakStart As Date = New Date(Year(Now()), Month(Now()), Day(Now()), 9, 0, 0)
        Dim dtDefaultPeakEnd As Date = New Date(Year(Now()), Month(Now()), Day(Now()), 17, 30, 0)

        If Not Page.IsPostBack Then
            tboxPeakStart.SetFormTime(dtDefaultPeakStart)
            tboxPeakEnd.SetFormTime(dtDefaultPeakEnd)
        Else
            SaveControlData()
        End If

        If Not _guidOrganizationID.Equals(System.Guid.Empty) Then
            LoadControlData()
        End If

        Page.DataBind()
    End Sub

    Public Sub SaveControlData()
        ' Ten slots, indexes 0 to 9; slot 9 (OrganizationID) is filled only on the insert path,
        ' because the update puts the ID into its WHERE text instead.
        Dim dbParams As SqlParameter() = New SqlParameter(9) {}
        Dim dfSystemDate As New DateFormat
        Dim strMembershipValue As String = "@MembershipID"

        dfSystemDate.Region = _intRegion
        If Not _guidOrganizationID.Equals(System.Guid.Empty) Then
            dbParams(0) = New SqlParameter("@CITBNo", SqlDbType.NVarChar, 100, "CITBNo")
            dbParams(0).Value = txtCITBNo.Value

            dbParams(1) = New SqlParameter("@OperationalZip", SqlDbType.NVarChar, 1000, "OperationalZip")
            dbParams(1).Value = txtPostcodes.Value

            dbParams(2) = New SqlParameter("@PeakStartTime", SqlDbType.SmallDateTime, 6, "PeakStartTime")
            ' Times are sent as 12-hour text with AM/PM after the date, e.g. 17:30 becomes
            ' 05:30:00 PM, and SQL Server converts that text to SmallDateTime.
            dbParams(2).Value = Format(tboxPeakStart.Time, "yyyy/MM/dd hh:mm:ss tt")

            dbParams(3) = New SqlParameter("@PeakEndTime", SqlDbType.SmallDateTime, 6, "PeakEndTime")
            dbParams(3).Value = Format(tboxPeakEnd.Time, "yyyy/MM/dd hh:mm:ss tt")

            dbParams(4) = New SqlParameter("@OffPeakStartTime", SqlDbType.SmallDateTime, 6, "OffPeakStartTime")
            ' A date of 0001-01-01, the default Date value, means no off-peak time was entered and
            ' is stored as NULL; the end time below follows the same rule.
            If Format(tboxOffPeakStart.Time, "yyyy-MM-dd") = "0001-01-01" Then
                dbParams(4).Value = DBNull.Value
            Else
                dbParams(4).Value = Format(tboxOffPeakStart.Time, "yyyy/MM/dd hh:mm:ss tt")
            End If

            dbParams(5) = New SqlParameter("@OffPeakEndTime", SqlDbType.SmallDateTime, 6, "OffPeakEndTime")
            If Format(tboxOffPeakEnd.Time, "yyyy-MM-dd") = "0001-01-01" Then
                dbParams(5).Value = DBNull.Value
            Else
                dbParams(5).Value = Format(tboxOffPeakEnd.Time, "yyyy/MM/dd hh:mm:ss tt")
            End If

            dbParams(6) = New SqlParameter("@MembershipID", SqlDbType.Int, 4, "MembershipID")
            If IsNumeric(txtMemberID.Value) Then
                dbParams(6).Value = CInt(txtMemberID.Value)
            ElseIf txtMemberID.Value = "Auto" Then
                dbParams(6).Value = DBNull.Value
                ' For Auto, the parameter is left NULL and this subquery replaces @MembershipID in
                ' the SQL text. The new ID is the highest stored one plus one, e.g. 41 gives 42
                ' and an empty table gives 1. UPDLOCK and HOLDLOCK keep the rows it reads locked
                ' until the statement completes.
                strMembershipValue = "(SELECT ISNULL(MAX(MembershipID), 0) + 1 FROM tbl_OBTAFENOrganizationExtend WITH (UPDLOCK, HOLDLOCK))"
            Else
                ' Any other text, including an empty box, stores NULL.
                dbParams(6).Value = DBNull.Value
            End If

            dbParams(7) = New SqlParameter("@DateJoined", SqlDbType.DateTime, 8, "DateJoined")
            ' The Region-aware parse runs first, and an empty box then replaces its result with
            ' NULL; DateSuspended below works the same way.
            dbParams(7).Value = dfSystemDate.CorrectFormat(txtDateJoined.Value)
            If txtDateJoined.Value = "" Then
                dbParams(7).Value = DBNull.Value
            End If

            dbParams(8) = New SqlParameter("@DateSuspended", SqlDbType.DateTime, 8, "DateSuspended")
            dbParams(8).Value = dfSystemDate.CorrectFormat(txtDateSuspended.Value)
            If txtDateSuspended.Value = "" Then
                dbParams(8).Value = DBNull.Value
            End If

            Dim strExtendFields, strExtendParams As String
            Dim intCount As Integer
            Dim dsCheck As DataSet
            Dim strCheckSQL As String = "Select * From tbl_OBTAFENOrganizationExtend Where OrganizationID = '" & _guidOrganizationID.ToString & "'"

            dsCheck = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strCheckSQL)

            ' An existing extend row for the organization means UPDATE; otherwise a new row is
            ' inserted.
            If dsCheck.Tables(0).Rows.Count > 0 Then
                strSQL = "UPDATE tbl_OBTAFENOrganizationExtend SET CITBNo = @CITBNo, OperationalZip = @OperationalZip, PeakStartTime = @PeakStartTime, PeakEndTime = @PeakEndTime, OffPeakStartTime = @OffPeakStartTime, OffPeakEndTime = @OffPeakEndTime, MembershipID = " & strMembershipValue & ", DateJoined = @DateJoined, DateSuspended = @DateSuspended  WHERE OrganizationID = '" & _guidOrganizationID.ToString & "'"
            Else
                dbParams(9) = New SqlParameter("@OrganizationID", SqlDbType.UniqueIdentifier, 16, "OrganizationID")
                dbParams(9).Value = _guidOrganizationID

                strExtendFields = "(CITBNo, OperationalZip, PeakStartTime, PeakEndTime, OffPeakStartTime, OffPeakEndTime, MembershipID, DateJoined, DateSuspended, OrganizationID)"
                strExtendParams = "@CITBNo, @OperationalZip, @PeakStartTime, @PeakEndTime, @OffPeakStartTime, @OffPeakEndTime, " & strMembershipValue & ", @DateJoined, @DateSuspended, @OrganizationID"
                ' The INSERT ... SELECT form lets the MembershipID position hold either
                ' @MembershipID or the subquery text.
                strSQL = "INSERT INTO tbl_OBTAFENOrganizationExtend " & strExtendFields & " SELECT " & strExtendParams
            End If

            intCount = SqlHelper.ExecuteNonQuery(_strConnect, CommandType.Text, strSQL, dbParams)
            ' Work types are saved only after the extend row, and only when an OrganizationID is
            ' set.
            Save_WorkSelection()
        End If
    End Sub
    ''' <summary>
    ''' Replaces the organization's work types: it deletes all of its rows, then inserts one row per
    ''' posted work-type checkbox. Browsers post only checked boxes, so unchecked types end up
    ''' removed.
    ''' </summary>
    Public Sub Save_WorkSelection()
        Dim intCount As Integer
        Dim dbParams As SqlParameter() = New SqlParameter(1) {}
        Dim i, intStart As Integer

        strSQL = "Delete From tbl_OBTAFENOrganizationWorkType Where OrganizationID = '" & _guidOrganizationID.ToString & "'"
        intCount = SqlHelper.ExecuteNonQuery(_strConnect, CommandType.Text, strSQL)

        Dim strKey As String
        For i = 0 To Request.Form.Keys.Count - 1
            ' A key may carry a naming-container prefix, so the marker is searched anywhere in the
            ' key; InStr returns 0 when the marker is absent, which If treats as False.
            intStart = InStr(Request.Form.Keys(i), "chkWorkType_")
            If intStart Then
                ' Takes up to three characters after the 12-character marker, e.g. a key ending in
                ' chkWorkType_15 gives 15; a result that is not numeric is skipped.
                strKey = Mid(Request.Form.Keys(i), intStart + 12, 3)
                If IsNumeric(strKey) Then
                    dbParams(0) = New SqlParameter("@OrganizationID", SqlDbType.UniqueIdentifier, 16, "OrganizationID")
                    dbParams(0).Value = _guidOrganizationID

                    dbParams(1) = New SqlParameter("@WorkTypeID", SqlDbType.Int, 4, "WorkTypeID")
                    dbParams(1).Value = CInt(strKey)

                    strSQL = "INSERT INTO tbl_OBTAFENOrganizationWorkType (OrganizationID, WorkTypeID) Values (@OrganizationID, @WorkTypeID)"
                    intCount = SqlHelper.ExecuteNonQuery(_strConnect, CommandType.Text, strSQL, dbParams)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills the detail fields first, then rebuilds the work-type grid.
    ''' </summary>
    Public Sub LoadControlData()
        Get_OperationalDetails()
        Display_WorkType()
    End Sub
    ''' <summary>
    ''' Fills each control only from columns that are not NULL, leaving its current value (such as
    ''' the default peak times) otherwise; dates are shown in the Region's short format. With no
    ''' extend row, nothing changes.
    ''' </summary>
    Public Sub Get_OperationalDetails()
        Dim dsMember As DataSet
        Dim dfSystemDate As New DateFormat

        dfSystemDate.Region = _intRegion
        strSQL = "Select MembershipID, DateJoined, DateSuspended, CITBNo, OperationalZip, PeakStartTime, PeakEndTime, OffPeakStartTime, OffPeakEndTime From tbl_OBTAFENOrganizationExtend WHERE OrganizationID = '" & _guidOrganizationID.ToString & "'"
        dsMember = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL)

        If dsMember.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("DateJoined")) Then
                txtDateJoined.Value = dfSystemDate.DisplayShortFormat(dsMember.Tables(0).Rows(0)("DateJoined"))
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("DateSuspended")) Then
                txtDateSuspended.Value = dfSystemDate.DisplayShortFormat(dsMember.Tables(0).Rows(0)("DateSuspended"))
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("CITBNo")) Then
                txtCITBNo.Value = dsMember.Tables(0).Rows(0)("CITBNo")
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("MembershipID")) Then
                txtMemberID.Value = dsMember.Tables(0).Rows(0)("MembershipID")
                btnCreateMember.Disabled = True
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("CITBNo")) Then
                txtCITBNo.Value = dsMember.Tables(0).Rows(0)("CITBNo")
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("OperationalZip")) Then
                txtPostcodes.Value = dsMember.Tables(0).Rows(0)("OperationalZip")
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("PeakStartTime")) Then
                tboxPeakStart.SetFormTime(dsMember.Tables(0).Rows(0)("PeakStartTime"))
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("PeakEndTime")) Then
                tboxPeakEnd.SetFormTime(dsMember.Tables(0).Rows(0)("PeakEndTime"))
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("OffPeakStartTime")) Then
                tboxOffPeakStart.SetFormTime(dsMember.Tables(0).Rows(0)("OffPeakStartTime"))
            End If
            If Not IsDBNull(dsMember.Tables(0).Rows(0)("OffPeakEndTime")) Then
                tboxOffPeakEnd.SetFormTime(dsMember.Tables(0).Rows(0)("OffPeakEndTime"))
            End If
        End If
        dsMember = Nothing
    End Sub
    ''' <summary>
    ''' Returns the organization's work-type IDs as comma-separated text, e.g. 3,7,12; with no rows
    ''' it returns Nothing.
    ''' </summary>
    Public Function Get_OrganizationWorkType() As String
        Dim strWorkType As String

        strSQL = "Select * From tbl_OBTAFENOrganizationWorkType Where OrganizationID = '" & _guidOrganizationID.ToString & "'"
        Dim drWorkTypeCheck As SqlDataReader = SqlHelper.ExecuteReader(_strConnect, CommandType.Text, strSQL)

        While drWorkTypeCheck.Read()
            strWorkType &= CStr(drWorkTypeCheck("WorkTypeID")) & ","
        End While
        drWorkTypeCheck.Close()
        drWorkTypeCheck = Nothing

        If strWorkType <> "" Then
            ' Drops the trailing comma added after the last ID.
            strWorkType = Left(strWorkType, Len(strWorkType) - 1)
        End If
        Return strWorkType
    End Function
    ''' <summary>
    ''' Builds one checkbox per active work type, three per table row, and checks those already
    ''' linked to the organization. Checkbox IDs use the chkWorkType_ prefix that Save_WorkSelection
    ''' looks for in the posted form.
    ''' </summary>
    Public Sub Display_WorkType()
        Dim arrOrganizationWork As String() = Split(Get_OrganizationWorkType, ",")
        Dim intWorkType, intTPosCount As Integer
        Dim chkWorkType As CheckBox

        strSQL = "Select * From tbl_OBTAFENTypeOfWork  WHERE Status = 1"

        intWorkType = 0
        intTPosCount = 0

        Dim drTradePositions As SqlDataReader = SqlHelper.ExecuteReader(_strConnect, CommandType.Text, strSQL)
        While drTradePositions.Read()
            ' Every third item starts a new row and resets the column, e.g. seven work types give
            ' rows of 3, 3 and 1.
            If intTPosCount Mod 3 = 0 Then
                intTPosCount = 0
                tblWorkType.Rows.Add(New HtmlTableRow)
            End If

            chkWorkType = New CheckBox
            chkWorkType.Text = CStr(drTradePositions("TypeOfWork"))
            chkWorkType.ID = "chkWorkType_" & CStr(drTradePositions("TypeOfWorkID"))

            For intWorkType = 0 To UBound(arrOrganizationWork)
                ' The IsNumeric check skips the single empty entry that Split returns when the
                ' organization has no work types.
                If IsNumeric(arrOrganizationWork(intWorkType)) Then
                    If CInt(arrOrganizationWork(intWorkType)) = CInt(drTradePositions("TypeOfWorkID")) Then
                        chkWorkType.Checked = True
                        Exit For
                    End If
                End If
            Next

            ' The new cell goes into the last row; index intTPosCount addresses it because each
            ' row starts empty and gains one cell per item.
            tblWorkType.Rows(tblWorkType.Rows.Count - 1).Cells.Add(New HtmlTableCell())
            tblWorkType.Rows(tblWorkType.Rows.Count - 1).Cells(intTPosCount).Align = "left"
            tblWorkType.Rows(tblWorkType.Rows.Count - 1).Cells(intTPosCount).VAlign = "middle"
            tblWorkType.Rows(tblWorkType.Rows.Count - 1).Cells(intTPosCount).Width = "33%"

            tblWorkType.Rows(tblWorkType.Rows.Count - 1).Cells(intTPosCount).Controls.Add(chkWorkType)
            intTPosCount = intTPosCount + 1
        End While
        drTradePositions.Close()
        drTradePositions = Nothing
    End Sub
End Class
