Option Compare Text

Imports System.Drawing
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library

''' <summary>
''' Page holding a date calendar, month and year dropdowns and a time entry (TimeBox1), which turns
''' the chosen date and time into display strings and can trigger a client-side update() call.
''' </summary>
Public Class calendar
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnUpdateField As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDateMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnApply As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents selMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents selYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Calendar1 As System.Web.UI.WebControls.Calendar
    Protected WithEvents trTime As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblToday As System.Web.UI.WebControls.Label
    Protected WithEvents TimeBox1 As TimeBoxes

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Read once per page instance: a negative value selects 24-hour time formats below, and any
    ''' other value selects 12-hour formats with AM/PM.
    ''' </summary>
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    ''' <summary>
    ''' Filled only by SetDateSelection, so they stay Nothing on requests that never call it.
    ''' </summary>
    Public strSelectedDate As String
    Public strSelectedTime As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim dteActualDate As Date
        ' On the first request, the query values are copied into hidden fields so they survive
        ' later postbacks.
        If Not (Page.IsPostBack) Then
            If Request.QueryString("dfield") <> "" Then
                hdnUpdateField.Value = Request.QueryString("dfield")
            End If

            ' A numeric dmode is kept, and the value 1 hides the time row further down.
            If IsNumeric(Request.QueryString("dmode")) Then
                hdnDateMode.Value = Request.QueryString("dmode")
            End If

            If Request.QueryString("cdtime") <> "" Then
                ' The query string is converted to Date implicitly, so a cdtime value that cannot
                ' be parsed throws here, with no handler.
                Calendar1.SelectedDate = Request.QueryString("cdtime")
                Calendar1.VisibleDate = Request.QueryString("cdtime")
                TimeBox1.SetFormTime(CDate(Request.QueryString("cdtime")))
            Else
                Calendar1.SelectedDate = Now()
                Calendar1.VisibleDate = Now()
                TimeBox1.SetFormTime(Now())
            End If
            ' Stores the time first shown, so a postback can tell whether the user changed it.
            ViewState("ActualDate") = CDate(TimeBox1.Time)
        Else

            ' Times are compared at whole-second resolution. A difference re-runs
            ' SetDateSelection, and any exception leaves the selection as it was. The stored time
            ' is never updated on postback, so once the time is changed, every later postback
            ' re-runs it.
            Try
                dteActualDate = CDate(ViewState("ActualDate"))
                If intRegion < 0 Then
                    If Format(TimeBox1.Time, "HH:mm:ss") = Format(dteActualDate, "HH:mm:ss") Then
                        'Do Nothing!
                    Else
                        SetDateSelection()
                    End If
                Else
                    If Format(TimeBox1.Time, "hh:mm:ss tt") = Format(dteActualDate, "hh:mm:ss tt") Then
                        'Do Nothing!
                    Else
                        SetDateSelection()
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' Runs on every request, so mode 1 keeps the time row hidden across postbacks.
        If IsNumeric(hdnDateMode.Value) = True Then
            If CInt(hdnDateMode.Value) = 1 Then
                trTime.Visible = False
            End If
        End If

        ' Both dropdowns are rebuilt on each load so their selection follows
        ' Calendar1.VisibleDate.
        DisplayMonth()
        DisplayYear()

        lblToday.ForeColor = Color.Red
        lblToday.Text = CStr(Calendar1.TodaysDate)


    End Sub

    Public Sub DisplayMonth()

        selMonth.Items.Clear()

        For intMonth As Integer = 1 To 12
            ' Text and value are both the month name, and MonthYearChange later parses that name
            ' back as part of a date string.
            selMonth.Items.Add(New ListItem(MonthName(intMonth, False), MonthName(intMonth, False)))
            If intMonth = Month(Calendar1.VisibleDate) Then
                ' The item just added sits at index intMonth - 1.
                selMonth.Items(intMonth - 1).Selected = True
            End If
        Next

    End Sub

    Public Sub DisplayYear()

        selYear.Items.Clear()

        ' For current year Y the list runs from Y-110 to Y+20, which is 131 items. A visible year
        ' outside that range leaves no item selected.
        For intYear As Integer = (Year(Now) - 110) To (Year(Now) + 20)
            selYear.Items.Add(New ListItem(intYear.ToString, intYear.ToString))
            If intYear = Year(Calendar1.VisibleDate) Then
                ' Converts the year to its list index, so year Y-110 maps to index 0.
                selYear.Items(intYear - (Year(Now) - 110)).Selected = True
            End If
        Next

    End Sub

    Public Sub Check_Selection(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged

        SetDateSelection()

    End Sub

    Public Sub SetDateSelection()
        Dim oDateFormatTools As New DateFormatTools
        oDateFormatTools.Region = intRegion
        ' Rebuilds the selected date as a formatted string and parses it back before handing it to
        ' the region-aware short format.
        strSelectedDate = oDateFormatTools.DisplayShortFormat(CDate(Format(Calendar1.SelectedDate, "yyyy/MM/dd HH:mm:ss")))
        Try
            ' A valid time such as 14:05 gives "14:05" for a negative region or "02:05 PM"
            ' otherwise. Mode 1 blanks it, and exceptions leave the time field unchanged.
            If IsDate(TimeBox1.Time) = True Then
                If intRegion < 0 Then
                    strSelectedTime = Format(TimeBox1.Time, "HH:mm")
                Else
                    strSelectedTime = Format(TimeBox1.Time, "hh:mm tt")
                End If
                If IsNumeric(hdnDateMode.Value) = True Then
                    If CInt(hdnDateMode.Value) = 1 Then
                        strSelectedTime = ""
                    End If
                End If
            End If
        Catch ex As Exception
        End Try


        ' When apply is flagged, a script calling update() is added as the last control of the
        ' page.
        If hdnApply.Value = "1" Then
            Dim liteJS As New Literal
            liteJS.Text = "<script>update();</script>"
            Page.Controls.Add(liteJS)
        End If

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Only the month dropdown is wired to this handler. It builds the first day of the posted
    ''' month, so year Y and March give "Y/March/01", which is parsed implicitly in the current
    ''' culture.
    ''' </summary>
    Public Sub MonthYearChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles selMonth.SelectedIndexChanged

        Dim strDate As String = Request.Form("selYear") & "/" & Request.Form("selMonth") & "/01"

        Calendar1.VisibleDate = strDate

        DisplayMonth()
        DisplayYear()

    End Sub

End Class
