' Stands in for Quiksoft EasyMail POP3 and SSL (Quiksoft.EasyMail.POP3.POP3, AuthMode, Quiksoft.EasyMail.SSL.SSL), over MailKit's Pop3Client.
Imports System.IO
Imports MailKit.Net.Pop3
Imports MailKit.Security

Namespace Quiksoft.EasyMail.SSL
    Public Class SSL
        ' The object handed to POP3.Connect to ask for a TLS connection.
        Public Function GetInterface() As Object
            Return Me
        End Function
    End Class
End Namespace

Namespace Quiksoft.EasyMail.POP3
    Public Enum AuthMode
        Automatic = 0
    End Enum

    Public Class POP3
        Private objClient As Pop3Client

        ' Seconds; 0 keeps MailKit's default.
        Public Property TimeOut As Integer

        Public Sub Connect(ByVal strHost As String, ByVal intPort As Integer)
            Open(strHost, intPort, SecureSocketOptions.None)
        End Sub

        Public Sub Connect(ByVal strHost As String, ByVal intPort As Integer, ByVal objSSLInterface As Object)
            Open(strHost, intPort, If(objSSLInterface Is Nothing, SecureSocketOptions.None, SecureSocketOptions.SslOnConnect))
        End Sub

        Private Sub Open(ByVal strHost As String, ByVal intPort As Integer, ByVal intOptions As SecureSocketOptions)
            Disconnect()
            objClient = New Pop3Client()
            If TimeOut > 0 Then objClient.Timeout = TimeOut * 1000
            objClient.Connect(strHost, intPort, intOptions)
        End Sub

        Public Sub Login(ByVal strUser As String, ByVal strPassword As String, ByVal intMode As AuthMode)
            objClient.Authenticate(strUser, strPassword)
        End Sub

        Public Function GetMessageCount() As Integer
            Return objClient.Count
        End Function

        ' Message numbers are 1-based, as in the POP3 protocol.
        Public Function GetMessageID(ByVal intMessage As Integer) As String
            Return objClient.GetMessageUid(intMessage - 1)
        End Function

        Public Sub DownloadMessage(ByVal intMessage As Integer, ByVal objStream As Stream)
            Using objMessage As Stream = objClient.GetStream(intMessage - 1)
                objMessage.CopyTo(objStream)
            End Using
        End Sub

        Public Sub DeleteMessage(ByVal intMessage As Integer)
            objClient.DeleteMessage(intMessage - 1)
        End Sub

        ' QUIT commits the deletes.
        Public Sub Disconnect()
            If objClient Is Nothing Then Exit Sub
            If objClient.IsConnected Then objClient.Disconnect(True)
            objClient.Dispose()
            objClient = Nothing
        End Sub
    End Class
End Namespace
