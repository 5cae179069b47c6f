''' <summary>
''' The name the jalleVan controls use for the CRM library's DateFormatTools. Declared in their own
''' namespace, it wins over Microsoft.VisualBasic.DateFormat there.
''' </summary>
Public Class DateFormat
    Inherits AlreRen.velveRex.Library.DateFormatTools
End Class
