Option Explicit On
Option Strict On


Public Class SplashForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The splash content lives in SplashControl. Docking it to fill keeps it sized with the form.
    ''' </summary>
    Private Sub Splash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aControl As New SplashControl

        aControl.Dock = DockStyle.Fill
        aControl.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(aControl)
    End Sub
End Class
