Option Strict On
Option Explicit On


Partial Public Class ViewErrorReport
End Class
