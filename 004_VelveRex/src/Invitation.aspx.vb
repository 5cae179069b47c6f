Public Class Invitation
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnFunctionID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAddressID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSentDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkReplied As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents radAttending As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radNAttending As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents chkPresent As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtAttendingWith As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Public intParentTypeID As Integer

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If IsNumeric(Request.QueryString("TypeID")) Then
            intParentTypeID = CInt(Request.QueryString("TypeID"))
        Else
            Response.Redirect("Denied.aspx")
        End If

        Page.DataBind()

    End Sub

End Class
