Option Compare Text
Imports AlreRen.ixvadorMenuDN2


''' <summary>
''' Editing page that takes a field name and text from the posted form and shows a menu built from
''' an XML file beside the page.
''' </summary>
Public Class versaedit
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Public strDataField As String = ""
    Public strDataValue As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim strMenuBar As String = ""

        ' Blank or whitespace-only posted values leave strDataField empty, which selects the empty
        ' menu role below.
        If Trim(Request.Form("dfield")) <> "" Then
            strDataField = Trim(Request.Form("dfield"))
        End If

        If Trim(Request.Form("edittxt")) <> "" Then
            strDataValue = Trim(Request.Form("edittxt"))
        End If

        If Not Page.IsPostBack Then

        End If

        '         LOAD MENU USERCONTROL
        Dim ixvadorMenu1 As System.Web.UI.UserControl = CType(Me.LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx"), System.Web.UI.UserControl)

        'load this from the query string in the calling page
        If strDataField <> "" Then
            strMenuBar = "Special"
        Else
            strMenuBar = ""
        End If

        'Set the VelveRex Menu dynamically based on the Query String
        CType(ixvadorMenu1, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).Role = strMenuBar

        ' The control is loaded again on every request, so a fixed ID keeps its naming the same
        ' across postbacks.
        ixvadorMenu1.ID = "VM1"

        '===============================================================
        ' BUILD UP A DYNAMIC MENU FROM XML DOC
        ' SOURCE MENU FOR TABLE EDIT INTERFACE "ixvadorEdit_MainMenu.xml"
        ' LOAD USER MENU DYNAMICALLY
        '
        'EXAMPLE OF LIST ITEM TO COPY AND INSERT IN XML
        '<MenuItem Text="Custom1" NavigateUrl="/velveRex/Admin/TableEditMain.aspx" />

        'LOAD XML FROM CORRECT PATH
        Dim strPhysicalPath As String = Request.PhysicalPath

        Dim myXMLDocument As New System.Xml.XmlDocument
        ' Loads the XML file from the page's own folder. For example, C:\site\Admin\versaedit.aspx
        ' gives C:\site\Admin\ixvadorEdit_MainMenu.xml. A missing file makes Load throw.
        myXMLDocument.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\")) & "ixvadorEdit_MainMenu.xml")
        Dim myNodeList As System.Xml.XmlNodeList
        Dim myNode As System.Xml.XmlNode
        Dim myAttributeCollection As System.Xml.XmlAttributeCollection
        Dim myAttribute As System.Xml.XmlAttribute
        Dim blnFoundNode As Boolean = False
        Dim i As Integer

        ' Matches MenuItem elements at any depth, in document order.
        myNodeList = myXMLDocument.GetElementsByTagName("MenuItem")
        For Each myNode In myNodeList
            'Process the attributes ... i.e Text, navigateUrl
            myAttributeCollection = myNode.Attributes
            For Each myAttribute In myAttributeCollection
                'define what attributes you are searching for, example match: Custom1
                If myAttribute.Name = "Text" Then
                    If myAttribute.Value = "Custom1" Then
                        blnFoundNode = True
                    Else
                        blnFoundNode = False
                    End If
                End If
            Next

            ' this is where a new Text called alreRen 1
            If blnFoundNode = True Then
                Dim MyNodeParent As System.Xml.XmlNode = myNode.ParentNode

                Dim myMenuItem As System.Xml.XmlElement
                ' Each new element goes directly after Custom1, so they end up reversed: AlreRen
                ' 5 comes first and AlreRen 1 comes last.
                For i = 1 To 5
                    myMenuItem = myXMLDocument.CreateElement("MenuItem")
                    myMenuItem.SetAttribute("Text", "AlreRen " & i.ToString)
                    MyNodeParent.InsertAfter(myMenuItem, myNode)
                Next
                ' Stops at the first Custom1. The node list is live and would otherwise also walk
                ' the five added elements.
                Exit For
            End If

        Next

        '________________________________________________________________________________________________
        '
        ' Write the modified XML string back to the version
        '________________________________________________________________________________________________
        'Write the XML string back out the contro control
        CType(ixvadorMenu1, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = myXMLDocument.OuterXml
        ixvadorMenu1.Visible = True
        ' The control is added only after its Role and xmlDoc are set.
        plc1.Controls.Add(CType(ixvadorMenu1, System.Web.UI.Control))


        Page.DataBind()

    End Sub

End Class
