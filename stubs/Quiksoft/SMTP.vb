' Stands in for Quiksoft EasyMail SMTP (EmailMessage, Recipient, body parts, attachments and the SMTP sender), over MimeKit and MailKit's SmtpClient.
Imports System.IO
Imports System.Text
Imports MimeKit
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Security

Namespace Quiksoft.EasyMail.SMTP
    Public Enum BodyPartFormat
        Text
        HTML
    End Enum

    Public Enum BodyPartEncoding
        QuotedPrintable
        EightBit
        Base64
    End Enum

    Public Enum RecipientType
        [To]
        CC
        BCC
    End Enum

    Public Enum SMTPAuthMode
        None = 0
        AuthLogin = 1
        AuthPlain = 2
    End Enum

    Public Class Address
        Public Property Email As String = ""
        Public Property Name As String = ""
    End Class

    Public Class Recipient
        Inherits Address
        Public Property Type As RecipientType

        Public Sub New()
        End Sub

        Public Sub New(ByVal strEmail As String, ByVal strName As String, ByVal intType As RecipientType)
            Email = strEmail
            Name = strName
            Type = intType
        End Sub
    End Class

    Public Class RecipientCollection
        Inherits System.Collections.ObjectModel.Collection(Of Recipient)
    End Class

    Public Class BodyPart
        Public Property BodyText As String = ""
        Public Property Format As BodyPartFormat
        Public Property Encoding As BodyPartEncoding = BodyPartEncoding.QuotedPrintable
    End Class

    Public Class BodyPartCollection
        Inherits System.Collections.ObjectModel.Collection(Of BodyPart)

        Public Overloads Function Add(ByVal strText As String, ByVal intFormat As BodyPartFormat) As BodyPart
            Dim objPart As New BodyPart With {.BodyText = strText, .Format = intFormat}
            Add(objPart)
            Return objPart
        End Function
    End Class

    Public Class Attachment
        ' FileName: the file on disk; Name: the name the recipient sees (the file's own name if empty).
        Public Property FileName As String = ""
        Public Property Name As String = ""

        Public Sub New(ByVal strFileName As String, ByVal strName As String)
            FileName = strFileName
            Name = strName
        End Sub
    End Class

    Public Class AttachmentCollection
        Inherits System.Collections.ObjectModel.Collection(Of Attachment)

        Public Overloads Function Add(ByVal strFileName As String, ByVal strName As String) As Attachment
            Dim objAttachment As New Attachment(strFileName, strName)
            Add(objAttachment)
            Return objAttachment
        End Function
    End Class

    Public Class EmailMessage
        Public Property From As New Address
        Public Property Subject As String = ""
        Public ReadOnly Property Recipients As New RecipientCollection
        Public ReadOnly Property BodyParts As New BodyPartCollection
        Public ReadOnly Property Attachments As New AttachmentCollection

        ' Empties the message for reuse.
        Public Sub Reset()
            From = New Address
            Subject = ""
            Recipients.Clear()
            BodyParts.Clear()
            Attachments.Clear()
        End Sub

        Friend Function ToMimeMessage() As MimeMessage
            Dim objMime As New MimeMessage()
            objMime.From.Add(New MailboxAddress(From.Name, From.Email))
            For Each objRecipient As Recipient In Recipients
                Dim objAddress As New MailboxAddress(objRecipient.Name, objRecipient.Email)
                Select Case objRecipient.Type
                    Case RecipientType.CC : objMime.Cc.Add(objAddress)
                    Case RecipientType.BCC : objMime.Bcc.Add(objAddress)
                    Case Else : objMime.To.Add(objAddress)
                End Select
            Next
            objMime.Subject = Subject

            Dim objBody As MimeEntity = Nothing
            If BodyParts.Count = 1 Then
                objBody = ToTextPart(BodyParts(0))
            ElseIf BodyParts.Count > 1 Then
                Dim objAlternative As New MultipartAlternative()
                For Each objPart As BodyPart In BodyParts.OrderBy(Function(p) If(p.Format = BodyPartFormat.Text, 0, 1))
                    objAlternative.Add(ToTextPart(objPart))
                Next
                objBody = objAlternative
            End If
            If Attachments.Count = 0 Then
                objMime.Body = If(objBody, New TextPart("plain") With {.Text = ""})
                Return objMime
            End If
            Dim objMixed As New Multipart("mixed")
            If objBody IsNot Nothing Then objMixed.Add(objBody)
            For Each objAttachment As Attachment In Attachments
                Dim strName As String = If(String.IsNullOrEmpty(objAttachment.Name), Path.GetFileName(objAttachment.FileName), objAttachment.Name)
                objMixed.Add(New MimePart(MimeTypes.GetMimeType(strName)) With {
                    .Content = New MimeContent(New MemoryStream(File.ReadAllBytes(objAttachment.FileName))),
                    .ContentDisposition = New ContentDisposition(ContentDisposition.Attachment),
                    .ContentTransferEncoding = ContentEncoding.Base64,
                    .FileName = strName})
            Next
            objMime.Body = objMixed
            Return objMime
        End Function

        Private Shared Function ToTextPart(ByVal objPart As BodyPart) As TextPart
            Dim objText As New TextPart(If(objPart.Format = BodyPartFormat.HTML, "html", "plain"))
            objText.SetText(System.Text.Encoding.UTF8, If(objPart.BodyText, ""))
            Select Case objPart.Encoding
                Case BodyPartEncoding.EightBit : objText.ContentTransferEncoding = ContentEncoding.EightBit
                Case BodyPartEncoding.Base64 : objText.ContentTransferEncoding = ContentEncoding.Base64
                Case Else : objText.ContentTransferEncoding = ContentEncoding.QuotedPrintable
            End Select
            Return objText
        End Function
    End Class

    Public Class SMTPServer
        Public Property Name As String = ""
        Public Property Port As Integer = 25
        Public Property AuthMode As SMTPAuthMode = SMTPAuthMode.None
        Public Property Account As String = ""
        Public Property Password As String = ""
    End Class

    Public Class SMTP
        ' Tried in order until one takes the message.
        Public ReadOnly Property MailServers As New List(Of SMTPServer)
        ' When set, the SMTP session is appended to this file.
        Public Property LogFile As String = ""

        Public Sub Send(ByVal objMessage As EmailMessage)
            Dim objMime As MimeMessage = objMessage.ToMimeMessage()
            Dim objLastError As Exception = New InvalidOperationException("No mail server given")
            For Each objServer As SMTPServer In MailServers
                Try
                    Using objClient As SmtpClient = If(String.IsNullOrEmpty(LogFile), New SmtpClient(), New SmtpClient(New ProtocolLogger(LogFile)))
                        objClient.Connect(objServer.Name, objServer.Port, SecureSocketOptions.Auto)
                        Select Case objServer.AuthMode
                            Case SMTPAuthMode.AuthLogin : objClient.Authenticate(New SaslMechanismLogin(objServer.Account, objServer.Password))
                            Case SMTPAuthMode.AuthPlain : objClient.Authenticate(New SaslMechanismPlain(objServer.Account, objServer.Password))
                        End Select
                        objClient.Send(objMime)
                        objClient.Disconnect(True)
                    End Using
                    Exit Sub
                Catch ex As Exception
                    objLastError = ex
                End Try
            Next
            Throw objLastError
        End Sub
    End Class
End Namespace
