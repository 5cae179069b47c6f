''' <summary>
''' Dates shown by Region: -1 and 1 month first, -2 and 2 day first; negative codes use a 24-hour
''' clock, the others a 12-hour clock with AM/PM. Any other code is shown as 1.
''' </summary>
Public Class DateFormatTools
    Private _intRegionID As Integer

    Public Property Region() As Integer
        Get
            Return _intRegionID
        End Get
        Set(ByVal Value As Integer)
            _intRegionID = Value
        End Set
    End Property

    Public Function DisplayFormat(ByVal datFormDate As Date) As String
        Select Case _intRegionID
            Case -1
                Return Format(datFormDate, "MM/dd/yyyy HH:mm:ss")
            Case -2
                Return Format(datFormDate, "dd/MM/yyyy HH:mm:ss")
            Case 2
                Return Format(datFormDate, "dd/MM/yyyy h:mm:ss tt")
            Case Else
                Return Format(datFormDate, "MM/dd/yyyy h:mm:ss tt")
        End Select
    End Function
End Class
