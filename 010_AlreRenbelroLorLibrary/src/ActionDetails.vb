''' <summary>
''' Writes audit entries (tbl_CallAudit rows): what happened to a call, and the mail that the
''' mail-out service is to send for it (SendMail = 1).
''' </summary>
Public Class ActionDetails
    Private _strConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds one audit entry dated now and returns its ActionCount, a new number from the
    ''' ActionCount counter (master or local as GlobalSettings.UseMasterCounters says), or -1 when
    ''' the entry could not be written. intLinkID ties the entry to a task (0 for none);
    ''' intActionID is the entry's type; intVerbose is accepted for the callers and not stored.
    ''' </summary>
    Public Function Update_AuditLog(ByVal intCallID As Integer, ByVal intLinkID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer, ByVal intVerbose As Integer, _
                                    ByVal strDescription As String, ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String, ByVal strMailBcc As String, _
                                    ByVal strSubject As String, ByVal strNotes As String, ByVal strHeaders As String, ByVal intTimeWorked As Integer, ByVal intUserID As Integer, _
                                    ByVal intSendMail As Integer, ByVal intIsUnRead As Integer) As Integer
        Dim oSystemTools As New SystemTools
        Dim objColumns As New List(Of KeyValuePair(Of String, Object))
        Dim intActionCount As Integer

        Try
            oSystemTools.ConnectionString = _strConnectionString
            intActionCount = oSystemTools.Get_NewActionCount(New GlobalSettings().UseMasterCounters)
            If intActionCount <= 0 Then Return -1

            objColumns.Add(New KeyValuePair(Of String, Object)("ActionCount", intActionCount))
            objColumns.Add(New KeyValuePair(Of String, Object)("CallID", intCallID))
            objColumns.Add(New KeyValuePair(Of String, Object)("LinkID", intLinkID))
            objColumns.Add(New KeyValuePair(Of String, Object)("SiteID", intSiteID))
            objColumns.Add(New KeyValuePair(Of String, Object)("ActionID", intActionID))
            objColumns.Add(New KeyValuePair(Of String, Object)("ActionDate", Now))
            objColumns.Add(New KeyValuePair(Of String, Object)("PerformedOn", Now))
            objColumns.Add(New KeyValuePair(Of String, Object)("UserID", intUserID))
            objColumns.Add(New KeyValuePair(Of String, Object)("TimeWorked", intTimeWorked))
            objColumns.Add(New KeyValuePair(Of String, Object)("Description", If(strDescription, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("MailFrom", If(strMailFrom, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("MailTo", If(strMailTo, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("MailCc", If(strMailCc, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("MailBcc", If(strMailBcc, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("Subject", If(strSubject, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("Notes", If(strNotes, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("Headers", If(strHeaders, "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("SendMail", intSendMail))
            objColumns.Add(New KeyValuePair(Of String, Object)("IsUnRead", intIsUnRead))

            If DBTools.SaveRow(_strConnectionString, "tbl_CallAudit", 1, objColumns) <> 1 Then Return -1
        Catch ex As Exception
            Return -1
        End Try

        Return intActionCount
    End Function
End Class
