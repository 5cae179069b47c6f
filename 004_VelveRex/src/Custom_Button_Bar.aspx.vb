Option Compare Text
Imports System.Xml
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library

Public Class Custom_Button_Bar
    Inherits System.Web.UI.Page

    Protected WithEvents pgBody As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents imgCB1 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB1 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB2 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB2 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB3 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB3 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB4 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB4 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB5 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB5 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB6 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB6 As System.Web.UI.WebControls.Literal
    Protected WithEvents imgCB7 As System.Web.UI.WebControls.Image
    Protected WithEvents ltCB7 As System.Web.UI.WebControls.Literal

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Protected WithEvents ltCBCommand1 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand2 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand3 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand4 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand5 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand6 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand7 As System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' GetButtonProperties fills this 1-based collection in document order, and Page_Load reads it
    ''' back by index to fill the numbered slots.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private oCollection As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Read from the settings when the page object is built; Page_Load passes it to cmdLoad in the
    ''' body's onload script.
    ''' </summary>
    Public intDefaultView As Integer = oVelveRexGlobalSettings.DefaultListView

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
        Dim intFileLoop As Integer
        Dim objXMLDoc As XmlDocument
        Dim objButton As CustomButton
        Dim imgCB As Image
        Dim ltCB As Literal
        Dim ltCBCommand As Literal

        Dim strRelativePhysicalPath As String
        Dim strConfigFile As String

        strRelativePhysicalPath = Request.PhysicalPath
        ' Keeps the path up to and including the last backslash, so the XML file is taken from the
        ' page's own folder. For example, C:\site\Custom_Button_Bar.aspx becomes
        ' C:\site\CustomButtonBar.xml.
        strConfigFile = Microsoft.VisualBasic.Left(strRelativePhysicalPath, InStrRev(strRelativePhysicalPath, "\")) & "CustomButtonBar.xml"

        objXMLDoc = New XmlDocument
        objButton = New CustomButton
        imgCB = New Image
        ltCB = New Literal
        ltCBCommand = New Literal

        ' Load throws if the file is missing or malformed; nothing here catches it, so the page
        ' request fails.
        objXMLDoc.Load(strConfigFile)

        ' Must run before the loop below, because it is what fills oCollection.
        GetButtons(objXMLDoc.ChildNodes, 0)

        ' All seven images are hidden first, so slots with no configured button keep no image; the
        ' loop only shows images for buttons it actually places.
        imgCB1.Visible = False
        imgCB2.Visible = False
        imgCB3.Visible = False
        imgCB4.Visible = False
        imgCB5.Visible = False
        imgCB6.Visible = False
        imgCB7.Visible = False

        ' Button n goes to the controls named imgCBn, ltCBn and ltCBCommandn. For example, the
        ' third button fills imgCB3, ltCB3 and ltCBCommand3.
        For intFileLoop = 1 To oCollection.Count
            objButton = CType(oCollection.Item(intFileLoop), CustomButton)
            imgCB = CType(FindControl("imgCB" & intFileLoop.ToString), Image)
            ltCB = CType(FindControl("ltCB" & intFileLoop.ToString), Literal)
            ltCBCommand = CType(FindControl("ltCBCommand" & intFileLoop.ToString), Literal)
            ' FindControl returns Nothing once there is no slot, as for an eighth button, so
            ' buttons beyond the last slot are dropped.
            If imgCB Is Nothing OrElse ltCB Is Nothing OrElse ltCBCommand Is Nothing Then Exit For

            ' A missing ImageURL element leaves the property Nothing, which VB treats as equal to
            ' "", so that also hides the image.
            If objButton.ImageURL = "" Then
                imgCB.Visible = False
            Else
                imgCB.Visible = True
                imgCB.ImageUrl = objButton.ImageURL
                imgCB.AlternateText = objButton.ImageMouseOver
            End If

            ltCB.Text = objButton.ButtonText

            ' If both the command and the URL are empty, the command literal keeps whatever text
            ' the markup gave it.
            If objButton.ButtonCommand <> "" Then
                ltCBCommand.Text = objButton.ButtonCommand
            ElseIf objButton.ButtonURL <> "" Then
                ' Builds a JavaScript call. For example, URL a.htm with target _blank and no
                ' features gives window.open('a.htm', '_blank').
                ltCBCommand.Text = "window.open('" & objButton.ButtonURL & "'"
                If objButton.ButtonTarget <> "" Then
                    ltCBCommand.Text = ltCBCommand.Text & ", '" & objButton.ButtonTarget & "'"
                End If
                If objButton.ButtonFeatures <> "" Then
                    ltCBCommand.Text = ltCBCommand.Text & ", '" & objButton.ButtonFeatures & "'"
                End If
                ltCBCommand.Text = ltCBCommand.Text & ")"
            End If
        Next

        ' Add runs before the append below, so a hidden bar gives "cmdToggle(); cmdLoad(n);" and
        ' cmdToggle runs first.
        If Not oVelveRexGlobalSettings.ShowCustomButtonBar Then
            pgBody.Attributes.Add("onload", "cmdToggle();")
        End If

        ' The &= works even when no onload was added, because Nothing concatenates as an empty
        ' string.
        pgBody.Attributes("onload") &= " cmdLoad(" & intDefaultView & ");"

        ' Evaluates any data-binding expressions in the page markup after all the values above are
        ' set.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Walks the tree depth first. A CustomButton element is handed to GetButtonProperties and not
    ''' searched further, while any other node with children is searched recursively, so buttons are
    ''' collected in document order.
    ''' </summary>
    Public Sub GetButtons(ByVal objNodeList As XmlNodeList, ByVal intLevel As Integer)
        Dim objNode As XmlNode

        For Each objNode In objNodeList
            If objNode.Name = "CustomButton" Then
                GetButtonProperties(objNode.ChildNodes)
            ElseIf objNode.HasChildNodes Then
                intLevel += 1
                GetButtons(objNode.ChildNodes, intLevel)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each call creates and appends exactly one button, even when no child is recognised, so every
    ''' CustomButton element uses up a slot.
    ''' </summary>
    Public Sub GetButtonProperties(ByVal objNodeList As XmlNodeList)
        Dim objNode As XmlNode
        Dim objButton As New CustomButton
        Dim strValue As String = ""
        Dim intNumLoop As Integer

        For Each objNode In objNodeList
            ' InnerXml keeps any markup and escaped entities as written; for example, &amp; stays
            ' &amp; and is not turned into &.
            strValue = objNode.InnerXml

            ' Replaces the placeholders [SysLabel1] through [SysLabelN] with the SysLabels entries
            ' keyed SysLabel1 through SysLabelN; for example, with a Count of 2, two placeholders
            ' are replaced.
            For intNumLoop = 1 To oVelveRexGlobalSettings.SysLabels.Count
                strValue = Replace(strValue, "[SysLabel" & intNumLoop & "]", oVelveRexGlobalSettings.SysLabels.Item("SysLabel" & intNumLoop))
            Next

            ' Option Compare Text makes these name checks case-insensitive. Children with other
            ' names are ignored, and if a name appears twice, the later value wins.
            If objNode.Name = "ButtonText" Then
                objButton.ButtonText = strValue
            End If
            If objNode.Name = "ImageURL" Then
                objButton.ImageURL = strValue
            End If
            If objNode.Name = "ImageMouseOver" Then
                objButton.ImageMouseOver = strValue
            End If
            If objNode.Name = "ButtonURL" Then
                objButton.ButtonURL = strValue
            End If
            If objNode.Name = "ButtonTarget" Then
                objButton.ButtonTarget = strValue
            End If
            If objNode.Name = "ButtonFeatures" Then
                objButton.ButtonFeatures = strValue
            End If
            If objNode.Name = "ButtonCommand" Then
                objButton.ButtonCommand = strValue
            End If
        Next

        oCollection.Add(objButton)
    End Sub

End Class
