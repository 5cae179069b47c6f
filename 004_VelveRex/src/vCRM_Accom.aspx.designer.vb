Option Strict On
Option Explicit On


Partial Public Class vCRM_Accom
End Class
