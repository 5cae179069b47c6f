' Holds the task fields that a task template and a task share, and moves them between a database
' row, a column list for saving and another object of the same class. GetActionTemplateDetails
' looks up one tbl_ActionTemplates row by TemplateID and fills the fields through
' ReadActionFields. The three protected helpers read, add and copy the same 25 fields in the same
' order, so a subclass that loads a tbl_Actions row, saves it and copies it gets every task field
' in each direction. ConnectionString and TemplateID stand apart from those 25: none of the
' helpers reads, writes or copies them.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A task template (a tbl_ActionTemplates row): the fields a task made from it starts with.
''' CallActionDetails, the task itself, holds the same fields.
''' </summary>
Public Class ActionTemplateDetails

#Region "Fields"
    ''' <summary>
    ''' Nothing until a caller sets it. GetActionTemplateDetails hands it straight to SqlDatabase,
    ''' and subclasses reach it only through the ConnectionString property because the field is
    ''' private.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Key for GetActionTemplateDetails only. It is not one of the task fields, so CopyActionFields
    ''' leaves it as it was and AddActionFields never adds it to a save.
    ''' </summary>
    Private _intTemplateID As Integer
    ''' <summary>
    ''' Every task field starts at 0 or "", so a newly made ActionTemplateDetails carries nothing
    ''' but defaults. The subclass's Clear relies on this: copying from such a fresh object resets
    ''' all of its task fields at once.
    ''' </summary>
    Private _intActionTypeID As Integer = 0
    Private _intActionCustom1ID As Integer = 0
    Private _intActionCustom2ID As Integer = 0
    Private _intActionCustom3ID As Integer = 0
    Private _intActionStatusID As Integer = 0
    Private _intPercentComplete As Integer = 0
    Private _intRiskID As Integer = 0
    ''' <summary>
    ''' Company and contact are held here as integer IDs and again below as text GUIDs. Nothing in
    ''' this class ties the two forms together; each is read, added and copied as its own column.
    ''' </summary>
    Private _intAssignedToCompanyID As Integer = 0
    Private _intAssignedToContactID As Integer = 0
    ''' <summary>
    ''' Strings start as "" rather than Nothing. A fresh object saved through AddActionFields
    ''' therefore sends empty text for every column it has not been given.
    ''' </summary>
    Private _strActionTitle As String = ""
    Private _strActionDescription As String = ""
    Private _strNotes As String = ""
    Private _strResolution As String = ""
    Private _strAssignedToCompanyIDGUID As String = ""
    Private _strAssignedToContactIDGUID As String = ""
    ''' <summary>
    ''' The assignee's name and contact details live in the task's own columns. Nothing here looks
    ''' them up from AssignedToCompanyID or AssignedToContactID, so they keep whatever was last
    ''' read, copied or set.
    ''' </summary>
    Private _strAssignedToCompanyName As String = ""
    Private _strAssignedToFirstName As String = ""
    Private _strAssignedToLastName As String = ""
    Private _strAssignedToEmail As String = ""
    Private _strAssignedToUsername As String = ""
    Private _strAssignedToPhone As String = ""
    Private _strAssignedToDivision As String = ""
    Private _strAssignedToDepartment As String = ""
    Private _strAssignedToLocation As String = ""
    Private _strAssignedToComputer As String = ""
#End Region

#Region "Properties"
    ''' <summary>
    ''' Set this before GetActionTemplateDetails. Subclasses read it through this property for their
    ''' own queries and saves.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Set this before GetActionTemplateDetails. The loaded row's TemplateID column is not read
    ''' back, so the property keeps the value the caller gave.
    ''' </summary>
    Public Property TemplateID() As Integer
        Get
            Return _intTemplateID
        End Get
        Set(ByVal Value As Integer)
            _intTemplateID = Value
        End Set
    End Property

    Public Property ActionTypeID() As Integer
        Get
            Return _intActionTypeID
        End Get
        Set(ByVal Value As Integer)
            _intActionTypeID = Value
        End Set
    End Property
    Public Property ActionCustom1ID() As Integer
        Get
            Return _intActionCustom1ID
        End Get
        Set(ByVal Value As Integer)
            _intActionCustom1ID = Value
        End Set
    End Property
    Public Property ActionCustom2ID() As Integer
        Get
            Return _intActionCustom2ID
        End Get
        Set(ByVal Value As Integer)
            _intActionCustom2ID = Value
        End Set
    End Property
    Public Property ActionCustom3ID() As Integer
        Get
            Return _intActionCustom3ID
        End Get
        Set(ByVal Value As Integer)
            _intActionCustom3ID = Value
        End Set
    End Property
    ''' <summary>
    ''' ActionStatusID, PercentComplete and RiskID are the integer fields that
    ''' CallActionDetails.GenerateAuditLogs compares. Their numbers, not any names, go into the
    ''' audit text, e.g. "Risk changed from 1 to 2".
    ''' </summary>
    Public Property ActionStatusID() As Integer
        Get
            Return _intActionStatusID
        End Get
        Set(ByVal Value As Integer)
            _intActionStatusID = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores any Integer. No range is checked here or in AddActionFields, so 150 is
    ''' saved as 150.
    ''' </summary>
    Public Property PercentComplete() As Integer
        Get
            Return _intPercentComplete
        End Get
        Set(ByVal Value As Integer)
            _intPercentComplete = Value
        End Set
    End Property
    Public Property RiskID() As Integer
        Get
            Return _intRiskID
        End Get
        Set(ByVal Value As Integer)
            _intRiskID = Value
        End Set
    End Property
    Public Property AssignedToCompanyID() As Integer
        Get
            Return _intAssignedToCompanyID
        End Get
        Set(ByVal Value As Integer)
            _intAssignedToCompanyID = Value
        End Set
    End Property
    Public Property AssignedToContactID() As Integer
        Get
            Return _intAssignedToContactID
        End Get
        Set(ByVal Value As Integer)
            _intAssignedToContactID = Value
        End Set
    End Property
    ''' <summary>
    ''' The string setters accept any value, Nothing included. The "" defaults hold only until a
    ''' setter, a load or a copy replaces them.
    ''' </summary>
    Public Property ActionTitle() As String
        Get
            Return _strActionTitle
        End Get
        Set(ByVal Value As String)
            _strActionTitle = Value
        End Set
    End Property
    Public Property ActionDescription() As String
        Get
            Return _strActionDescription
        End Get
        Set(ByVal Value As String)
            _strActionDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Notes and Resolution are the only text fields that GenerateAuditLogs compares when it
    ''' records a task change. Changes to the other strings do not appear in that audit entry.
    ''' </summary>
    Public Property Notes() As String
        Get
            Return _strNotes
        End Get
        Set(ByVal Value As String)
            _strNotes = Value
        End Set
    End Property
    Public Property Resolution() As String
        Get
            Return _strResolution
        End Get
        Set(ByVal Value As String)
            _strResolution = Value
        End Set
    End Property
    Public Property AssignedToCompanyIDGUID() As String
        Get
            Return _strAssignedToCompanyIDGUID
        End Get
        Set(ByVal Value As String)
            _strAssignedToCompanyIDGUID = Value
        End Set
    End Property
    Public Property AssignedToContactIDGUID() As String
        Get
            Return _strAssignedToContactIDGUID
        End Get
        Set(ByVal Value As String)
            _strAssignedToContactIDGUID = Value
        End Set
    End Property
    Public Property AssignedToCompanyName() As String
        Get
            Return _strAssignedToCompanyName
        End Get
        Set(ByVal Value As String)
            _strAssignedToCompanyName = Value
        End Set
    End Property
    Public Property AssignedToFirstName() As String
        Get
            Return _strAssignedToFirstName
        End Get
        Set(ByVal Value As String)
            _strAssignedToFirstName = Value
        End Set
    End Property
    Public Property AssignedToLastName() As String
        Get
            Return _strAssignedToLastName
        End Get
        Set(ByVal Value As String)
            _strAssignedToLastName = Value
        End Set
    End Property
    Public Property AssignedToEmail() As String
        Get
            Return _strAssignedToEmail
        End Get
        Set(ByVal Value As String)
            _strAssignedToEmail = Value
        End Set
    End Property
    Public Property AssignedToUsername() As String
        Get
            Return _strAssignedToUsername
        End Get
        Set(ByVal Value As String)
            _strAssignedToUsername = Value
        End Set
    End Property
    Public Property AssignedToPhone() As String
        Get
            Return _strAssignedToPhone
        End Get
        Set(ByVal Value As String)
            _strAssignedToPhone = Value
        End Set
    End Property
    Public Property AssignedToDivision() As String
        Get
            Return _strAssignedToDivision
        End Get
        Set(ByVal Value As String)
            _strAssignedToDivision = Value
        End Set
    End Property
    Public Property AssignedToDepartment() As String
        Get
            Return _strAssignedToDepartment
        End Get
        Set(ByVal Value As String)
            _strAssignedToDepartment = Value
        End Set
    End Property
    Public Property AssignedToLocation() As String
        Get
            Return _strAssignedToLocation
        End Get
        Set(ByVal Value As String)
            _strAssignedToLocation = Value
        End Set
    End Property
    Public Property AssignedToComputer() As String
        Get
            Return _strAssignedToComputer
        End Get
        Set(ByVal Value As String)
            _strAssignedToComputer = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Loads the template with TemplateID. False when there is none.
    ''' </summary>
    Public Function GetActionTemplateDetails() As Boolean
        ' Stays False unless a row is read, so a missing template and a failed query give the same
        ' answer.
        Dim blnFound As Boolean = False

        Try
            ' Enterprise Library wrapper built from the connection string. The command is
            ' parameterised, so TemplateID is bound as an Int32 and never spliced into the SQL
            ' text.
            Dim db As New SqlDatabase(_strConnectionString)
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT * FROM tbl_ActionTemplates WHERE TemplateID = @TemplateID")
            db.AddInParameter(cmd, "@TemplateID", DbType.Int32, _intTemplateID)
            Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
            ' Only the first row is used; any further matching rows are ignored.
            If objReader.Read Then
                blnFound = True
                ' Fills the 25 task fields. TemplateID and ConnectionString keep their values.
                ReadActionFields(objReader)
            End If
            ' Closed whether or not a row was found.
            objReader.Close()
        Catch ex As Exception
            ' Any failure, whether in the query or in reading a column, reports not found and the
            ' exception is dropped. Fields already read before the failure keep their new values.
            blnFound = False
        End Try

        Return blnFound
    End Function

    ''' <summary>
    ''' Fills the task fields from a tbl_ActionTemplates or tbl_Actions row (NULL gives 0 or "").
    ''' </summary>
    Protected Sub ReadActionFields(ByVal objReader As IDataRecord)
        ' Columns are found by name, not position. SELECT * from either table therefore works, and
        ' extra columns such as CallID are left for the caller to read.
        _intActionTypeID = DBTools.ReadValue(objReader, "ActionTypeID", 0)
        _intActionCustom1ID = DBTools.ReadValue(objReader, "ActionCustom1ID", 0)
        _intActionCustom2ID = DBTools.ReadValue(objReader, "ActionCustom2ID", 0)
        _intActionCustom3ID = DBTools.ReadValue(objReader, "ActionCustom3ID", 0)
        _intActionStatusID = DBTools.ReadValue(objReader, "ActionStatusID", 0)
        _intPercentComplete = DBTools.ReadValue(objReader, "PercentComplete", 0)
        _intRiskID = DBTools.ReadValue(objReader, "RiskID", 0)
        _intAssignedToCompanyID = DBTools.ReadValue(objReader, "AssignedToCompanyID", 0)
        _intAssignedToContactID = DBTools.ReadValue(objReader, "AssignedToContactID", 0)
        _strActionTitle = DBTools.ReadValue(objReader, "ActionTitle", "")
        _strActionDescription = DBTools.ReadValue(objReader, "ActionDescription", "")
        _strNotes = DBTools.ReadValue(objReader, "Notes", "")
        _strResolution = DBTools.ReadValue(objReader, "Resolution", "")
        _strAssignedToCompanyIDGUID = DBTools.ReadValue(objReader, "AssignedToCompanyIDGUID", "")
        _strAssignedToContactIDGUID = DBTools.ReadValue(objReader, "AssignedToContactIDGUID", "")
        _strAssignedToCompanyName = DBTools.ReadValue(objReader, "AssignedToCompanyName", "")
        _strAssignedToFirstName = DBTools.ReadValue(objReader, "AssignedToFirstName", "")
        _strAssignedToLastName = DBTools.ReadValue(objReader, "AssignedToLastName", "")
        _strAssignedToEmail = DBTools.ReadValue(objReader, "AssignedToEmail", "")
        _strAssignedToUsername = DBTools.ReadValue(objReader, "AssignedToUsername", "")
        _strAssignedToPhone = DBTools.ReadValue(objReader, "AssignedToPhone", "")
        _strAssignedToDivision = DBTools.ReadValue(objReader, "AssignedToDivision", "")
        _strAssignedToDepartment = DBTools.ReadValue(objReader, "AssignedToDepartment", "")
        _strAssignedToLocation = DBTools.ReadValue(objReader, "AssignedToLocation", "")
        _strAssignedToComputer = DBTools.ReadValue(objReader, "AssignedToComputer", "")
    End Sub

    ''' <summary>
    ''' The task fields as tbl_Actions columns, for saving.
    ''' </summary>
    Protected Sub AddActionFields(ByVal objColumns As List(Of KeyValuePair(Of String, Object)))
        ' Pairs are appended, not replaced. The caller's list already holds its own key and
        ' table-specific columns, and SetCallActionDetails adds these after them. A field added to
        ' this class needs a line here, in ReadActionFields and in CopyActionFields, or it will
        ' not survive a save, load or copy.
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionTypeID", _intActionTypeID))
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionCustom1ID", _intActionCustom1ID))
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionCustom2ID", _intActionCustom2ID))
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionCustom3ID", _intActionCustom3ID))
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionStatusID", _intActionStatusID))
        objColumns.Add(New KeyValuePair(Of String, Object)("PercentComplete", _intPercentComplete))
        objColumns.Add(New KeyValuePair(Of String, Object)("RiskID", _intRiskID))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToCompanyID", _intAssignedToCompanyID))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToContactID", _intAssignedToContactID))
        ' Strings go in as held. A property set to Nothing is passed on as Nothing, since these
        ' lines add no "" fallback.
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionTitle", _strActionTitle))
        objColumns.Add(New KeyValuePair(Of String, Object)("ActionDescription", _strActionDescription))
        objColumns.Add(New KeyValuePair(Of String, Object)("Notes", _strNotes))
        objColumns.Add(New KeyValuePair(Of String, Object)("Resolution", _strResolution))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToCompanyIDGUID", _strAssignedToCompanyIDGUID))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToContactIDGUID", _strAssignedToContactIDGUID))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToCompanyName", _strAssignedToCompanyName))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToFirstName", _strAssignedToFirstName))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToLastName", _strAssignedToLastName))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToEmail", _strAssignedToEmail))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToUsername", _strAssignedToUsername))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToPhone", _strAssignedToPhone))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToDivision", _strAssignedToDivision))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToDepartment", _strAssignedToDepartment))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToLocation", _strAssignedToLocation))
        objColumns.Add(New KeyValuePair(Of String, Object)("AssignedToComputer", _strAssignedToComputer))
    End Sub

    ''' <summary>
    ''' Copies the task fields of another task or template into this one.
    ''' </summary>
    Protected Sub CopyActionFields(ByVal oSource As ActionTemplateDetails)
        ' Private fields of oSource are readable here because it is the same class. Any subclass
        ' instance, such as a CallActionDetails, can be the source, but only these 25 base fields
        ' move. A Nothing oSource throws at this first line, before any field has changed.
        _intActionTypeID = oSource._intActionTypeID
        _intActionCustom1ID = oSource._intActionCustom1ID
        _intActionCustom2ID = oSource._intActionCustom2ID
        _intActionCustom3ID = oSource._intActionCustom3ID
        _intActionStatusID = oSource._intActionStatusID
        _intPercentComplete = oSource._intPercentComplete
        _intRiskID = oSource._intRiskID
        _intAssignedToCompanyID = oSource._intAssignedToCompanyID
        _intAssignedToContactID = oSource._intAssignedToContactID
        ' Strings are shared references. Because .NET strings are immutable, later changes to
        ' either object's text do not affect the other.
        _strActionTitle = oSource._strActionTitle
        _strActionDescription = oSource._strActionDescription
        _strNotes = oSource._strNotes
        _strResolution = oSource._strResolution
        _strAssignedToCompanyIDGUID = oSource._strAssignedToCompanyIDGUID
        _strAssignedToContactIDGUID = oSource._strAssignedToContactIDGUID
        _strAssignedToCompanyName = oSource._strAssignedToCompanyName
        _strAssignedToFirstName = oSource._strAssignedToFirstName
        _strAssignedToLastName = oSource._strAssignedToLastName
        _strAssignedToEmail = oSource._strAssignedToEmail
        _strAssignedToUsername = oSource._strAssignedToUsername
        _strAssignedToPhone = oSource._strAssignedToPhone
        _strAssignedToDivision = oSource._strAssignedToDivision
        _strAssignedToDepartment = oSource._strAssignedToDepartment
        _strAssignedToLocation = oSource._strAssignedToLocation
        _strAssignedToComputer = oSource._strAssignedToComputer
    End Sub

End Class
