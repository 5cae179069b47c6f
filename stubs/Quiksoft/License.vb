' Stands in for Quiksoft EasyMail: License.Key of the SMTP, POP3 and Parse parts (kept as given, no licensing).
Namespace Quiksoft.EasyMail.SMTP
    Public Class License
        Public Shared Property Key As String
    End Class
End Namespace

Namespace Quiksoft.EasyMail.POP3
    Public Class License
        Public Shared Property Key As String
    End Class
End Namespace

Namespace Quiksoft.EasyMail.Parse
    Public Class License
        Public Shared Property Key As String
    End Class
End Namespace
