Option Strict On
Option Explicit On


Partial Public Class Warning
End Class
