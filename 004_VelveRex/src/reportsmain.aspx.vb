Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.CRMControls
Partial Class reportsmain
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.

#End Region

    ''' <summary>
    ''' Sets up the report frame and buttons on first load from the dmode query value.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intModeReports As Integer
        If Me.Page.IsPostBack = False Then

            'Users can only show and apply dynamic functions on this page
            btnApply.Visible = False

            ' A missing or non-numeric dmode leaves the mode at 0. A numeric value too large for
            ' Integer passes IsNumeric but makes CType throw.
            If IsNumeric(Request.QueryString("dmode")) = True Then
                intModeReports = CType(Request.QueryString("dmode"), Integer)

                'Limit page view to Dynamic Functions only
                If intModeReports = 1 Then

                    'User can now select a single report for use in a 
                    'dynanic function, so hide all sections except the
                    'report list and add/edit form.
                    cellButtons.Visible = False
                    ' With the button cell hidden, the frame cell spans both columns so the report
                    ' list fills the row.
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If
            ' The hidden field always gets a mode, 0 when no valid dmode was given, and the frame
            ' source uses the same value.
            txtDMode.Value = intModeReports.ToString
            'set reportframe source
            SysReportFrame.Attributes.Add("SRC", "report_list.aspx?dmode=" & intModeReports.ToString)
            'DataBind: Evaluate all databinding expressions on the page and its controls. If you create a custom control that relies on data binding, you must override DataBind to evaluate binding expressions for the control. As a side effect, when the DataBind method is called on a page, the DataBinding event is raised for each control on the page. As a result, if you create a custom control that relies on data binding, you can write code for the DataBinding event instead of overriding DataBind.
        End If
        ' This runs on postbacks too, because it sits outside the first-load block.
        Page.DataBind()

    End Sub

End Class
