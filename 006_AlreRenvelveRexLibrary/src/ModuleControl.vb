Namespace Global.velveRex
    ''' <summary>
    ''' Base of the jalleVan user controls (005) that the CRM pages (004) host. It lives here, and not in
    ''' either of them, so that both reach it without referring to each other. Each control declares its
    ''' own Region, ConnectionString and record IDs.
    ''' </summary>
    Public Class ModuleControl
        Inherits System.Web.UI.UserControl
    End Class
End Namespace
