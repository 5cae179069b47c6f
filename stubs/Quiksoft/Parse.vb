' Stands in for Quiksoft EasyMail Parse (EmailMessage, address, body part and attachment collections, HTMLStreamView), over MimeKit.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports MimeKit

Namespace Quiksoft.EasyMail.Parse
    Public Enum BodyPartFormat
        HTML
        TextASCII
        Enriched
        RTF
        XML
        Unknown
    End Enum

    Public Class Address
        Public Property EmailAddress As String = ""
        Public Property Name As String = ""
    End Class

    Public Class AddressCollection
        Inherits System.Collections.ObjectModel.Collection(Of Address)

        Friend Sub New(ByVal objList As InternetAddressList)
            For Each objMailbox As MailboxAddress In objList.Mailboxes
                Add(New Address With {.EmailAddress = objMailbox.Address, .Name = If(objMailbox.Name, "")})
            Next
        End Sub
    End Class

    Public Class BodyPart
        Public Property Format As BodyPartFormat
        Public Property BodyText As String = ""
    End Class

    Public Class BodyPartCollection
        Inherits System.Collections.ObjectModel.Collection(Of BodyPart)

        ' The first body part of the format, or Nothing.
        Public Function GetBodyPart(ByVal intFormat As BodyPartFormat) As BodyPart
            For Each objPart As BodyPart In Me
                If objPart.Format = intFormat Then Return objPart
            Next
            Return Nothing
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly objEntity As MimeEntity

        Friend Sub New(ByVal objPart As MimeEntity)
            objEntity = objPart
        End Sub

        ' The name the message gives the attachment ("" if none).
        Public ReadOnly Property Filename As String
            Get
                Return If(objEntity.ContentDisposition?.FileName, If(objEntity.ContentType.Name, ""))
            End Get
        End Property

        ' The name without characters a file name cannot hold; a made-up name when there is none.
        Public Function GetValidFileName() As String
            Dim strName As String = Path.GetFileName(Filename.Replace("\", "/"))
            For Each chrBad As Char In "/\:*?""<>|" & New String(Path.GetInvalidFileNameChars())
                strName = strName.Replace(chrBad, "")
            Next
            If strName.Trim() = "" Then
                Dim strExt As String = Nothing
                If Not MimeTypes.TryGetExtension(objEntity.ContentType.MimeType, strExt) Then strExt = ".dat"
                strName = "attachment" & strExt
            End If
            Return strName
        End Function

        ' Writes the decoded content to strPath.
        Public Sub Save(ByVal strPath As String, ByVal blnOverwrite As Boolean, ByVal blnCreateFolder As Boolean)
            Dim strFolder As String = Path.GetDirectoryName(strPath)
            If blnCreateFolder AndAlso strFolder <> "" Then Directory.CreateDirectory(strFolder)
            Using objFile As New FileStream(strPath, If(blnOverwrite, FileMode.Create, FileMode.CreateNew))
                If TypeOf objEntity Is MessagePart Then
                    DirectCast(objEntity, MessagePart).Message.WriteTo(objFile)
                Else
                    DirectCast(objEntity, MimePart).Content.DecodeTo(objFile)
                End If
            End Using
        End Sub
    End Class

    Public Class AttachmentCollection
        Inherits System.Collections.ObjectModel.Collection(Of Attachment)
    End Class

    Public Class EmailMessage
        Private ReadOnly objMime As MimeMessage
        Private ReadOnly colBodyParts As New BodyPartCollection
        Private ReadOnly colAttachments As New AttachmentCollection
        ' Inline parts of a multipart/related (objects the HTML refers to by cid:).
        Friend ReadOnly colEmbedded As New List(Of MimePart)

        Public Sub New(ByVal objStream As Stream)
            objMime = MimeMessage.Load(objStream)
            If objMime.Body IsNot Nothing Then Walk(objMime.Body)
        End Sub

        Private Sub Walk(ByVal objEntity As MimeEntity)
            If TypeOf objEntity Is MultipartRelated Then
                Dim objRelated As MultipartRelated = DirectCast(objEntity, MultipartRelated)
                For Each objChild As MimeEntity In objRelated
                    If objChild IsNot objRelated.Root AndAlso TypeOf objChild Is MimePart AndAlso Not objChild.IsAttachment Then
                        colEmbedded.Add(DirectCast(objChild, MimePart))
                    Else
                        Walk(objChild)
                    End If
                Next
            ElseIf TypeOf objEntity Is Multipart Then
                For Each objChild As MimeEntity In DirectCast(objEntity, Multipart)
                    Walk(objChild)
                Next
            ElseIf TypeOf objEntity Is TextPart AndAlso Not objEntity.IsAttachment Then
                colBodyParts.Add(New BodyPart With {.Format = FormatOf(objEntity.ContentType), .BodyText = Regex.Replace(DirectCast(objEntity, TextPart).Text, "(?<!\r)\n", vbCrLf)})
            ElseIf TypeOf objEntity Is MimePart OrElse TypeOf objEntity Is MessagePart Then
                colAttachments.Add(New Attachment(objEntity))
            End If
        End Sub

        Private Shared Function FormatOf(ByVal objType As ContentType) As BodyPartFormat
            Select Case objType.MimeType.ToLowerInvariant()
                Case "text/html" : Return BodyPartFormat.HTML
                Case "text/plain" : Return BodyPartFormat.TextASCII
                Case "text/enriched", "text/richtext" : Return BodyPartFormat.Enriched
                Case "text/rtf", "application/rtf" : Return BodyPartFormat.RTF
                Case "text/xml", "application/xml" : Return BodyPartFormat.XML
                Case Else : Return BodyPartFormat.Unknown
            End Select
        End Function

        Public ReadOnly Property Subject As String
            Get
                Return objMime.Subject
            End Get
        End Property

        Public ReadOnly Property From As AddressCollection
            Get
                Return New AddressCollection(objMime.From)
            End Get
        End Property

        Public ReadOnly Property [To] As AddressCollection
            Get
                Return New AddressCollection(objMime.To)
            End Get
        End Property

        Public ReadOnly Property CC As AddressCollection
            Get
                Return New AddressCollection(objMime.Cc)
            End Get
        End Property

        Public ReadOnly Property BCC As AddressCollection
            Get
                Return New AddressCollection(objMime.Bcc)
            End Get
        End Property

        Public ReadOnly Property BodyParts As BodyPartCollection
            Get
                Return colBodyParts
            End Get
        End Property

        Public ReadOnly Property Attachments As AttachmentCollection
            Get
                Return colAttachments
            End Get
        End Property
    End Class

    ' The HTML body with each cid: reference to an embedded object replaced by urlPrefix & n;
    ' Streams(0) holds that HTML, Streams(n) the decoded bytes of object n.
    Public Class HTMLStreamView
        Public ReadOnly Property Body As String = ""
        Public ReadOnly Property Streams As Stream()

        Public Sub New(ByVal objMessage As EmailMessage, ByVal strUrlPrefix As String)
            Dim colStreams As New List(Of Stream)
            Dim objHtml As BodyPart = objMessage.BodyParts.GetBodyPart(BodyPartFormat.HTML)
            If objHtml IsNot Nothing Then Body = objHtml.BodyText
            colStreams.Add(Nothing)
            For Each objPart As MimePart In objMessage.colEmbedded
                If String.IsNullOrEmpty(objPart.ContentId) Then Continue For
                Dim strCid As String = "cid:" & objPart.ContentId
                If Body.IndexOf(strCid, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
                Dim objStream As New MemoryStream()
                objPart.Content.DecodeTo(objStream)
                objStream.Position = 0
                colStreams.Add(objStream)
                Body = Microsoft.VisualBasic.Strings.Replace(Body, strCid, strUrlPrefix & (colStreams.Count - 1).ToString(), 1, -1, CompareMethod.Text)
            Next
            Dim objBody As New MemoryStream()
            Dim bytBody As Byte() = Encoding.UTF8.GetBytes(Body)
            objBody.Write(bytBody, 0, bytBody.Length)
            objBody.Position = 0
            colStreams(0) = objBody
            Streams = colStreams.ToArray()
        End Sub
    End Class
End Namespace
