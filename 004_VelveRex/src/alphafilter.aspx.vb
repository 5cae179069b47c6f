#Region " Imports "
Imports System.Web.UI.HtmlControls

#End Region

''' <summary>
''' Builds a vertical column of filter buttons inside tblAlpha on the server. The column holds a
''' "123" button, one button for each letter A to Z, an "All" button, and then an empty filler row.
''' Each button calls the client function CmdFilter with its own argument: '123', the letter, or an
''' empty string for All. There is no IsPostBack check, so the column is rebuilt on every request,
''' as dynamically added controls must be.
''' </summary>
Public Class alphafilter
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Each button gets its own row holding a single cell, so the table ends up with 29 added rows:
    ''' 1 for "123", 26 for the letters, 1 for All and 1 filler row.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Dim LetterList(25) As String
        Dim i As Integer
        Dim cmdSubmit As HtmlInputButton

        'Assign alpha range.
        LetterList(0) = "A"
        LetterList(1) = "B"
        LetterList(2) = "C"
        LetterList(3) = "D"
        LetterList(4) = "E"
        LetterList(5) = "F"
        LetterList(6) = "G"
        LetterList(7) = "H"
        LetterList(8) = "I"
        LetterList(9) = "J"
        LetterList(10) = "K"
        LetterList(11) = "L"
        LetterList(12) = "M"
        LetterList(13) = "N"
        LetterList(14) = "O"
        LetterList(15) = "P"
        LetterList(16) = "Q"
        LetterList(17) = "R"
        LetterList(18) = "S"
        LetterList(19) = "T"
        LetterList(20) = "U"
        LetterList(21) = "V"
        LetterList(22) = "W"
        LetterList(23) = "X"
        LetterList(24) = "Y"
        LetterList(25) = "Z"

        ' The "123" button passes the literal '123' to CmdFilter, which sets it apart from the
        ' single-letter arguments.
        cmdSubmit = New HtmlInputButton
        cmdSubmit.Attributes("style") = "width:40px;"
        cmdSubmit.Attributes("onclick") = "CmdFilter('123');"
        cmdSubmit.Value = "123"
        tblAlpha.Rows.Add(New HtmlTableRow)
        ' Rows.Count - 1 addresses the row just added, and since each row has exactly one cell,
        ' Cells(0) is that cell.
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells.Add(New HtmlTableCell)
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Align = "center"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).VAlign = "middle"
        ' The 40-pixel cell width matches the 40px button width, so each button fills its cell.
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Width = "40"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).NoWrap = True
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Controls.Add(cmdSubmit)

        ' The loop bounds 0 to 25 match the 26 entries of LetterList. For example, i = 2 yields a
        ' button labelled "C" whose onclick is CmdFilter('C').
        For i = 0 To 25
            'We add the characters, one by one, inside their own element.
            cmdSubmit = New HtmlInputButton
            cmdSubmit.Attributes("style") = "width:40px;"
            cmdSubmit.Attributes("onclick") = "CmdFilter('" & LetterList(i) & "');"
            cmdSubmit.Value = LetterList(i)
            tblAlpha.Rows.Add(New HtmlTableRow)
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells.Add(New HtmlTableCell)
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Align = "center"
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).VAlign = "middle"
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Width = "40"
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).NoWrap = True
            tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Controls.Add(cmdSubmit)
        Next

        cmdSubmit = New HtmlInputButton
        cmdSubmit.Attributes("style") = "width:40px;"
        ' The empty-string argument is how the All button asks CmdFilter to clear the filter.
        cmdSubmit.Attributes("onclick") = "CmdFilter('');"
        cmdSubmit.Value = "All"
        tblAlpha.Rows.Add(New HtmlTableRow)
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells.Add(New HtmlTableCell)
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Align = "center"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).VAlign = "middle"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Width = "40"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).NoWrap = True
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Controls.Add(cmdSubmit)

        ' The filler row has no button, and its 100% height lets leftover table height go to this
        ' row rather than to the button rows above.
        tblAlpha.Rows.Add(New HtmlTableRow)
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells.Add(New HtmlTableCell)
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Align = "center"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).VAlign = "middle"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Width = "40"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).Height = "100%"
        tblAlpha.Rows(tblAlpha.Rows.Count - 1).Cells(0).NoWrap = True
    End Sub

End Class
