Partial Public Class Console
    Inherits System.Windows.Forms.Form

End Class
