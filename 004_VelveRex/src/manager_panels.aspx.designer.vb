Option Strict Off
Option Explicit On

Partial Public Class manager_panels

    '''<summary>
    '''rightFrame1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rightFrame1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rightFrame2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rightFrame2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
