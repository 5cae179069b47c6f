' Extends the template fields into a task that belongs to a call. The task has its own row in
' tbl_Actions and a separate escalation row in tbl_ActionEscalations, both keyed by CallActionID.
' A caller sets CallActionID and ConnectionString; the Get methods then load each row through
' ReadRow, and the Set methods write each row through DBTools.SaveRow. The two rows are loaded and
' saved independently, so one can succeed while the other fails. Clear resets an object for reuse,
' and GenerateAuditLogs compares two states and writes one audit entry through ActionDetails.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' One task of a call: its tbl_Actions row (keyed by CallActionID) and its escalation row in
''' tbl_ActionEscalations (Recipients1..5 and the trigger times for levels 1..5).
''' </summary>
Public Class CallActionDetails
    Inherits ActionTemplateDetails

#Region "Fields"
    Private _intCallActionID As Integer
    Private _intCallID As Integer
    Private _intSiteID As Integer
    Private _intHDUserID As Integer
    Private _datDateEntered As Date
    Private _datDueDate As Date
    ''' <summary>
    ''' Six slots, 0 to 5, of which only 1 to 5 are used, so level n sits at index n. Elements are
    ''' Nothing until Clear or a load sets them.
    ''' </summary>
    Private _strRecipients(5) As String
    ''' <summary>
    ''' Trigger times have no public property. They enter the object only through
    ''' GetCallActionEscalations and leave only through SetCallActionEscalations, starting at Date's
    ''' default value.
    ''' </summary>
    Private _datTrigger(5) As Date
#End Region

#Region "Properties"
    Public Property CallActionID() As Integer
        Get
            Return _intCallActionID
        End Get
        Set(ByVal Value As Integer)
            _intCallActionID = Value
        End Set
    End Property

    Public Property CallID() As Integer
        Get
            Return _intCallID
        End Get
        Set(ByVal Value As Integer)
            _intCallID = Value
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return _intSiteID
        End Get
        Set(ByVal Value As Integer)
            _intSiteID = Value
        End Set
    End Property

    Public Property HDUserID() As Integer
        Get
            Return _intHDUserID
        End Get
        Set(ByVal Value As Integer)
            _intHDUserID = Value
        End Set
    End Property

    Public Property DateEntered() As Date
        Get
            Return _datDateEntered
        End Get
        Set(ByVal Value As Date)
            _datDateEntered = Value
        End Set
    End Property

    Public Property DueDate() As Date
        Get
            Return _datDueDate
        End Get
        Set(ByVal Value As Date)
            _datDueDate = Value
        End Set
    End Property

    Public Property Recipients1() As String
        Get
            Return _strRecipients(1)
        End Get
        Set(ByVal Value As String)
            _strRecipients(1) = Value
        End Set
    End Property

    Public Property Recipients2() As String
        Get
            Return _strRecipients(2)
        End Get
        Set(ByVal Value As String)
            _strRecipients(2) = Value
        End Set
    End Property

    Public Property Recipients3() As String
        Get
            Return _strRecipients(3)
        End Get
        Set(ByVal Value As String)
            _strRecipients(3) = Value
        End Set
    End Property

    Public Property Recipients4() As String
        Get
            Return _strRecipients(4)
        End Get
        Set(ByVal Value As String)
            _strRecipients(4) = Value
        End Set
    End Property

    Public Property Recipients5() As String
        Get
            Return _strRecipients(5)
        End Get
        Set(ByVal Value As String)
            _strRecipients(5) = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Empties every field, the connection string apart, so the object can load another task.
    ''' </summary>
    Public Sub Clear()
        ' A freshly made base object holds only the 0 and "" defaults, so copying from it resets
        ' all 25 inherited task fields in one call.
        CopyActionFields(New ActionTemplateDetails)
        ' Set through the property because the base field is private; CopyActionFields does not
        ' touch it.
        TemplateID = 0
        _intCallActionID = 0
        _intCallID = 0
        _intSiteID = 0
        _intHDUserID = 0
        ' Nothing for a Date is its minimum value, which SetCallActionDetails treats as "not yet
        ' entered".
        _datDateEntered = Nothing
        _datDueDate = Nothing
        For i As Integer = 1 To 5
            ' Recipients become "" rather than Nothing, while triggers return to the Date default.
            _strRecipients(i) = ""
            _datTrigger(i) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Loads the task with CallActionID. False when there is none.
    ''' </summary>
    Public Function GetCallActionDetails() As Boolean
        Dim blnFound As Boolean = False

        Try
            ' ReadRow binds CallActionID. An exception there, or while reading a column, lands in
            ' the Catch below and reports not found.
            Dim objReader As SqlDataReader = ReadRow("SELECT * FROM tbl_Actions WHERE CallActionID = @CallActionID")
            If objReader.Read Then
                blnFound = True
                ' Fills the inherited task fields first, then the columns that only tbl_Actions
                ' has. The escalation row and TemplateID are not loaded here.
                ReadActionFields(objReader)
                _intCallID = DBTools.ReadValue(objReader, "CallID", 0)
                _intSiteID = DBTools.ReadValue(objReader, "SiteID", 0)
                _intHDUserID = DBTools.ReadValue(objReader, "HDUserID", 0)
                ' A NULL date comes back as Nothing, the Date default, which a later save replaces
                ' with Now.
                _datDateEntered = DBTools.ReadValue(objReader, "DateEntered", Nothing)
                _datDueDate = DBTools.ReadValue(objReader, "DueDate", Nothing)
            End If
            objReader.Close()
        Catch ex As Exception
            blnFound = False
        End Try

        Return blnFound
    End Function

    ''' <summary>
    ''' Writes the task row, inserting it when there is none; LastUpdated is stamped now.
    ''' </summary>
    Public Function SetCallActionDetails() As Boolean
        Dim objColumns As New List(Of KeyValuePair(Of String, Object))

        ' The first save stamps the entry date: a new task with DateEntered unset gets Now, while
        ' a loaded task keeps its stored date. The field changes even if the save then fails.
        If _datDateEntered = Nothing Then _datDateEntered = Now
        objColumns.Add(New KeyValuePair(Of String, Object)("CallActionID", _intCallActionID))
        objColumns.Add(New KeyValuePair(Of String, Object)("CallID", _intCallID))
        objColumns.Add(New KeyValuePair(Of String, Object)("SiteID", _intSiteID))
        objColumns.Add(New KeyValuePair(Of String, Object)("HDUserID", _intHDUserID))
        objColumns.Add(New KeyValuePair(Of String, Object)("DateEntered", _datDateEntered))
        objColumns.Add(New KeyValuePair(Of String, Object)("LastUpdated", Now))
        ' DueDate is written as held, including its Date default when none was set.
        objColumns.Add(New KeyValuePair(Of String, Object)("DueDate", _datDueDate))
        ' Inherited fields follow the key and date columns, in the order SaveRow receives them.
        AddActionFields(objColumns)

        Try
            ' True only when SaveRow returns 1. Any other count, or an exception, gives False.
            Return DBTools.SaveRow(ConnectionString, "tbl_Actions", 1, objColumns) = 1
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads Recipients1..5 and the trigger times of the task's escalation row. False when the
    ''' task has none.
    ''' </summary>
    Public Function GetCallActionEscalations() As Boolean
        Dim blnFound As Boolean = False

        Try
            Dim objReader As SqlDataReader = ReadRow("SELECT * FROM tbl_ActionEscalations WHERE CallActionID = @CallActionID")
            If objReader.Read Then
                blnFound = True
                For i As Integer = 1 To 5
                    ' Column names are built from the level, e.g. i = 3 reads Recipients3 and
                    ' Trigger3. The TriggerStatus columns are not read.
                    _strRecipients(i) = DBTools.ReadValue(objReader, "Recipients" & i, "")
                    _datTrigger(i) = DBTools.ReadValue(objReader, "Trigger" & i, Nothing)
                Next
            End If
            objReader.Close()
        Catch ex As Exception
            blnFound = False
        End Try

        Return blnFound
    End Function

    ''' <summary>
    ''' Writes the escalation row: recipients and trigger times, with every level not yet sent.
    ''' </summary>
    Public Function SetCallActionEscalations() As Boolean
        Dim objColumns As New List(Of KeyValuePair(Of String, Object))

        objColumns.Add(New KeyValuePair(Of String, Object)("CallActionID", _intCallActionID))
        objColumns.Add(New KeyValuePair(Of String, Object)("SiteID", _intSiteID))
        For i As Integer = 1 To 5
            ' The If turns a Nothing recipient into "", so an unset level is written as empty
            ' text.
            objColumns.Add(New KeyValuePair(Of String, Object)("Recipients" & i, If(_strRecipients(i), "")))
            objColumns.Add(New KeyValuePair(Of String, Object)("Trigger" & i, _datTrigger(i)))
            ' Each save writes 0 to all five TriggerStatus columns. Rewriting a task's escalations
            ' therefore marks every level as unsent again, including levels already sent.
            objColumns.Add(New KeyValuePair(Of String, Object)("TriggerStatus" & i, 0))
        Next

        Try
            Return DBTools.SaveRow(ConnectionString, "tbl_ActionEscalations", 1, objColumns) = 1
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records what changed between two states of a task (status, percent complete, risk, notes,
    ''' resolution) as one audit entry of type 77 on the task's call, linked to the task. Returns
    ''' the entry's ActionCount, or 0 when nothing changed.
    ''' </summary>
    Public Function GenerateAuditLogs(ByVal oOldDetails As CallActionDetails, ByVal oNewDetails As CallActionDetails, ByVal oActionDetails As ActionDetails, ByVal oGlobalSettings As GlobalSettings) As Integer
        Dim strChanges As String = ""

        ' Only the two given objects are compared; Me is not used. Each change adds one line
        ' ending in <br>. For example, status 2 to 3 with nothing else changed gives "Status
        ' changed from 2 to 3<br>".
        If oOldDetails.ActionStatusID <> oNewDetails.ActionStatusID Then strChanges &= "Status changed from " & oOldDetails.ActionStatusID & " to " & oNewDetails.ActionStatusID & "<br>"
        If oOldDetails.PercentComplete <> oNewDetails.PercentComplete Then strChanges &= "Percent complete changed from " & oOldDetails.PercentComplete & " to " & oNewDetails.PercentComplete & "<br>"
        If oOldDetails.RiskID <> oNewDetails.RiskID Then strChanges &= "Risk changed from " & oOldDetails.RiskID & " to " & oNewDetails.RiskID & "<br>"
        ' For text fields only the new value is recorded. VB string comparison treats Nothing and
        ' "" as equal, so a field going from Nothing to "" does not count as a change.
        If oOldDetails.Notes <> oNewDetails.Notes Then strChanges &= "Notes: " & oNewDetails.Notes & "<br>"
        If oOldDetails.Resolution <> oNewDetails.Resolution Then strChanges &= "Resolution: " & oNewDetails.Resolution & "<br>"
        If strChanges = "" Then Return 0

        ' The entry goes to the new state's call, linked to the task, under the site from
        ' oGlobalSettings rather than the task's SiteID, with SendMail 0 and IsUnRead 1.
        ' oActionDetails needs its ConnectionString set. A failed write comes back from
        ' Update_AuditLog as -1, so callers see 0 for no change, -1 for failure and a positive
        ' count for success.
        Return oActionDetails.Update_AuditLog(oNewDetails.CallID, oNewDetails.CallActionID, oGlobalSettings.SiteID, 77, 1, "Action details updated", "", "", "", "", oNewDetails.ActionTitle, strChanges, "", 0, 0, 0, 1)
    End Function

    Private Function ReadRow(ByVal strSQL As String) As SqlDataReader
        Dim db As New SqlDatabase(ConnectionString)
        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@CallActionID", DbType.Int32, _intCallActionID)
        Return CType(db.ExecuteReader(cmd), SqlDataReader)
    End Function
End Class
