Option Strict On
Option Explicit On



Partial Public Class user_list
    
    '''<summary>
    '''dgUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgUsers As Global.System.Web.UI.WebControls.DataGrid
End Class
