''' <summary>
''' A select runat="server" that keeps the items the page's code put in it when it is data-bound without a data
''' source, as the pages expect (they fill their lists, then call Page.DataBind()): Mono's HtmlSelect empties its
''' items on every DataBind. web.config's tagMapping gives it to every HtmlSelect of the site.
''' </summary>
Public Class HtmlSelectKeepItems
    Inherits System.Web.UI.HtmlControls.HtmlSelect

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        Dim objItems As New ArrayList(Items)
        MyBase.OnDataBinding(e)
        If DataSource Is Nothing AndAlso DataSourceID = "" Then
            For Each objItem As ListItem In objItems
                Items.Add(objItem)
            Next
        End If
    End Sub
End Class
