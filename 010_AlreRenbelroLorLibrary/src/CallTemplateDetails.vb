''' <summary>
''' A call template (a tbl_CallTemplates row): the fields a call logged from it starts with, and
''' their names, as CallDetails holds them for a call.
''' </summary>
Public Class CallTemplateDetails
    Inherits CallDetails

    Private _intTemplateID As Integer

    Public Property TemplateID() As Integer
        Get
            Return _intTemplateID
        End Get
        Set(ByVal Value As Integer)
            _intTemplateID = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the template with TemplateID. False when there is none.
    ''' </summary>
    Public Function GetCallTemplateDetails() As Boolean
        Return LoadRecord("tbl_CallTemplates", "TemplateID", _intTemplateID, False)
    End Function
End Class
