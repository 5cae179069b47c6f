Imports AlreRen.velveRex.Library

''' <summary>
''' Shows a message chosen by the numeric "error" query value, along with a mail link to the system
''' administrator.
''' </summary>
Public Class License
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblSysMessage As System.Web.UI.WebControls.Label
    Protected WithEvents hlkAdminEmail As System.Web.UI.WebControls.HyperLink

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' A new settings object is created for each page instance. Only its SysAdminEmail is read
    ''' here.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iErrorNum As Integer
        Dim strSysMessage As String = ""
        Dim strAdminEmail As String = oVelveRexGlobalSettings.SysAdminEmail

        ' A missing or non-numeric value, or any number outside 0 to 3, leaves the message empty.
        ' A numeric value beyond the Integer range makes CInt throw. CInt rounds fractions to
        ' even, so "2.5" becomes 2.
        If IsNumeric(Request.QueryString("error")) Then

            iErrorNum = CInt(Request.QueryString("error"))

            Select Case iErrorNum

                Case Is = 0
                   strSysMessage = "Error connecting to database."
                Case Is = 1
                   strSysMessage = "Invalid License Key."
                Case Is = 2
                   strSysMessage = "You have exceeded the Maximum Number of Licensed Users."
                Case Is = 3
                   strSysMessage = "Demo Mode: You have exceeded the Maximum Number of Contacts."
            End Select

        End If

        lblSysMessage.text = strSysMessage
        ' When the administrator address is empty, the link is just "mailto:" with empty text.
        hlkAdminEmail.NavigateUrl = "mailto:" & strAdminEmail
        hlkAdminEmail.Text = strAdminEmail

        ' Runs data binding for the page and all its child controls after the labels are set.
        Page.DataBind()

    End Sub

End Class
