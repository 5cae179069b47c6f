' Stands in for AlreRen.ixvadorMenuDN2.ixvadorMenuControl, the maker's separately licensed menu component: a user
' control that the CRM pages load through ~/Controls/ixvadorMenu/IxvadorMenuControl.ascx and give a menu as XML text
' (xmlDoc: <MenuItem Text=".." NavigateUrl=".."> elements, nested for sub-menus) and a Role. It renders the items as
' links in nested lists; an item with a Roles attribute (names separated by commas) shows only for those roles.
Imports System.Web
Imports System.Web.UI
Imports System.Xml

Namespace AlreRen.ixvadorMenuDN2
    Public Class ixvadorMenuControl
        Inherits UserControl

        Public Property xmlDoc As String = ""
        Public Property Role As String = ""

        Protected Overrides Sub Render(ByVal objWriter As HtmlTextWriter)
            If xmlDoc = "" Then Return
            Dim objDocument As New XmlDocument()
            objDocument.LoadXml(xmlDoc)
            objWriter.Write("<div id=""" & ClientID & """ class=""ixvadorMenu"">")
            RenderItems(objDocument.DocumentElement, objWriter)
            objWriter.Write("</div>")
        End Sub

        Private Sub RenderItems(ByVal objParent As XmlNode, ByVal objWriter As HtmlTextWriter)
            objWriter.Write("<ul>")
            For Each objItem As XmlElement In objParent.SelectNodes("MenuItem")
                Dim strRoles As String = objItem.GetAttribute("Roles")
                If strRoles <> "" AndAlso Array.IndexOf(strRoles.Split(","c), Role) < 0 Then Continue For
                Dim strText As String = HttpUtility.HtmlEncode(objItem.GetAttribute("Text"))
                If objItem.HasAttribute("NavigateUrl") Then
                    objWriter.Write("<li><a href=""" & HttpUtility.HtmlAttributeEncode(objItem.GetAttribute("NavigateUrl")) & """>" & strText & "</a>")
                Else
                    objWriter.Write("<li><span>" & strText & "</span>")
                End If
                If objItem.SelectSingleNode("MenuItem") IsNot Nothing Then RenderItems(objItem, objWriter)
                objWriter.Write("</li>")
            Next
            objWriter.Write("</ul>")
        End Sub
    End Class
End Namespace
