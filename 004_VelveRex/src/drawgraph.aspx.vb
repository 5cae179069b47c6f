Option Compare Text
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Renders a pie chart as a GIF straight into the HTTP response, built from a comma-separated
''' "Values" query string. Page_Load splits that string into the shared strSplitQuery array and then
''' calls GenerateGraph. GenerateGraph reads each entry as a label before its first hyphen and an
''' integer angle after its last hyphen. Each entry becomes one slice, one colour swatch and one
''' percentage line in a key beside the pie.
''' </summary>
Public Class DrawGraph
    Inherits System.Web.UI.Page
    
    Dim strQueryString As String
    Dim strSplitQuery() As String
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strQueryString = Request.QueryString("Values")
        ' A missing parameter comes back as Nothing, which VB's "=" treats as equal to "", so no
        ' image is drawn then.
        If Not strQueryString = "" Then
            strSplitQuery = Split(strQueryString, ",")
            GenerateGraph()
        End If
    End Sub

    Sub GenerateGraph()
        Dim MyBrushes(20) As System.Drawing.Brush
        MyBrushes(0) = Brushes.Blue
        MyBrushes(1) = Brushes.Red
        MyBrushes(2) = Brushes.Lime
        MyBrushes(3) = Brushes.DeepPink
        MyBrushes(4) = Brushes.Yellow
        MyBrushes(5) = Brushes.SlateBlue
        MyBrushes(6) = Brushes.Firebrick
        MyBrushes(7) = Brushes.DarkSeaGreen
        MyBrushes(8) = Brushes.MistyRose
        MyBrushes(9) = Brushes.LightYellow
        MyBrushes(10) = Brushes.Aquamarine
        MyBrushes(11) = Brushes.DarkMagenta
        MyBrushes(12) = Brushes.SpringGreen
        MyBrushes(13) = Brushes.Purple
        MyBrushes(14) = Brushes.PeachPuff
        MyBrushes(15) = Brushes.RoyalBlue
        MyBrushes(16) = Brushes.Silver
        MyBrushes(17) = Brushes.LimeGreen
        MyBrushes(18) = Brushes.DarkSlateGray
        MyBrushes(19) = Brushes.Gold
        MyBrushes(20) = Brushes.CornflowerBlue


        Dim PieValue As Integer
        Dim StartAngle As String
        Dim PreviousAngle As String
        Dim ColourPointer As Integer
        Dim NextPieAngle As Integer
        Dim Label As String
        Dim objBmp As New System.Drawing.Bitmap(440, 220)
        ' Create a new graphic from the Bitmap
        Dim objGraphics As System.Drawing.Graphics = Graphics.FromImage(objBmp)

        ' Draw on the graphic
        objGraphics.FillRectangle(Brushes.White, 0, 0, 440, 220)

        Dim myFont As New Font("Tahoma", 10, FontStyle.Bold)
        ' Finally disposes the font, graphics and bitmap even when parsing throws; with no Catch,
        ' the exception still propagates.
        Try

        For PieValue = 0 To UBound(strSplitQuery)
            ' An entry without any hyphen gives Left a length of -1, which raises an exception.
            Label = Left(strSplitQuery(PieValue), InStr(strSplitQuery(PieValue), "-") - 1)
            If PieValue > 0 Then
                PreviousAngle = Right(strSplitQuery(PieValue - 1), Len(strSplitQuery(PieValue - 1)) - InStrRev(strSplitQuery(PieValue - 1), "-"))
                StartAngle = Right(strSplitQuery(PieValue), Len(strSplitQuery(PieValue)) - InStrRev(strSplitQuery(PieValue), "-"))
                ' A later slice starts at its own number and sweeps the previous number minus its
                ' own, e.g. "A-360,B-90": A sweeps 360 from 0, B starts at 90 and sweeps 270.
                NextPieAngle = CInt(PreviousAngle) - CInt(StartAngle)
                ColourPointer = CInt(StartAngle)
            Else
                ' The first slice always starts at 0 degrees and sweeps its own number.
                StartAngle = Right(strSplitQuery(PieValue), Len(strSplitQuery(PieValue)) - InStrRev(strSplitQuery(PieValue), "-"))
                NextPieAngle = CInt(StartAngle)
                ColourPointer = 0
            End If

            Dim KeyX As Integer = 220
            ' Key rows are 20 pixels apart from y=10, so the eleventh and later rows run past the
            ' 220-pixel bitmap height.
            Dim KeyY As Integer = 10 + (PieValue * 20)

            ' The pie fills the 200x200 square at (10,10); the key sits to its right from x=220.
            objGraphics.FillPie(MyBrushes(PieValue Mod (UBound(MyBrushes) + 1)), 10, 10, 200, 200, ColourPointer, NextPieAngle)
            objGraphics.FillRectangle(MyBrushes(PieValue Mod (UBound(MyBrushes) + 1)), KeyX, KeyY, 15, 15)
            ' The percentage is the sweep's share of 360, rounded by CInt: a sweep of 90 shows
            ' 25%.
            objGraphics.DrawString(Label & ": " & CInt(Math.Abs(NextPieAngle) / 360 * 100) & "%", myFont, System.Drawing.SystemBrushes.WindowText, New System.Drawing.PointF(KeyX + 20, KeyY))

        Next

        objGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        objBmp.Save(Response.OutputStream, ImageFormat.Gif)

        Finally
        myFont.Dispose()
        objGraphics.Dispose()
        objBmp.Dispose()
        End Try

    End Sub

End Class
