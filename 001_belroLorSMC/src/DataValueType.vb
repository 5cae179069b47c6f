''' <summary>
''' One item of the settings editors' drop-down lists: DataValue is the value saved to
''' tbl_ApplicationSettings, the display text is what the list shows.
''' </summary>
Public Class DataValueType
    Private strDataValue As String
    Private strDisplayText As String

    Public Sub New(ByVal strValue As String, ByVal strText As String)
        strDataValue = strValue
        strDisplayText = strText
    End Sub

    Public ReadOnly Property DataValue() As String
        Get
            Return strDataValue
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return strDisplayText
    End Function
End Class
