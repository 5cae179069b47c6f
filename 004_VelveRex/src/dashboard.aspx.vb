Option Compare Text
Option Explicit On
Imports Microsoft.VisualBasic

Imports AlreRen.velveRex.Library
Imports AlreRen.BelroLor.Library

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.enterpriseLibrary.data.sql

Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Security
Imports System.Web.HttpServerUtility
Imports System.Xml

Imports System.Text.RegularExpressions
Imports System.Text


''' <summary>
''' Report dashboard page. It checks the user's report rights, then does one of three things. It can
''' run a stored report picked by numeric reportid, show the criteria form with date and parameter
''' lists, or run a posted report XML. Results are rendered as HTML tables into one of two
''' placeholders. In print mode the result can also be streamed as a Word or Excel download.
''' </summary>
Public Class reporting_dashboard : Inherits System.Web.UI.Page

#Region "Variable Declarations"

    ''' <summary>
    ''' Declared before the fields below because their initializers read it, and class field
    ''' initializers run in declaration order.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Shared scratch string for the Set_ list loaders; each loader overwrites it before running
    ''' its query.
    ''' </summary>
    Dim strSQL As String = ""
    Dim objDataSet As New DataSet
    ''' <summary>
    ''' Captured once per page instance; every SqlDatabase created in this page, including those
    ''' that run report SQL, is built from this value.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    ''' <summary>
    ''' Set per Report element inside Custom_Query from its ChartData element, and decides whether a
    ''' chart image control is appended after that element's table.
    ''' </summary>
    Dim blnChartData As Boolean = False

    ''' <summary>
    ''' Read by Custom_Query to pick plcReport2 (print) over plcReport1 (screen), so it must be set
    ''' before Custom_Query runs. Page_Load sets it from a stored report load or a posted txtPrint
    ''' of 1.
    ''' </summary>
    Dim blnPrint As Boolean = False

    'Store system labels
    Public hshSystemLabels As New Hashtable
    ''' <summary>
    ''' Sizes strParam to indexes 0 to 9, with index 0 left empty. Page_Load reads lstParam1 to
    ''' lstParam9 with it, and Custom_Query replaces [PARAM1] to [PARAM9] with it.
    ''' </summary>
    Dim intMaxParameters As Integer = 9

    ''' <summary>
    ''' Filled by Add_Report_Table from the xcol and ycol columns of the table it builds, then
    ''' joined by Custom_Query's chart block. Both lists are cleared at the start of each table.
    ''' </summary>
    Dim arrChartXData As New ArrayList
    Dim arrChartYData As New ArrayList
    ''' <summary>
    ''' Counts data rows of the most recent table built by Add_Report_Table; reset to zero at the
    ''' start of each table.
    ''' </summary>
    Dim intNumData As Integer = 0
    ''' <summary>
    ''' Declared without a type, so CanRunReports and CanRunAdminReports are resolved late-bound at
    ''' run time. It is passed to RunCheck and read afterwards.
    ''' </summary>
    Dim objUserDetails
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    ''' <summary>
    ''' Designer hook; runs before Page_Load.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


#End Region

    ''' <summary>
    ''' Picks one of three paths from the request. A bodiless request with a numeric reportid runs
    ''' that stored report in print mode. Any other bodiless request builds the criteria form. A
    ''' posted form re-reads dates, free text, parameters and (for administrators) the report XML,
    ''' then runs it. After the chosen path, print mode may replace the whole response with a
    ''' rendered export of plcReport2.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intCurrentYear As Integer
        Dim intCurrentMonth As Integer
        Dim intCurrentDay As Integer
        Dim i As Integer

        Dim func_op_dashboard As SecurityCheck
        Dim bol_Run_Reports As Boolean
        Dim strFreeText As String
        Dim strStartDate1 As String
        Dim strEndDate1 As String
        Dim strReport As String
        ' Ten elements, 0 to intMaxParameters; only 1 to 9 are filled from the form.
        Dim strParam(intMaxParameters) As String
        Dim blnReportRetrieved As Boolean = False
        Dim objReportDetails As ReportDetails
        Dim intReportID As Integer

        ' Reads the region again, replacing the value set by the field initializer.
        intRegion = oVelveRexGlobalSettings.Region()

        bol_Run_Reports = False

#Region "Security Check"
        ' Access gate: a failed check redirects away. Response.Redirect with one argument ends the
        ' current response, so nothing below runs for that user.
        func_op_dashboard = New SecurityCheck
        If func_op_dashboard.RunCheck(objUserDetails) = False Then '001
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            'Run Reports

            If objUserDetails.CanRunReports = True Then
                ' Either report right is enough; CanRunAdminReports grants the same access here as
                ' CanRunReports.
                bol_Run_Reports = True
            End If

            If objUserDetails.CanRunAdminReports = True Then
                bol_Run_Reports = True
            End If

            ' Non-administrators get a read-only report box. The post branch below also ignores
            ' txtReport for them, so the attribute only affects the browser side.
            If func_op_dashboard.IsAdministrator = False Then
                txtReport.Attributes.Add("readonly", "true")
            End If
        End If

#End Region

        ' Server.Transfer ends execution of this page after handing over, so the list loading and
        ' report code never run without a report right.
        If bol_Run_Reports = False Then
            Server.Transfer("denied.aspx")
        End If

        hshSystemLabels = oVelveRexGlobalSettings.SysLabels


        ' A zero-length body means a request with no form data, normally the first GET. Any post,
        ' even an empty form field set, takes the Else branch.
        If Request.TotalBytes = 0 Then
            ' IsNumeric guards the CInt; a missing or non-numeric reportid falls through to the
            ' criteria form path.
            If IsNumeric(Request.QueryString("reportid")) Then
                intReportID = CInt(Request.QueryString("reportid"))

                objReportDetails = New ReportDetails
                objReportDetails.ConnectionString = oVelveRexGlobalSettings.ConnectionString
                objReportDetails.ID = intReportID
                ' Only a successful lookup supplies report text. blnPrint is forced on so the
                ' stored report renders into plcReport2 and the export block at the end of
                ' Page_Load runs.
                If objReportDetails.GetReportDetails = True Then
                    strReport = objReportDetails.Report

                    blnPrint = True

                    blnReportRetrieved = True
                End If

                objReportDetails = Nothing
            End If

            ' On this path strFreeText and the date strings are still Nothing. Nothing compares
            ' equal to "" and IsDate rejects it, so [FREETEXT], [STARTDATE1] and [ENDDATE1] stay
            ' in the report text unreplaced.
            If blnReportRetrieved = True Then
                If Custom_Query(strFreeText, strStartDate1, strEndDate1, strParam, strReport) = False Then
                    ltSysMsg.Text = "Invalid Report"
                Else
                    ltSysMsg.Text = ""
                End If

                Page.DataBind()
            Else
                ' Interactive screen: SetBody(1) wires the client-side start-up and resize
                ' handlers before the lists are bound.
                SetBody(1)

                Page.DataBind()

                'Initialize date settings

                'Previous Month
                intCurrentYear = CInt(DateAndTime.Year(DateAdd(DateInterval.Month, -1, DateAndTime.Now)))
                intCurrentMonth = CInt(DateAndTime.Month(DateAdd(DateInterval.Month, -1, DateAndTime.Now)))
                intCurrentDay = CInt(DateAndTime.Day(DateAdd(DateInterval.Month, -1, DateAndTime.Now)))
                ' DateAdd by months keeps the day where possible and clamps it to the target
                ' month's end. For example, run on 31 March 2023 it yields 28 February 2023, and
                ' the start lists preselect 28/02/2023.
                Set_Date(1, intCurrentDay, intCurrentMonth, intCurrentYear)

                'Today
                intCurrentYear = CInt(DateAndTime.Year(DateAndTime.Now))
                intCurrentMonth = CInt(DateAndTime.Month(DateAndTime.Now))
                intCurrentDay = CInt(DateAndTime.Day(DateAndTime.Now))
                ' Mode 2 fills the end-date lists (field5 to field7) with today's date, while mode
                ' 1 above filled the start-date lists (field2 to field4).
                Set_Date(2, intCurrentDay, intCurrentMonth, intCurrentYear)

                'Populate lists
                Set_PrimaryCategory(0)
                ' Each list is loaded with an All entry first. Passing 0 or an empty GUID string
                ' leaves or puts All selected, so the form opens with no parameter chosen.
                Set_SecondaryCategory(0)
                Set_Organizations(System.Guid.Empty.ToString)
                Set_Functions(System.Guid.Empty.ToString)
                Set_OrganizationType(0)
                Set_Venues(System.Guid.Empty.ToString)
                Set_ContactType(0)
                Set_AccountManagers(0)
                Set_Rating(0)
                Set_LeadSource(0)
                Set_Industry(0)

            End If
        Else
            ' A posted txtPrint of 1 switches this request to print mode; IsNumeric protects the
            ' CInt from blank or text values.
            If IsNumeric(Request.Form("txtPrint")) = True Then
                If CInt(Request.Form("txtPrint")) = 1 Then
                    blnPrint = True
                End If
            End If

            ' These form names (txtFreeText, startDate, endDate, lstParam1..9, txtReport,
            ' txtPrint) are the contract with the page's client script and markup.
            strFreeText = Request.Form("txtFreeText")
            strStartDate1 = Request.Form("startDate")
            strEndDate1 = Request.Form("endDate")

            ' CDate raises an InvalidCastException if startDate is missing or not a date. A post
            ' must therefore carry both dates, which are re-split here so the rebuilt lists keep
            ' the user's choice.
            intCurrentYear = CInt(DateAndTime.Year(CDate(strStartDate1)))
            intCurrentMonth = CInt(DateAndTime.Month(CDate(strStartDate1)))
            intCurrentDay = CInt(DateAndTime.Day(CDate(strStartDate1)))
            Set_Date(1, intCurrentDay, intCurrentMonth, intCurrentYear)

            intCurrentYear = CInt(DateAndTime.Year(CDate(strEndDate1)))
            intCurrentMonth = CInt(DateAndTime.Month(CDate(strEndDate1)))
            intCurrentDay = CInt(DateAndTime.Day(CDate(strEndDate1)))
            Set_Date(2, intCurrentDay, intCurrentMonth, intCurrentYear)

            ' The report box is read-only for others, so only an administrator's posted report runs.
            If func_op_dashboard.IsAdministrator = True Then strReport = Request.Form("txtReport")
            ' Reads lstParam1 to lstParam9 into strParam(1..9). lstParam10 and lstParam11 are
            ' filled by Set_Functions and Set_Venues but fall outside this loop.
            For i = 1 To intMaxParameters 'Get the values of all hidden report fields
                strParam(i) = Request.Form("lstParam" & CStr(i))
            Next

            ' For a non-administrator strReport is still Nothing at this point. The text cannot be
            ' parsed as XML, so Custom_Query returns False and the page shows Invalid Report.
            If Custom_Query(strFreeText, strStartDate1, strEndDate1, strParam, strReport) = False Then
                ltSysMsg.Text = "Invalid Report"
            Else
                ltSysMsg.Text = ""
            End If
            Page.DataBind()
        End If

        ' Print output: body margins replace the screen handlers and the criteria panel is hidden,
        ' leaving the report placeholders.
        If blnPrint = True Then
            SetBody(2)
            pnlSection1.Visible = False

            ' With rbExport1 the page renders normally as a printable page. Otherwise only
            ' plcReport2 is rendered to a string and written out, and Response.End stops the page
            ' lifecycle so no other page markup follows. The content type changes only when
            ' rbExport2 (Word) or rbExport3 (Excel) is checked.
            If rbExport1.Checked = False Then
                If rbExport2.Checked = True Then
                    Response.ContentType = "application/msword"
                    Response.AddHeader("Content-Disposition", "filename=Report.doc")
                End If

                If rbExport3.Checked = True Then
                    Response.ContentType = "application/vnd.ms-excel"
                    Response.AddHeader("Content-Disposition", "filename=Report.xls")
                End If

                Response.Charset = ""
                Me.EnableViewState = False
                Dim oStringWriter As New System.IO.StringWriter
                Dim oHtmlTextWriter As New System.Web.UI.HtmlTextWriter(oStringWriter)
                ' RenderControl on the placeholder outputs just the labels, tables and images that
                ' Custom_Query added to it.
                plcReport2.RenderControl(oHtmlTextWriter)


                Response.Write(oStringWriter.ToString())
                Response.End()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills one set of three drop-downs (day, month, year) and preselects the given date. Mode 1
    ''' targets field2 to field4 (start), mode 2 targets field5 to field7 (end); any other mode
    ''' changes nothing. The day list length follows the given month, so the lists must be rebuilt
    ''' whenever the date changes.
    ''' </summary>
    Sub Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer)
        ' Indexed by month 1 to 12 with index 0 unused; a month outside that range would raise
        ' IndexOutOfRangeException, but callers pass months taken from real dates.
        Dim MonthDayMax(12) As Integer
        Dim MonthLastDay As Integer
        ' Two-digit text matches the list values built below, so day 5 becomes "05" and can be
        ' found by FindByValue.
        Dim strDay As String = intTheDay.ToString("00")
        Dim strMonth As String = intTheMonth.ToString("00")
        Dim strYear As String = intTheYear.ToString
        Dim strListValue As String
        Dim intLoopIndex As Integer

        MonthDayMax(1) = 31
        MonthDayMax(2) = 28 'Test for leap year
        MonthDayMax(3) = 31
        MonthDayMax(4) = 30
        MonthDayMax(5) = 31
        MonthDayMax(6) = 30
        MonthDayMax(7) = 31
        MonthDayMax(8) = 31
        MonthDayMax(9) = 30
        MonthDayMax(10) = 31
        MonthDayMax(11) = 30
        MonthDayMax(12) = 31

        Select Case intMode
            Case 1
                'Previous Month
                field2.Items.Clear()
                field3.Items.Clear()
                field4.Items.Clear()

                'Allocate Days
                If (intTheMonth) <> 2 Then
                    MonthLastDay = MonthDayMax(intTheMonth)
                Else
                    ' Integer division test: 2024 / 4 = 506 equals Int(506), giving 29 days. 2023
                    ' / 4 = 505.75 differs from 505, giving 28.
                    If (intTheYear / 4) = Int(intTheYear / 4) Then
                        MonthLastDay = 29
                    Else
                        MonthLastDay = 28
                    End If
                End If
                For intLoopIndex = 1 To MonthLastDay
                    strListValue = intLoopIndex.ToString(("00"))

                    field2.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field2.DataBind()
                ' FindByValue returns Nothing when the value is absent, and IndexOf then gives -1.
                ' In that case the first item stays selected.
                intLoopIndex = field2.Items.IndexOf(field2.Items.FindByValue(strDay))
                If intLoopIndex <> -1 Then
                    field2.SelectedIndex = intLoopIndex
                End If

                'Allocate Months
                For intLoopIndex = 1 To 12
                    strListValue = intLoopIndex.ToString(("00"))

                    field3.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field3.DataBind()
                intLoopIndex = field3.Items.IndexOf(field3.Items.FindByValue(strMonth))
                If intLoopIndex <> -1 Then
                    field3.SelectedIndex = intLoopIndex
                End If

                'Allocate Years
                For intLoopIndex = 2000 To Math.Max(2020, intTheYear)
                    ' Years run from 2000 to the later of 2020 and the given year. For 2024 the
                    ' list is 2000 to 2024. For 1999 the list is 2000 to 2020 and 1999 is not
                    ' found, so 2000 stays selected.
                    strListValue = intLoopIndex.ToString

                    field4.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field4.DataBind()
                intLoopIndex = field4.Items.IndexOf(field4.Items.FindByValue(strYear))
                If intLoopIndex <> -1 Then
                    field4.SelectedIndex = intLoopIndex
                End If

            ' Same construction as mode 1, applied to the end-date lists.
            Case 2
                'Today
                field5.Items.Clear()
                field6.Items.Clear()
                field7.Items.Clear()

                'Allocate Days
                If (intTheMonth) <> 2 Then
                    MonthLastDay = MonthDayMax(intTheMonth)
                Else
                    If (intTheYear / 4) = Int(intTheYear / 4) Then
                        MonthLastDay = 29
                    Else
                        MonthLastDay = 28
                    End If
                End If
                For intLoopIndex = 1 To MonthLastDay
                    strListValue = intLoopIndex.ToString(("00"))

                    field5.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field5.DataBind()
                intLoopIndex = field5.Items.IndexOf(field5.Items.FindByValue(strDay))
                If intLoopIndex <> -1 Then
                    field5.SelectedIndex = intLoopIndex
                End If

                'Allocate Months
                For intLoopIndex = 1 To 12
                    strListValue = intLoopIndex.ToString(("00"))

                    field6.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field6.DataBind()
                intLoopIndex = field6.Items.IndexOf(field6.Items.FindByValue(strMonth))
                If intLoopIndex <> -1 Then
                    field6.SelectedIndex = intLoopIndex
                End If

                'Allocate Years
                For intLoopIndex = 2000 To Math.Max(2020, intTheYear)
                    strListValue = intLoopIndex.ToString

                    field7.Items.Add(New ListItem(strListValue, strListValue))
                Next
                field7.DataBind()
                intLoopIndex = field7.Items.IndexOf(field7.Items.FindByValue(strYear))
                If intLoopIndex <> -1 Then
                    field7.SelectedIndex = intLoopIndex
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs a report described by XML text and renders it into plcReport1 or plcReport2.
    ''' Placeholders are substituted and the text is parsed. Optional title, header and footer are
    ''' added. Each Report element's query runs once per row of the optional ParametersQuery, or
    ''' once if there is none. Returns False on a parse failure, a rejected keyword or a query
    ''' exception. Controls already added before the failure stay in the placeholder.
    ''' </summary>
    Function Custom_Query(ByVal strFreeText As String, ByVal strStartDate1 As String, ByVal strEndDate1 As String, ByVal strParam() As String, ByVal strReport As String) As Boolean
        Dim objMainNodes As XmlNodeList
        Dim blnCustomColumns, blnTotalsRow As Boolean
        Dim objColumnNodes As XmlNodeList
        Dim objMainNode As XmlNode
        Dim objChildNode As XmlNode
        Dim strReportItemSQL As String = ""
        Dim intMainCounter As Integer = 0
        Dim intSubCounter As Integer = 0
        Dim intQueryCounter As Integer = 0
        Dim strChartType As String = ""
        Dim strReportHeader, strReportFooter, strReportTitle, strParametersQuery, strAvailableParameters As String
        Dim blnAvailableParametersQuery As Boolean = False
        Dim objQueryParameters As New DataSet
        Dim intNumParameters, intCurrentParameter As Integer
        Dim intXCol, intYCol, intSaCounter, intChartWidth, intChartHeight, intPiePerimeter As Integer
        Dim arrAggregateQueries As Hashtable
        Dim objXMLDocument As New XmlDocument
        Dim objMainNodeList As XmlNodeList
        Dim blnAggregateQuery As Boolean = False
        Dim strItemTitle As String

        ' -1 means "not given"; Add_Report_Table skips chart value capture for a column index of
        ' -1.
        intXCol = -1
        intYCol = -1
        intChartHeight = -1
        intChartWidth = -1
        intPiePerimeter = -1
        strReportTitle = ""
        strReportHeader = ""
        strReportFooter = ""
        strChartType = ""
        blnCustomColumns = False
        blnTotalsRow = False

        strAvailableParameters = ""
        blnAvailableParametersQuery = True

        'Replace date parameter of query
        arrAggregateQueries = New Hashtable

        ' Assigning the function name sets the default result; each early Exit Function below sets
        ' False first.
        Custom_Query = True

        strAvailableParameters = strReport
        ' Undoes HTML escaping so text posted from a text box parses as XML; for example
        ' "&lt;Report&gt;" becomes "<Report>". &amp; is left as it is, so XML entity references in
        ' the text still work.
        strAvailableParameters = Replace(strAvailableParameters, "&gt;", ">")
        strAvailableParameters = Replace(strAvailableParameters, "&lt;", "<")
        strAvailableParameters = Replace(strAvailableParameters, "&quot;", """")

        ' Free text is HTML-encoded before substitution so it cannot break the XML. For example,
        ' "A&B" is inserted as "A&amp;B" and reads back as "A&B" through InnerText in a Query.
        If strFreeText <> "" Then
            strAvailableParameters = Replace(strAvailableParameters, "[FREETEXT]", HttpUtility.HtmlEncode(strFreeText))
        End If
        ' A date placeholder is replaced only when IsDate accepts the value; otherwise the literal
        ' [STARTDATE1] or [ENDDATE1] stays in the text.
        If IsDate(strStartDate1) = True Then
            strAvailableParameters = Replace(strAvailableParameters, "[STARTDATE1]", strStartDate1)
        End If
        If IsDate(strEndDate1) = True Then
            strAvailableParameters = Replace(strAvailableParameters, "[ENDDATE1]", strEndDate1)
        End If

        ' [PARAMn] takes the posted value of lstParamn. For example, [PARAM3] becomes the selected
        ' OrganizationID. The All entries post "0" or an empty GUID string, which arrive in the
        ' report text unchanged.
        For intCurrentParameter = 1 To intMaxParameters
            strAvailableParameters = Replace(strAvailableParameters, "[PARAM" & intCurrentParameter.ToString & "]", strParam(intCurrentParameter))
        Next

        ' With no resolver, XmlDocument does not fetch external DTDs or entities while loading.
        objXMLDocument.XmlResolver = Nothing
        Try
            objXMLDocument.LoadXml(strAvailableParameters)
        Catch exc As Exception
            Custom_Query = False
            Exit Function
        End Try
        ' Item(0) is Nothing when the element is absent, so .InnerXml throws and the Catch turns a
        ' missing element into "". InnerXml keeps markup, so title, header and footer can carry
        ' HTML that is rendered as is.
        Try
            strReportTitle = objXMLDocument.GetElementsByTagName("ReportTitle").Item(0).InnerXml
        Catch
            strReportTitle = ""
        End Try
        Try
            strReportHeader = objXMLDocument.GetElementsByTagName("ReportHeader").Item(0).InnerXml
        Catch
            strReportHeader = ""
        End Try
        Try
            strReportFooter = objXMLDocument.GetElementsByTagName("ReportFooter").Item(0).InnerXml
        Catch
            strReportFooter = ""
        End Try
        Try
            strParametersQuery = objXMLDocument.GetElementsByTagName("ParametersQuery").Item(0).InnerXml
        Catch
            strParametersQuery = ""
        End Try

        ' Default of one pass renders every Report element once. A parameters query with rows
        ' renders every Report element once per row, so 3 rows give 3 copies with [QPARAMn] taken
        ' from rows 0, 1 and 2.
        intNumParameters = 1
        blnAvailableParametersQuery = False
        If strParametersQuery <> "" Then
            ' The parameters query is subject to the same keyword rejection as the report queries.
            If QueryCheck(strParametersQuery) = True Then
                Custom_Query = False
                Exit Function
            End If
            ' This call is outside any Try, so an exception from the parameters query propagates
            ' out of Custom_Query rather than returning False. Tables(0) also requires the query
            ' to return a result set.
            objQueryParameters = GetQueryParameters(strParametersQuery)
            intNumParameters = objQueryParameters.Tables(0).Rows.Count
            ' Zero rows is treated like no parameters query: a single pass with [QPARAMn]
            ' placeholders left unreplaced.
            If intNumParameters = 0 Then
                intNumParameters = 1
            Else
                blnAvailableParametersQuery = True
            End If
        End If

        ' Label.Text is written without encoding, so any markup in ReportTitle is rendered.
        If strReportTitle <> "" Then
            Dim itemLabel As New Label

            itemLabel.Text = strReportTitle & "<br><br>"
            itemLabel.Attributes.Add("class", "heading2")

            If blnPrint = False Then 'Screen
                plcReport1.Controls.Add(itemLabel)
            Else
                plcReport2.Controls.Add(itemLabel)
            End If
        End If

        If strReportHeader <> "" Then
            Dim objTable As New System.Web.UI.WebControls.Literal
            objTable.Text = strReportHeader
            If blnPrint = False Then 'Screen
                plcReport1.Controls.Add(objTable)
            Else
                plcReport2.Controls.Add(objTable)
            End If
        End If

        ' intCurrentParameter - 1 is the parameters row index handed to ReplaceQueryParameters, so
        ' the loop bound must equal the row count (or 1 when there are no rows).
        For intCurrentParameter = 1 To intNumParameters

            'Retrieve each <Report></Report> element of the query string
            objMainNodes = objXMLDocument.GetElementsByTagName("Report")
            ' Numbers Report elements within one pass and, with the pass number, forms the table
            ' ID. For example, the second Report in the first pass gets "tblResults_1_1".
            intMainCounter = 0
            For Each objMainNode In objMainNodes
                ' Flags are reset per Report element so one element's totals, chart and column
                ' settings do not apply to the next.
                blnCustomColumns = False
                blnChartData = False
                blnTotalsRow = False
                blnAggregateQuery = False

                strChartType = "BAR"

                'Skip retrieving the columns from the queryfile if <columns> defined for query
                'Get the query columns from the XML file if <colunms></colums> attribute is not defined
                objMainNodeList = objMainNode.ChildNodes
                For Each objChildNode In objMainNodeList
                    ' String.Compare with two arguments is case-sensitive regardless of Option
                    ' Compare Text, so child names must be written exactly as Title, Query,
                    ' AggregateQuery, Totals, Columns and ChartData.
                    If 0 = String.Compare(objChildNode.Name, "Title") Then
                        strItemTitle = objChildNode.InnerXml

                        ' The title gets [QPARAMn] values from the current parameters row, so each
                        ' pass can label its section differently.
                        strItemTitle = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, intCurrentParameter - 1, strItemTitle)
                    End If
                    If 0 = String.Compare(objChildNode.Name, "Query") Then
                        ' InnerText decodes entities and drops tags, so SQL can be written with
                        ' "&lt;" in the XML. For example, "a &lt; 5" runs as "a < 5".
                        strReportItemSQL = objChildNode.InnerText

                        ' One rejected query fails the whole report, even if earlier Report
                        ' elements already rendered.
                        If QueryCheck(strReportItemSQL) = True Then
                            Custom_Query = False
                            Exit Function
                        End If
                    End If
                    If 0 = String.Compare(objChildNode.Name, "AggregateQuery") Then
                        Dim AggregateQueryNode As XmlNodeList

                        ' Item("AggregateQuery") returns the first child of that name, and its
                        ' children become the query list.
                        AggregateQueryNode = objMainNode.Item("AggregateQuery").ChildNodes
                        blnAggregateQuery = True
                        arrAggregateQueries.Clear()
                        ' Get_AggregateQueries returns a new table; the Clear above empties the
                        ' previous one before it is replaced.
                        arrAggregateQueries = Get_AggregateQueries(AggregateQueryNode)

                        ' An AggregateQuery with no non-empty children falls back to the plain
                        ' Query path.
                        If arrAggregateQueries.Count = 0 Then
                            blnAggregateQuery = False
                        Else
                            ' Every aggregate query is checked before any of them runs.
                            For intQueryCounter = 0 To arrAggregateQueries.Count - 1
                                strReportItemSQL = CStr(arrAggregateQueries.Item(intQueryCounter))
                                If QueryCheck(strReportItemSQL) = True Then
                                    Custom_Query = False

                                    Exit Function
                                End If
                            Next
                        End If
                    End If
                    If 0 = String.Compare(objChildNode.Name, "Totals") Then
                        ' ToUpper makes "true", "True" and "TRUE" all switch the totals row on;
                        ' anything else switches it off.
                        If objChildNode.InnerText.ToUpper = "TRUE" Then
                            blnTotalsRow = True
                        Else
                            blnTotalsRow = False
                        End If
                    End If
                    If 0 = String.Compare(objChildNode.Name, "Columns") Then
                        ' The Columns children are kept for SetColumns and DisplayColumnTotal. The
                        ' nth child describes the nth result column.
                        objColumnNodes = objMainNode.Item("Columns").ChildNodes
                        blnCustomColumns = True
                    End If
                    If 0 = String.Compare(objChildNode.Name, "ChartData") Then
                        ' Chart settings are reset each time ChartData appears, so omitted
                        ' attributes read as -1 rather than keeping values from an earlier
                        ' element.
                        intXCol = -1
                        intYCol = -1
                        intChartWidth = -1
                        intChartHeight = -1
                        intPiePerimeter = -1

                        If objChildNode.InnerText.ToUpper = "TRUE" Then
                            blnChartData = True
                        Else
                            blnChartData = False
                        End If

                        Dim attColl As XmlAttributeCollection

                        Dim objNode As XmlNode
                        Dim objAttr As XmlAttribute
                        objNode = objChildNode
                        attColl = objNode.Attributes

                        For Each objAttr In attColl
                            ' Attribute names are matched case-sensitively, and values that fail
                            ' IsNumeric leave the setting at -1.
                            If 0 = String.Compare(objAttr.Name, "xcol") Then
                                If IsNumeric(objAttr.InnerXml.ToString) Then
                                    intXCol = CInt(objAttr.InnerXml.ToString)
                                End If
                            End If
                            If 0 = String.Compare(objAttr.Name, "ycol") Then
                                If IsNumeric(objAttr.InnerXml.ToString) Then
                                    intYCol = CInt(objAttr.InnerXml.ToString)
                                End If
                            End If
                            If 0 = String.Compare(objAttr.Name, "width") Then
                                If IsNumeric(objAttr.InnerXml.ToString) Then
                                    intChartWidth = CInt(objAttr.InnerXml.ToString)
                                End If
                            End If
                            If 0 = String.Compare(objAttr.Name, "height") Then
                                If IsNumeric(objAttr.InnerXml.ToString) Then
                                    intChartHeight = CInt(objAttr.InnerXml.ToString)
                                End If
                            End If
                            If 0 = String.Compare(objAttr.Name, "perimeter") Then
                                If IsNumeric(objAttr.InnerXml.ToString) Then
                                    intPiePerimeter = CInt(objAttr.InnerXml.ToString)
                                End If
                            End If
                            If 0 = String.Compare(objAttr.Name, "type") Then
                                strChartType = objAttr.InnerXml.ToString
                                ' Both comparisons run, and any type other than BAR or PIE (in any
                                ' case) becomes "BAR"; "pie" is kept as written.
                                If strChartType.ToUpper <> "BAR" And strChartType.ToUpper <> "PIE" Then 'Set default chart type
                                    strChartType = "BAR"
                                End If
                            End If

                        Next
                    End If
                Next

                Dim dataResults As New DataSet
                dataResults.Clear()
                Dim objDatabase As New SqlDatabase(strConnect)
                Try
                    ' A plain Query gets its [QPARAMn] values from the current parameters row,
                    ' then runs as a text command.
                    If blnAggregateQuery = False Then
                        strReportItemSQL = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, intCurrentParameter - 1, strReportItemSQL)

                        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strReportItemSQL)
                    Else
                        ' Each aggregate query runs in order with the same parameter substitution.
                        ' dataResults is overwritten each time, so only the last query's result
                        ' set reaches the table below.
                        For intQueryCounter = 0 To arrAggregateQueries.Count - 1
                            strReportItemSQL = CStr(arrAggregateQueries.Item(intQueryCounter))

                            strReportItemSQL = ReplaceQueryParameters(blnAvailableParametersQuery, objQueryParameters, intCurrentParameter - 1, strReportItemSQL)

                            dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strReportItemSQL)

                        Next
                    End If
                Catch exc As Exception
                    ' Any query exception ends the report with False; output from earlier Report
                    ' elements stays.
                    Custom_Query = False
                    Exit Function
                End Try

                Dim itemLabel As New System.Web.UI.WebControls.Label

                ' The per-element title is written without encoding, like the report title.
                itemLabel.Text = "<br><br>" & strItemTitle & "<br><br>"
                itemLabel.Attributes.Add("class", "bold1")

                If blnPrint = False Then 'Screen
                    plcReport1.Controls.Add(itemLabel)
                Else
                    plcReport2.Controls.Add(itemLabel)
                End If

                Dim objHTMLTable As New System.Web.UI.HtmlControls.HtmlTable

                intSubCounter = dataResults.Tables(0).Columns.Count
                intSaCounter = dataResults.Tables(0).Rows.Count

                'write html table

                Dim strID As String = intCurrentParameter.ToString & "_" & intMainCounter.ToString

                ' intSaCounter is passed ByRef and grows by one when a totals row is appended. For
                ' example, 5 data rows plus totals hand 6 to SetColumns as the last row index, so
                ' column formatting reaches the totals row too.
                objHTMLTable = Add_Report_Table(dataResults, intSaCounter, intSubCounter, strID, blnTotalsRow, blnCustomColumns, objColumnNodes, intXCol, intYCol, intChartWidth, intChartHeight, intPiePerimeter)
                ' SetColumns edits cells by row and column index, so it must run after the table
                ' is fully built.
                SetColumns(intSaCounter, blnCustomColumns, objColumnNodes, objHTMLTable)

                If blnPrint = False Then 'Screen
                    plcReport1.Controls.Add(objHTMLTable)
                Else
                    plcReport2.Controls.Add(objHTMLTable)
                End If


                dataResults = Nothing

                If blnChartData = True Then
                    Dim i As Integer = 0
                    Dim strUrl As String = ""
                    Dim strXDataString As String = ""
                    Dim strYDataString As String = ""
                    Dim intChartCounter As Integer

                    ' The chart takes at most the first 29 x and y values collected from this
                    ' element's table.
                    i = arrChartXData.Count
                    If i > 29 Then
                        i = 29
                    End If

                    For intChartCounter = 0 To i - 1
                        ' Values are joined with "|" and no trailing separator; for example, three
                        ' values a, b, c become "a|b|c".
                        If intChartCounter <> i - 1 Then
                            strXDataString = strXDataString & CStr(arrChartXData(intChartCounter)) & "|"
                            strYDataString = strYDataString & CStr(arrChartYData(intChartCounter)) & "|"
                        Else
                            strXDataString = strXDataString & CStr(arrChartXData(intChartCounter))
                            strYDataString = strYDataString & CStr(arrChartYData(intChartCounter))
                        End If
                    Next

                    Dim objImage As New System.Web.UI.HtmlControls.HtmlImage

                    objImage.Src = strUrl
                    objImage.Attributes.Add("style", "border-width:0px;")
                    objImage.Visible = True

                    If blnPrint = False Then 'Screen
                        plcReport1.Controls.Add(objImage)
                    Else
                        plcReport2.Controls.Add(objImage)
                    End If
                End If

                intMainCounter += 1
            Next
        Next

        ' Footer InnerXml is added as a Literal, so any HTML in it reaches the page unchanged.
        If strReportFooter <> "" Then
            Dim objTable As New System.Web.UI.WebControls.Literal
            objTable.Text = strReportFooter
            If blnPrint = False Then 'Screen
                plcReport1.Controls.Add(objTable)
            Else
                plcReport2.Controls.Add(objTable)
            End If
        End If

        objQueryParameters.Dispose()
        objQueryParameters = Nothing

    End Function

    ''' <summary>
    ''' Builds the result table for one query. The table has a header row of column names and one
    ''' row per data row with alternating shading and a cmdSelect click handler. Cell text is
    ''' HTML-encoded. When blnTotalsRow is set, a totals row is added and the ByRef row count grows
    ''' by one. The xcol and ycol values are collected into the chart lists along the way.
    ''' </summary>
    Function Add_Report_Table(ByVal objResultsDataSet As DataSet, ByRef intNumRows As Integer, ByVal intNumColumns As Integer, ByVal id As String, ByVal blnTotalsRow As Boolean, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList, ByVal intXCol As Integer, ByVal intYCol As Integer, ByVal intChartWidth As Integer, ByVal intChartHeight As Integer, ByVal intPiePerimeter As Integer) As HtmlControls.HtmlTable
        Dim objHTMLTable As New HtmlControls.HtmlTable
        Dim blnGotResults As Boolean = True
        Dim objHTMLTableRow As HtmlControls.HtmlTableRow
        Dim objHTMLTableCell As HtmlControls.HtmlTableCell
        Dim strCellValue As String
        Dim intCounter, intLoopRow As Integer
        Dim dblTotal As Double

        ' Chart lists and row counter start empty for every table, so a chart reflects only this
        ' table.
        intNumData = 0


        arrChartXData.Clear()
        arrChartYData.Clear()
        If blnGotResults = True Then
            objHTMLTable.ID = "tblResults_" & id
            objHTMLTable.Border = 1
            objHTMLTable.CellSpacing = 0
            objHTMLTable.CellPadding = 2
            objHTMLTable.Width = "100%"
            objHTMLTable.Attributes.Add("style", "background-color:White;width:100%;border-collapse:collapse;")

            'Create a table header
            objHTMLTableRow = New HtmlControls.HtmlTableRow
            ' The header row uses result column names as InnerHtml without encoding.
            objHTMLTableRow.BgColor = "#cccccc"
            objHTMLTableRow.BorderColor = "#cccccc"
            objHTMLTableRow.Attributes.Add("class", "style1")

            For intCounter = 1 To intNumColumns
                objHTMLTableCell = New HtmlControls.HtmlTableCell
                objHTMLTableCell.Align = "left"
                objHTMLTableCell.VAlign = "top"
                objHTMLTableCell.InnerHtml = objResultsDataSet.Tables(0).Columns(intCounter - 1).ColumnName
                objHTMLTableRow.Cells.Add(objHTMLTableCell)
            Next
            objHTMLTable.Rows.Add(objHTMLTableRow)
        End If

        'Create table rows
        For intLoopRow = 1 To intNumRows
            ' intLoopRow is 1-based and data access uses intLoopRow - 1. Odd rows (1st, 3rd) are
            ' shaded #eeeeee and even rows are white.
            intNumData += 1

            objHTMLTableRow = New HtmlControls.HtmlTableRow
            objHTMLTableRow.Attributes.Add("onclick", "cmdSelect(this);")
            If intLoopRow Mod 2 <> 0 Then
                objHTMLTableRow.BgColor = "#eeeeee"
                objHTMLTableRow.BorderColor = "#cccccc"
            Else
                objHTMLTableRow.BgColor = "#ffffff"
                objHTMLTableRow.BorderColor = "#cccccc"
            End If
            objHTMLTableRow.Attributes.Add("class", "style1")
            For intCounter = 1 To intNumColumns
                objHTMLTableCell = New HtmlControls.HtmlTableCell

                objHTMLTableCell.Align = "left"
                objHTMLTableCell.VAlign = "top"
                strCellValue = ""
                ' DBNull leaves the cell empty and records "" for the chart. Other values are
                ' converted with CStr and HTML-encoded, so a value "<b>" is displayed literally.
                If Not IsDBNull(objResultsDataSet.Tables(0).Rows(intLoopRow - 1).Item(intCounter - 1)) Then
                    strCellValue = CStr(objResultsDataSet.Tables(0).Rows(intLoopRow - 1).Item(intCounter - 1))
                    objHTMLTableCell.InnerHtml = HttpUtility.HtmlEncode(strCellValue)
                End If

                objHTMLTableRow.Cells.Add(objHTMLTableCell)

                ' xcol and ycol count columns from 1; for example, xcol="2" collects the second
                ' column. AndAlso skips the comparison entirely when the setting is -1.
                If intXCol <> -1 AndAlso intCounter = intXCol Then
                    arrChartXData.Add(strCellValue)
                End If
                If intYCol <> -1 AndAlso intCounter = intYCol Then
                    arrChartYData.Add(strCellValue)
                End If
            Next
            objHTMLTable.Rows.Add(objHTMLTableRow)
        Next

        If blnTotalsRow = True Then
            ' Reapplies the same table attributes already set for the header; the values are
            ' identical.
            objHTMLTable.ID = "tblResults_" & id
            objHTMLTable.Border = 1
            objHTMLTable.CellSpacing = 0
            objHTMLTable.CellPadding = 2
            objHTMLTable.Width = "100%"
            objHTMLTable.Attributes.Add("style", "background-color:White;width:100%;border-collapse:collapse;")

            'Create a totals row
            objHTMLTableRow = New HtmlControls.HtmlTableRow
            objHTMLTableRow.BgColor = "#cccccc"
            objHTMLTableRow.BorderColor = "#cccccc"
            objHTMLTableRow.Attributes.Add("class", "style1")

            For intCounter = 1 To intNumColumns
                objHTMLTableCell = New HtmlControls.HtmlTableCell
                objHTMLTableCell.Align = "left"
                objHTMLTableCell.VAlign = "top"

                ' Sums only values IsNumeric accepts in this column. For example, 10, "n/a" and
                ' 2.5 total 12.5, and nulls are skipped.
                dblTotal = 0
                For intLoopRow = 1 To intNumRows
                    If IsNumeric(objResultsDataSet.Tables(0).Rows(intLoopRow - 1).Item(intCounter - 1)) = True Then
                        dblTotal += CDbl(objResultsDataSet.Tables(0).Rows(intLoopRow - 1).Item(intCounter - 1))
                    End If

                Next

                ' A total is shown only where a Columns child declares total="true" for this
                ' 1-based column id. Without Columns, every totals cell stays empty.
                If DisplayColumnTotal(intCounter, blnCustomColumns, ColumnsNodes) = True Then
                    objHTMLTableCell.InnerHtml = dblTotal.ToString
                Else
                    objHTMLTableCell.InnerHtml = ""
                End If

                objHTMLTableRow.Cells.Add(objHTMLTableCell)
            Next
            objHTMLTable.Rows.Add(objHTMLTableRow)
            ' The ByRef count now includes the totals row, which SetColumns relies on to reach it.
            intNumRows = intNumRows + 1
        End If

        Return objHTMLTable
    End Function

    ''' <summary>
    ''' Scans the Columns children for one whose id equals the column and whose total attribute is
    ''' "true". intNodeID holds the last id read, so id must come before total within the same
    ''' element. For example, &lt;Column id="3" total="true"/&gt; shows the total for column 3.
    ''' </summary>
    Function DisplayColumnTotal(ByVal intColumn As Integer, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList) As Boolean
        Dim blnDisplayTotal As Boolean = False
        Dim ColumnNode As XmlNode
        Dim intNodeID As Integer
        Dim nodeAttribute As XmlAttribute
        Dim objAttributeColl As XmlAttributeCollection

        If blnCustomColumns = True Then
            For Each ColumnNode In ColumnsNodes
                objAttributeColl = ColumnNode.Attributes
                For Each nodeAttribute In objAttributeColl
                    If 0 = String.Compare(nodeAttribute.Name, "id") Then
                        If IsNumeric(nodeAttribute.InnerXml.ToString) Then
                            intNodeID = CInt(nodeAttribute.InnerXml.ToString)
                        End If
                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "total") Then
                        If nodeAttribute.InnerXml.ToUpper() = "TRUE" Then
                            If intNodeID = intColumn Then
                                blnDisplayTotal = True
                            End If
                        End If
                    End If
                Next
            Next
        End If
        Return blnDisplayTotal
    End Function

    ''' <summary>
    ''' Maps 0, 1, 2 and so on to the InnerText of each non-empty child, so Custom_Query can index
    ''' the queries by integer. Empty children leave no gap; for example, children "A", "" and "B"
    ''' give 0 to A and 1 to B.
    ''' </summary>
    Function Get_AggregateQueries(ByVal AggregateQueryNodes As XmlNodeList) As Hashtable
        Dim hshQueryList As New Hashtable
        Dim AggregateQueryNode As XmlNode
        Dim intCurrentQuery As Integer

        hshQueryList.Clear()
        intCurrentQuery = 0
        For Each AggregateQueryNode In AggregateQueryNodes
            If AggregateQueryNode.InnerText <> "" Then
                hshQueryList.Add(intCurrentQuery, AggregateQueryNode.InnerText)
                intCurrentQuery += 1
            End If
        Next

        Return hshQueryList
    End Function

    ''' <summary>
    ''' Applies the nth Columns child to the nth table column, counting from 0 and advancing once
    ''' per child. The child's text replaces the header text. visible, width and align apply to rows
    ''' 0 to intNumRows. prefix, suffix and href apply to rows 1 to intNumRows, including a totals
    ''' row. More Columns children than result columns make the Cells index throw, and this call
    ''' sits outside Custom_Query's Try.
    ''' </summary>
    Sub SetColumns(ByVal intNumRows As Integer, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList, ByRef objCustomHTMLTable As HtmlControls.HtmlTable)
        Dim intCurrentColumn As Integer = 0
        Dim intCurrentRow As Integer
        Dim ColumnNode As XmlNode
        Dim nodeAttribute As XmlAttribute
        Dim objAttributeColl As XmlAttributeCollection

        If blnCustomColumns = True Then
            For Each ColumnNode In ColumnsNodes

                If ColumnNode.InnerText <> "" Then
                    ' Assigning InnerText encodes the text, so a header label shows exactly as
                    ' written in the XML.
                    objCustomHTMLTable.Rows(0).Cells(intCurrentColumn).InnerText = ColumnNode.InnerText
                End If

                objAttributeColl = ColumnNode.Attributes
                For Each nodeAttribute In objAttributeColl
                    If 0 = String.Compare(nodeAttribute.Name, "id") Then

                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "visible") Then
                        ' Cells set to Visible = False are not rendered, which removes the whole
                        ' column including header and totals.
                        If nodeAttribute.InnerXml.ToUpper() = "FALSE" Then
                            For intCurrentRow = 0 To intNumRows
                                objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).Visible = False
                            Next
                        End If

                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "width") Then
                        If IsNumeric(nodeAttribute.InnerXml) Then
                            For intCurrentRow = 0 To intNumRows
                                objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).Width = nodeAttribute.InnerXml.ToString
                            Next
                        End If

                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "align") Then
                        ' The value is compared in upper case but assigned as written.
                        If nodeAttribute.InnerXml.ToUpper() = "LEFT" Or nodeAttribute.InnerXml.ToUpper() = "RIGHT" Or nodeAttribute.InnerXml.ToUpper() = "CENTER" Then
                            For intCurrentRow = 0 To intNumRows
                                objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).Align = nodeAttribute.InnerXml.ToString
                            Next
                        End If

                    End If
                    ' Attribute InnerXml keeps entities escaped, so prefix text enters the HTML as
                    ' written. Attributes apply in document order: for example, prefix="$" then
                    ' href wraps "$12" in the link, while href then prefix puts "$" outside it.
                    If 0 = String.Compare(nodeAttribute.Name, "prefix") Then
                        If nodeAttribute.InnerXml.ToUpper() <> "" Then
                            If intNumRows > 0 Then
                                For intCurrentRow = 1 To intNumRows
                                    objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml = nodeAttribute.InnerXml.ToString & objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml
                                Next
                            End If

                        End If
                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "suffix") Then
                        If nodeAttribute.InnerXml.ToUpper() <> "" Then
                            If intNumRows > 0 Then
                                For intCurrentRow = 1 To intNumRows
                                    objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml = objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml & nodeAttribute.InnerXml.ToString
                                Next
                            End If

                        End If
                    End If
                    If 0 = String.Compare(nodeAttribute.Name, "href") Then
                        If nodeAttribute.InnerXml.ToUpper() <> "" Then
                            If intNumRows > 0 Then
                                For intCurrentRow = 1 To intNumRows
                                    ' Every row of the column links to the same href value,
                                    ' wrapping whatever the cell holds at that point.
                                    objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml = "<a href=""" & nodeAttribute.InnerXml.ToString & """>" & objCustomHTMLTable.Rows(intCurrentRow).Cells(intCurrentColumn).InnerHtml & "</a>"
                                Next
                            End If
                        End If
                    End If
                Next
                intCurrentColumn += 1
            Next

        End If

    End Sub

    ''' <summary>
    ''' Loads primary categories into lstParam1, whose posted value feeds [PARAM1]. The All entry
    ''' with value "0" is inserted after DataBind, because binding replaces the list items and would
    ''' remove it.
    ''' </summary>
    Sub Set_PrimaryCategory(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select PrimaryCategory, PrimaryCategoryID From tbl_VCRMContactPrimaryCategory Order By PrimaryCategory "

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam1.DataSource = dataResults.Tables(0).DefaultView
        lstParam1.DataValueField = "PrimaryCategoryID"
        lstParam1.DataTextField = "PrimaryCategory"
        lstParam1.DataBind()

        lstParam1.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam1.Items.IndexOf(lstParam1.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> 0 Then
                lstParam1.SelectedIndex = intLoopIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads secondary categories into lstParam2, feeding [PARAM2]; All is inserted after binding
    ''' with value "0".
    ''' </summary>
    Sub Set_SecondaryCategory(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select SecondaryCategory, SecondaryCategoryID From tbl_VCRMContactSecondaryCategory Order By SecondaryCategory "

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam2.DataSource = dataResults.Tables(0).DefaultView
        lstParam2.DataValueField = "SecondaryCategoryID"
        lstParam2.DataTextField = "SecondaryCategory"
        lstParam2.DataBind()

        lstParam2.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam2.Items.IndexOf(lstParam2.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> 0 Then
                lstParam2.SelectedIndex = intLoopIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads organizations into lstParam3, feeding [PARAM3]. All carries the empty GUID string to
    ''' match the OrganizationID values.
    ''' </summary>
    Sub Set_Organizations(ByVal strListValue As String)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select Name1, OrganizationID From tbl_VCRMOrganization Order By Name1"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam3.DataSource = dataResults.Tables(0).DefaultView
        lstParam3.DataValueField = "OrganizationID"
        lstParam3.DataTextField = "Name1"
        lstParam3.DataBind()

        lstParam3.Items.Insert(0, New ListItem("All", System.Guid.Empty.ToString))

        If strListValue <> "" Then
            intLoopIndex = lstParam3.Items.IndexOf(lstParam3.Items.FindByValue(strListValue))
            If intLoopIndex <> 0 Then
                lstParam3.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads functions into lstParam10 with an empty-GUID All entry.
    ''' </summary>
    Sub Set_Functions(ByVal strListValue As String)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select FunctionName, FunctionID From tbl_VCRMFunction Order By FunctionName"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam10.DataSource = dataResults.Tables(0).DefaultView
        lstParam10.DataValueField = "FunctionID"
        lstParam10.DataTextField = "FunctionName"
        lstParam10.DataBind()

        lstParam10.Items.Insert(0, New ListItem("All", System.Guid.Empty.ToString))

        If strListValue <> "" Then
            intLoopIndex = lstParam10.Items.IndexOf(lstParam10.Items.FindByValue(strListValue))
            If intLoopIndex <> -1 Then
                lstParam10.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads organization types into lstParam5, feeding [PARAM5]; All has value "0".
    ''' </summary>
    Sub Set_OrganizationType(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select OrganizationType, OrganizationTypeID From tbl_VCRMOrganizationType Order By OrganizationType"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam5.DataSource = dataResults.Tables(0).DefaultView
        lstParam5.DataValueField = "OrganizationTypeID"
        lstParam5.DataTextField = "OrganizationType"
        lstParam5.DataBind()

        lstParam5.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam5.Items.IndexOf(lstParam5.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam5.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads venues into lstParam11 with an empty-GUID All entry.
    ''' </summary>
    Sub Set_Venues(ByVal strListValue As String)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select VenueName1, VenueID From tbl_VCRMVenue Order By VenueName1"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam11.DataSource = dataResults.Tables(0).DefaultView
        lstParam11.DataValueField = "VenueID"
        lstParam11.DataTextField = "VenueName1"
        lstParam11.DataBind()

        lstParam11.Items.Insert(0, New ListItem("All", System.Guid.Empty.ToString))

        If strListValue <> "" Then
            intLoopIndex = lstParam11.Items.IndexOf(lstParam11.Items.FindByValue(strListValue))
            If intLoopIndex <> -1 Then
                lstParam11.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads contact types into lstParam7, feeding [PARAM7]; All has value "0".
    ''' </summary>
    Sub Set_ContactType(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select ContactType, ContactTypeID From tbl_VCRMContactType Order By ContactType"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam7.DataSource = dataResults.Tables(0).DefaultView
        lstParam7.DataValueField = "ContactTypeID"
        lstParam7.DataTextField = "ContactType"
        lstParam7.DataBind()

        lstParam7.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam7.Items.IndexOf(lstParam7.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam7.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub


    ''' <summary>
    ''' Loads users into lstParam4, feeding [PARAM4]. The display text is built in SQL from
    ''' FirstName, a space and LastName, so "First" and "Last" show as "First Last".
    ''' </summary>
    Sub Set_AccountManagers(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select FirstName + ' ' + LastName As Fullname, UserID From tbl_Users Order By FirstName, LastName"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam4.DataSource = dataResults.Tables(0).DefaultView
        lstParam4.DataValueField = "UserID"
        lstParam4.DataTextField = "Fullname"
        lstParam4.DataBind()

        lstParam4.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam4.Items.IndexOf(lstParam4.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam4.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads industries into lstParam8, feeding [PARAM8]; All has value "0".
    ''' </summary>
    Sub Set_Industry(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select Industry, IndustryID From tbl_VCRMIndustry Order By Industry"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam8.DataSource = dataResults.Tables(0).DefaultView
        lstParam8.DataValueField = "IndustryID"
        lstParam8.DataTextField = "Industry"
        lstParam8.DataBind()

        lstParam8.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam8.Items.IndexOf(lstParam8.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam8.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads ratings into lstParam9, feeding [PARAM9]; All has value "0".
    ''' </summary>
    Sub Set_Rating(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select Rating, RatingID From tbl_VCRMRating Order By Rating"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam9.DataSource = dataResults.Tables(0).DefaultView
        lstParam9.DataValueField = "RatingID"
        lstParam9.DataTextField = "Rating"
        lstParam9.DataBind()

        lstParam9.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam9.Items.IndexOf(lstParam9.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam9.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads lead sources into lstParam6, feeding [PARAM6]; All has value "0".
    ''' </summary>
    Sub Set_LeadSource(ByVal intListValue As Integer)
        Dim intLoopIndex As Integer
        Dim dataResults As DataSet

        strSQL = "Select LeadSource, LeadSourceID From tbl_VCRMLeadSource Order By LeadSource"

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstParam6.DataSource = dataResults.Tables(0).DefaultView
        lstParam6.DataValueField = "LeadSourceID"
        lstParam6.DataTextField = "LeadSource"
        lstParam6.DataBind()

        lstParam6.Items.Insert(0, New ListItem("All", "0"))

        If intListValue <> 0 Then
            intLoopIndex = lstParam6.Items.IndexOf(lstParam6.Items.FindByValue(intListValue.ToString))
            If intLoopIndex <> -1 Then
                lstParam6.SelectedIndex = intLoopIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the text contains any listed keyword as a whole word, ignoring case;
    ''' callers treat True as a rejected report. The \b boundaries mean "UPDATED" and "Update_Date"
    ''' do not match, since a word character follows. Keywords inside string literals do match, so
    ''' WHERE Note = 'delete me' is rejected.
    ''' </summary>
    Function QueryCheck(ByVal strQuery As String) As Boolean
        Dim blnNotPermittedKeyword As Boolean = False

        If System.Text.RegularExpressions.Regex.IsMatch(strQuery, "\bDELETE\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            blnNotPermittedKeyword = True
        End If
        If System.Text.RegularExpressions.Regex.IsMatch(strQuery, "\bUPDATE\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            blnNotPermittedKeyword = True
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(strQuery, "\bINSERT\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            blnNotPermittedKeyword = True
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(strQuery, "\bAPPEND\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            blnNotPermittedKeyword = True
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(strQuery, "\b(DROP|EXEC|EXECUTE|TRUNCATE|ALTER)\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            blnNotPermittedKeyword = True
        End If

        Return blnNotPermittedKeyword
    End Function

    ''' <summary>
    ''' Mode 1 sets the screen body: client start-up and resize handlers, zero margins, no
    ''' scrolling. Mode 2 clears every body attribute, including those handlers, and sets 10-pixel
    ''' margins for printing.
    ''' </summary>
    Sub SetBody(ByVal intMode As Integer)

        Select Case intMode
            Case 1
                pgBody.Attributes.Add("onload", "initReportService();cmdSetDefaultTab('1');disableControls(-1);loadXMLFromForm();cmdUpdateScreen();")
                pgBody.Attributes.Add("onresize", "cmdUpdateScreen();")
                pgBody.Attributes.Add("leftMargin", "0")
                pgBody.Attributes.Add("topMargin", "0")
                pgBody.Attributes.Add("scroll", "no")
            Case 2
                'For Printing
                pgBody.Attributes.Clear()
                pgBody.Attributes.Add("leftMargin", "10")
                pgBody.Attributes.Add("topMargin", "10")
        End Select
    End Sub

    ''' <summary>
    ''' Runs the parameters query text as given; Custom_Query calls it only after QueryCheck has
    ''' accepted that text.
    ''' </summary>
    Function GetQueryParameters(ByVal strParametersQuery As String) As DataSet
        Dim dataResults As New DataSet

        Dim objDatabase As New SqlDatabase(strConnect)
        dataResults = objDatabase.ExecuteDataSet(CommandType.Text, strParametersQuery)

        GetQueryParameters = dataResults
    End Function

    ''' <summary>
    ''' Replaces [QPARAMn] with column n-1 of row intQueryItem. For example, a row ("North", 7)
    ''' turns [QPARAM1] into North and [QPARAM2] into 7. Null columns leave their placeholder in
    ''' place, and when the flag is False the text comes back unchanged. intQueryItem must be below
    ''' the row count, which Custom_Query's pass loop ensures.
    ''' </summary>
    Function ReplaceQueryParameters(ByVal blnAvailableParametersQuery As Boolean, ByVal objQueryParameters As DataSet, ByVal intQueryItem As Integer, ByVal strSourceString As String) As String
        Dim intParameterCounter As Integer
        Dim strParameterName As String
        Dim strParameterValue As String

        ReplaceQueryParameters = strSourceString

        If blnAvailableParametersQuery = True Then
            For intParameterCounter = 0 To objQueryParameters.Tables(0).Columns.Count - 1
                If IsDBNull(objQueryParameters.Tables(0).Rows(intQueryItem).Item(intParameterCounter)) = False Then
                    strParameterName = "[QPARAM" & (intParameterCounter + 1).ToString & "]"
                    strParameterValue = CStr(objQueryParameters.Tables(0).Rows(intQueryItem).Item(intParameterCounter))
                    strSourceString = Replace(strSourceString, strParameterName, strParameterValue)
                End If
            Next
        End If

        Return strSourceString
    End Function

End Class
