Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.CRMControls

''' <summary>
''' Page for choosing which lookup table to maintain.
''' </summary>
Public Class TableEditMain
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Object and Variable Declarations "

    Private strSQL As String
    Private oSecurityCheck As New SecurityCheck
    Public oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so the settings object must stay declared above
    ''' this line.
    ''' </summary>
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString

#End Region

#Region " Page Load "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        '------------------------------------------------------------------------------
        'Pass Connect String to SecurityCheck Object - n/a in training mode

        oSecurityCheck.ConnectionString = oVelveRexGlobalSettings.ConnectionString

        Dim objUserDetails As Object = Nothing
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        ElseIf Not oSecurityCheck.IsAdministrator Then
            Response.Redirect("denied.aspx")
        End If

        '------------------------------------------------------------------------------


        If Me.Page.IsPostBack = False Then

            'DataBind: Evaluate all databinding expressions on the page and its controls. If you create a custom control that relies on data binding, you must override DataBind to evaluate binding expressions for the control. As a side effect, when the DataBind method is called on a page, the DataBinding event is raised for each control on the page. As a result, if you create a custom control that relies on data binding, you can write code for the DataBinding event instead of overriding DataBind.
            Me.Page.DataBind()

            'Set the VelveRex Template Form List
            Set_AvailableLists(Nothing)

            ' The client function cmdChangeTable is wired up only on first load.
            lstAvailableTables.Attributes.Add("onchange", "cmdChangeTable();")

        End If



    End Sub

#End Region

#Region " Master Table Functions "

    ''' <summary>
    ''' Fills the table list from tbl_VCRMSystemTables rows with Status = 1, sorted by name, and
    ''' selects intListVal if it is present. Always returns True.
    ''' </summary>
    Public Function Set_AvailableLists(ByVal intListVal As Integer) As Boolean
        Dim ds As New DataSet
        Dim sgbDatabase As New SQLDatabase(strConnect)
        Dim intIndex As Integer

        'Populate List of available lists to edit
        strSQL = "SELECT RecID, DisplayName " & _
            "FROM tbl_VCRMSystemTables WHERE Status = 1 " & _
            "ORDER BY DisplayName"
        'this id, where will find this table name
        ds = sgbDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        'this creates the bind, the datasource here is simply a dataset
        lstAvailableTables.DataSource = ds.Tables(0).DefaultView
        lstAvailableTables.DataValueField = "RecID"
        lstAvailableTables.DataTextField = "DisplayName"
        lstAvailableTables.DataBind()

        'Non Database insertion
        lstAvailableTables.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        ds.Dispose()
        ds = Nothing
        sgbDatabase = Nothing


        ' Nothing for an Integer is 0, so this tests for a non-zero value. Passing Nothing or 0
        ' leaves the placeholder item selected.
        If intListVal <> Nothing Then
            ' FindByValue returns Nothing for an unknown RecID, and IndexOf then gives -1, so the
            ' selection stays on the placeholder.
            intIndex = lstAvailableTables.Items.IndexOf(lstAvailableTables.Items.FindByValue(intListVal.ToString))
            If intIndex <> -1 Then
                lstAvailableTables.SelectedIndex = intIndex
            End If
        End If

        Return True

    End Function
#End Region

End Class
