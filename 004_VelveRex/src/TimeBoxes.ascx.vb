Option Compare Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
'''		Summary of TimeBoxes.
'''	</summary>
Public Class TimeBoxes
    Inherits System.Web.UI.UserControl

#Region " Private Member Variables "
    Private _Enabled As Boolean
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
#Region " Properties "
    Public Property Time() As DateTime
        Get
            Return BuildTime()
        End Get
        Set(ByVal Value As DateTime)
            SetFormTime(Value)
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enable(Value)
            _Enabled = Value
        End Set
    End Property

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
    End Sub

    Private Function BuildTime() As DateTime
        If txtHH.Text = "" Or txtMM.Text = "" Then
            Return Nothing
        Else
            Return CDate("1/1/1900 " & txtHH.Text & ":" & txtMM.Text & " " & dropAP.SelectedValue)
        End If
    End Function

    Public Function GetTimeString() As String
        Return txtHH.Text & ":" & txtMM.Text & " " & dropAP.SelectedValue
    End Function

    Public Sub SetFormTime(ByVal SetTime As DateTime)

        txtHH.Text = SetTime.ToString("hh")
        txtMM.Text = SetTime.ToString("mm")
        If Format(SetTime, "tt") = "PM" Then
            dropAP.SelectedIndex = 1
        Else
            dropAP.SelectedIndex = 0
        End If
    End Sub

    Private Sub Enable(ByVal State As Boolean)
        txtHH.Enabled = State
        txtMM.Enabled = State
        dropAP.Enabled = State
    End Sub

    Public Sub SetAP(ByVal AP As String)
        If AP = "PM" Then
            dropAP.SelectedValue = "PM"
        Else
            dropAP.SelectedValue = "AM"
        End If
    End Sub
End Class
