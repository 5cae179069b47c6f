Imports AlreRen.belroLor.Library
Imports Quiksoft.EasyMail.SMTP

''' <summary>
''' The mail-out service's sending helpers: address lists into an EasyMail message, and the message
''' out through the SMTP servers (or the fax gateway). A failed send returns False and leaves its
''' reason in SendMailErrorMessage.
''' </summary>
Public Class MailOutUtils

    Private strLogFile As String = String.Empty
    Private strSendMailErrorMessage As String = String.Empty

    ''' <summary>
    ''' The service log that failed sends are written to.
    ''' </summary>
    Public Property LogFile() As String
        Get
            Return strLogFile
        End Get
        Set(ByVal Value As String)
            strLogFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Why the last send failed; empty after a send that went out.
    ''' </summary>
    Public ReadOnly Property SendMailErrorMessage() As String
        Get
            Return strSendMailErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Splits "Display Name &lt;address&gt;" into its parts: the address, or with blnReturnName the
    ''' name (without quotes). A bare address gives itself, and an empty name.
    ''' </summary>
    Public Function DecodeEmailAddress(ByVal strAddress As String, ByVal blnReturnName As Boolean) As String
        Dim intStart As Integer = InStr(strAddress, "<")
        Dim intEnd As Integer = InStr(strAddress, ">")

        If intStart = 0 Or intEnd < intStart Then
            If blnReturnName Then Return ""
            Return Trim(strAddress)
        End If
        If blnReturnName Then Return Trim(Replace(Left(strAddress, intStart - 1), Chr(34), ""))
        Return Trim(Mid(strAddress, intStart + 1, intEnd - intStart - 1))
    End Function

    ''' <summary>
    ''' Adds the To, Cc and Bcc recipients; each list is separated by ";", and empty entries are
    ''' skipped.
    ''' </summary>
    Public Sub AddRecipients(ByVal objMessage As EmailMessage, ByVal strTo As String, ByVal strCc As String, ByVal strBcc As String)
        AddRecipientList(objMessage, strTo, RecipientType.To)
        AddRecipientList(objMessage, strCc, RecipientType.CC)
        AddRecipientList(objMessage, strBcc, RecipientType.BCC)
    End Sub

    Private Sub AddRecipientList(ByVal objMessage As EmailMessage, ByVal strList As String, ByVal intType As RecipientType)
        For Each strAddress As String In Split(strList & "", ";")
            If Trim(strAddress) <> "" Then
                objMessage.Recipients.Add(New Recipient(DecodeEmailAddress(strAddress, False), DecodeEmailAddress(strAddress, True), intType))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends through the first of the named servers (empty names skipped) that takes the message,
    ''' trying the whole list up to intRetries times. With blnSMTPLog the SMTP session goes to
    ''' strSMTPLogFile; with blnLogErrors a failure is written to LogFile.
    ''' </summary>
    Public Function SendEmailObject(ByVal objMessage As EmailMessage, ByVal strServers() As String, ByVal intPort As Integer, ByVal intAuthMode As Integer, _
        ByVal strAccount As String, ByVal strPassword As String, ByVal blnSMTPLog As Boolean, ByVal strSMTPLogFile As String, _
        ByVal intRetries As Integer, ByVal blnLogErrors As Boolean) As Boolean

        Dim objSMTP As New SMTP
        Dim intTry As Integer = 0

        strSendMailErrorMessage = ""
        For Each strServer As String In strServers
            If strServer <> "" Then
                objSMTP.MailServers.Add(New SMTPServer With {.Name = strServer, .Port = intPort, .AuthMode = intAuthMode, .Account = strAccount, .Password = strPassword})
            End If
        Next
        If blnSMTPLog Then objSMTP.LogFile = strSMTPLogFile

        For intTry = 1 To Math.Max(intRetries, 1)
            Try
                objSMTP.Send(objMessage)
                strSendMailErrorMessage = ""
                Return True
            Catch ex As Exception
                strSendMailErrorMessage = ex.Message
            End Try
        Next

        If blnLogErrors Then
            Logging.WriteToLogFile(strLogFile, Now & ">> Mail Delivery Failed: " & strSendMailErrorMessage)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends once through the fax gateway's SMTP server.
    ''' </summary>
    Public Function SendFaxObject(ByVal objMessage As EmailMessage, ByVal strServer As String, ByVal intPort As Integer, ByVal intAuthMode As Integer, _
        ByVal strAccount As String, ByVal strPassword As String, ByVal blnSMTPLog As Boolean, ByVal strSMTPLogFile As String, ByVal blnLogErrors As Boolean) As Boolean

        Return SendEmailObject(objMessage, New String() {strServer}, intPort, intAuthMode, strAccount, strPassword, blnSMTPLog, strSMTPLogFile, 1, blnLogErrors)
    End Function

End Class
