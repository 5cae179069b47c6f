Option Strict On
Option Explicit On


Partial Public Class VenueSelection
End Class
