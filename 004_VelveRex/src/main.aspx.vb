Option Compare Text
Option Explicit On

Imports System.Web
Imports System.Collections
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library
Imports AlreRen.ixvadorMenuDN2

''' <summary>
''' Main page that checks license limits on every request and verifies the session user on first
''' load. It then builds the menu control from XML. On postback it only handles a logout request
''' sent through the hidden field.
''' </summary>
Public Class main
    Inherits System.Web.UI.Page

    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings

    Public hshSystemLabels As New Hashtable
    Private strSQL As String
    ''' <summary>
    ''' Field initializers run in declaration order, so oVelveRexGlobalSettings must stay declared
    ''' before the fields that read from it.
    ''' </summary>
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Public blnEnableBelroLor As Boolean = oVelveRexGlobalSettings.EnableBelroLor
    Public strBelroLorURL As String = oVelveRexGlobalSettings.BelroLorURL
    Private intDefaultView As Integer = oVelveRexGlobalSettings.DefaultListView
    Public strApplicationName As String = oVelveRexGlobalSettings.AppTitle
    Public strBasePath As String = oVelveRexGlobalSettings.AppPath
    Public strViewingTitle As String
    ''' <summary>
    ''' This late-bound user object is only read after oSecurityCheck.RunCheck(oUserDetails) has
    ''' returned True.
    ''' </summary>
    Public oUserDetails As Object
    Public oSecurityCheck As New SecurityCheck()
    Private strRole As String = ""

    'Web Form Designer Generated Code

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim intThisUserID As Integer = 0
        Dim blnAuthorized As Boolean = False

        ' Each backslash is doubled, so C:\site\src becomes C:\\site\\src.
        strBasePath = Replace(Server.MapPath(""), "\", "\\")

        ' Mode "D" compares the contact count with MaxUsers (error=3), and any other mode compares
        ' the user count (error=2). A failed key check gives error=1.
        Try

            Dim oLicenseCheck As New ApplicationLicense

            oLicenseCheck.ConnectionString = strConnect

            If Not oLicenseCheck.CheckLicenseKey("") Then
                Response.Redirect("License.aspx?error=1")
            Else

                If oLicenseCheck.LicenseMode = "D" Then
                    If oLicenseCheck.Get_ContactsCount > oLicenseCheck.MaxUsers Then
                        Response.Redirect("License.aspx?error=3")
                    End If
                Else
                    If oLicenseCheck.Get_UserCount > oLicenseCheck.MaxUsers Then
                        Response.Redirect("License.aspx?error=2")
                    End If


                End If

            End If

        Catch oEnd As System.Threading.ThreadAbortException
        Catch oException As Exception
            ' This handles any other failure. The ThreadAbortException raised by the redirects
            ' above is caught first by the empty handler, so those redirects keep their own error
            ' codes.
            Response.Redirect("License.aspx?error=0")
        Finally

        End Try

        ' The labels must be loaded before BuildMenu, which substitutes them into the menu XML.
        hshSystemLabels = oVelveRexGlobalSettings.SysLabels

        ' Any DefaultListView other than 1 or 2 leaves strViewingTitle as Nothing.
        If intDefaultView = 1 Then
            strViewingTitle = "Organization"
        ElseIf intDefaultView = 2 Then
            strViewingTitle = "Contacts"
        End If

        If Not Page.IsPostBack Then

            ' oUserDetails members are read and blnAuthorized is set only when RunCheck passes.
            ' Otherwise the request is redirected to ntautologon.aspx before the menu is built.
            If oSecurityCheck.RunCheck(oUserDetails) Then

                ' In belroLor mode the literal shows the user's UserID from the belroLor database,
                ' or -1 when not found; otherwise it shows 0.
                If blnEnableBelroLor Then
                    '###########################################################

                    ' This code was added to display the UserID on screen

                    '###########################################################

                    ltrSRSUser.Text = Get_VSRS_UserID()

                    '###########################################################
                Else
                    '###########################################################

                    ' This code was added to display the UserID on screen

                    '###########################################################

                    ltrSRSUser.Text = 0

                    '###########################################################


                End If

                oSecurityCheck.UserID = CInt(oUserDetails.UserID)

                ' strRole stays empty for non-administrators and is handed to the menu control's
                ' role in BuildMenu.
                If oSecurityCheck.IsAdministrator Then
                    strRole = "Admin"
                End If

                blnAuthorized = True

            End If

            If Not blnAuthorized Then Response.Redirect("ntautologon.aspx")

            ' Build Menu
            BuildMenu()

            ' Force execution of any Binding commands
            Page.DataBind()

        Else

            ' Any numeric value in the hidden field triggers logout; only the value 2 also clears
            ' LoggedIn in the database.
            If IsNumeric(hdnLogout.Value) Then
                Logout()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the menu user control and gives it the role and the ID "VM1". Then it reads
    ''' menus\main_Menu.xml next to the requested page, optionally drops the belroLor item, fills
    ''' [SysLabelN] tokens and adds the control to plc1.
    ''' </summary>
    Public Sub BuildMenu()

        Dim oIxvadorMenu As Web.UI.UserControl
        Dim i As Integer
        Dim oXMLDoc As New System.Xml.XmlDocument
        Dim strMenuXML As String
        Dim strPath As String


        oIxvadorMenu = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")

        CType(oIxvadorMenu, ixvadorMenuControl).role = strRole


        oIxvadorMenu.ID = "VM1"


        strPath = Request.PhysicalPath

        ' InStrRev finds the last backslash, so for a request to ...\src\main.aspx the file read
        ' is ...\src\menus\main_Menu.xml.
        oXMLDoc.Load(Left(strPath, InStrRev(strPath, "\")) & "menus\main_Menu.xml")

        If blnEnableBelroLor = False Then

            '###########################################################

            ' This code was added to remove belroLor 

            '###########################################################

            RemoveMenuItemDynamically(oXMLDoc, "belroLor")

            '###########################################################

        End If


        strMenuXML = oXMLDoc.OuterXml

        ' Tokens are numbered 1 to the table's count, so with three labels only [SysLabel1] to
        ' [SysLabel3] are replaced.
        For i = 1 To hshSystemLabels.Count

            strMenuXML = Replace(strMenuXML, "[SysLabel" & CStr(i) & "]", hshSystemLabels("SysLabel" & CStr(i)))

        Next

        CType(oIxvadorMenu, ixvadorMenuControl).xmlDoc = strMenuXML
        oIxvadorMenu.Visible = True

        plc1.Controls.Add(oIxvadorMenu)
    End Sub

    ''' <summary>
    ''' Removes the first MenuItem element whose Text attribute equals MenuItem, along with the node
    ''' right after it. Under Option Compare Text, the "=" comparisons of attribute name and value
    ''' ignore case.
    ''' </summary>
    Public Sub RemoveMenuItemDynamically(ByRef oXMLDocument As System.Xml.XmlDocument, ByVal MenuItem As String)

        Dim oNode As System.Xml.XmlNode
        Dim oAttriburesColleciton As System.Xml.XmlAttributeCollection
        Dim oAttributeNode As System.Xml.XmlAttribute

        ' Get a list of nodes to be modified
        Dim oNodeList As System.Xml.XmlNodeList = oXMLDocument.GetElementsByTagName("MenuItem")

        ' GetElementsByTagName returns a live list, so the loop exits immediately after removing
        ' nodes rather than keep iterating a list it has just changed.
        For Each oNode In oNodeList

            oAttriburesColleciton = oNode.Attributes

            For Each oAttributeNode In oAttriburesColleciton

                If oAttributeNode.Name = "Text" Then

                    If oAttributeNode.InnerText = MenuItem Then

                        ' Remove node 
                        oNode.ParentNode.RemoveChild(oNode.NextSibling)
                        oNode.ParentNode.RemoveChild(oNode)

                        ' Exit out immedietly after node is removed, as we are bypassing an iterator parameter
                        Exit Sub

                    End If

                End If

            Next
        Next oNode


    End Sub

    ''' <summary>
    ''' With value 2 and a passing security check, LoggedIn is set to 0 for the user. In every case
    ''' the session is abandoned and the browser is sent to logon1.aspx.
    ''' </summary>
    Public Sub Logout()

        Dim intRowsAffected As Integer

        Dim oSQLDatabase As SqlDatabase

        ' With AndAlso, RunCheck is evaluated only when the value is 2, so oUserDetails.UserID is
        ' read only after that check has passed.
        If CInt(hdnLogout.Value) = 2 AndAlso oSecurityCheck.RunCheck(oUserDetails) Then

            strSQL = "UPDATE tbl_Users SET LoggedIn = 0 WHERE UserID = @UserID"
            oSQLDatabase = New SqlDatabase(strConnect)
            Dim oCommand As System.Data.Common.DbCommand = oSQLDatabase.GetSqlStringCommand(strSQL)
            oSQLDatabase.AddInParameter(oCommand, "@UserID", DbType.Int32, CInt(oUserDetails.UserID))
            intRowsAffected = oSQLDatabase.ExecuteNonQuery(oCommand)
        End If

        Session.Abandon()

        Response.Redirect("logon1.aspx")

    End Sub

    ''' <summary>
    ''' Looks up the current username in the belroLor database and returns its UserID. The return
    ''' value starts at -1 and keeps it when no row matches.
    ''' </summary>
    Public Function Get_VSRS_UserID() As Integer

        Dim oDatareader As SqlClient.SqlDataReader
        Dim oSQLDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim strBelroLorDSN As String = oVelveRexGlobalSettings.BelroLorDSN

        Get_VSRS_UserID = -1

        strSQL = "Select UserID From tbl_Users WHERE Username = @Username"

        oSQLDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strBelroLorDSN)

        Dim oCommand As System.Data.Common.DbCommand = oSQLDatabase.GetSqlStringCommand(strSQL)
        oSQLDatabase.AddInParameter(oCommand, "@Username", DbType.String, CStr(oUserDetails.Username))

        oDatareader = oSQLDatabase.ExecuteReader(oCommand)

        ' Only the first matching row is read; any other rows for the same username are ignored.
        If oDatareader.Read Then
            Get_VSRS_UserID = oDatareader("UserID")
        End If

        oDatareader.Close()
        oDatareader = Nothing


    End Function

End Class
