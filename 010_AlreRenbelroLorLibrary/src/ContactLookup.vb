Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Finds the sender of a mail in a contact database, through the queries the mail-in service is
''' configured with. Their columns CField1 .. CField9 (company, first name, last name, phone,
''' division, department, location, computer, username), CompanyIDGUID and ContactIDGUID fill
''' the fields of the same names; a column the query lacks leaves its field as it was.
''' </summary>
Public Class ContactLookup
    Private _strConnectionString As String
    Private _strContactLookupQuery As String = ""
    Private _strDomainLookupQuery As String = ""
    Private _intNumRecords As Integer
    Private _strErrorMsg As String = ""
    Private _strCField(9) As String
    Private _strCompanyIDGUID As String = ""
    Private _strContactIDGUID As String = ""

    Public Sub New()
        For i As Integer = 1 To 9
            _strCField(i) = ""
        Next
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Property ContactLookupQuery() As String
        Get
            Return _strContactLookupQuery
        End Get
        Set(ByVal Value As String)
            _strContactLookupQuery = Value
        End Set
    End Property

    Public Property DomainLookupQuery() As String
        Get
            Return _strDomainLookupQuery
        End Get
        Set(ByVal Value As String)
            _strDomainLookupQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' The rows the last lookup found.
    ''' </summary>
    Public ReadOnly Property NumRecords() As Integer
        Get
            Return _intNumRecords
        End Get
    End Property

    ''' <summary>
    ''' Why the last lookup failed, or "".
    ''' </summary>
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _strErrorMsg
        End Get
    End Property

    Public Property CompanyIDGUID() As String
        Get
            Return _strCompanyIDGUID
        End Get
        Set(ByVal Value As String)
            _strCompanyIDGUID = Value
        End Set
    End Property

    Public Property ContactIDGUID() As String
        Get
            Return _strContactIDGUID
        End Get
        Set(ByVal Value As String)
            _strContactIDGUID = Value
        End Set
    End Property

    Public Property CField1() As String
        Get
            Return _strCField(1)
        End Get
        Set(ByVal Value As String)
            _strCField(1) = Value
        End Set
    End Property

    Public Property CField2() As String
        Get
            Return _strCField(2)
        End Get
        Set(ByVal Value As String)
            _strCField(2) = Value
        End Set
    End Property

    Public Property CField3() As String
        Get
            Return _strCField(3)
        End Get
        Set(ByVal Value As String)
            _strCField(3) = Value
        End Set
    End Property

    Public Property CField4() As String
        Get
            Return _strCField(4)
        End Get
        Set(ByVal Value As String)
            _strCField(4) = Value
        End Set
    End Property

    Public Property CField5() As String
        Get
            Return _strCField(5)
        End Get
        Set(ByVal Value As String)
            _strCField(5) = Value
        End Set
    End Property

    Public Property CField6() As String
        Get
            Return _strCField(6)
        End Get
        Set(ByVal Value As String)
            _strCField(6) = Value
        End Set
    End Property

    Public Property CField7() As String
        Get
            Return _strCField(7)
        End Get
        Set(ByVal Value As String)
            _strCField(7) = Value
        End Set
    End Property

    Public Property CField8() As String
        Get
            Return _strCField(8)
        End Get
        Set(ByVal Value As String)
            _strCField(8) = Value
        End Set
    End Property

    Public Property CField9() As String
        Get
            Return _strCField(9)
        End Get
        Set(ByVal Value As String)
            _strCField(9) = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs ContactLookupQuery. True when exactly one contact matched; its values are then in
    ''' the fields.
    ''' </summary>
    Public Function LookupContact() As Boolean
        Return RunLookup(_strContactLookupQuery)
    End Function

    ''' <summary>
    ''' Runs DomainLookupQuery. True when exactly one company matched.
    ''' </summary>
    Public Function LookupDomain() As Boolean
        Return RunLookup(_strDomainLookupQuery)
    End Function

    Private Function RunLookup(ByVal strSQL As String) As Boolean
        Dim objTable As DataTable

        _intNumRecords = 0
        _strErrorMsg = ""
        Try
            Dim db As New SqlDatabase(_strConnectionString)
            objTable = db.ExecuteDataSet(CommandType.Text, strSQL).Tables(0)
            _intNumRecords = objTable.Rows.Count
            If _intNumRecords <> 1 Then Return False
            For i As Integer = 1 To 9
                _strCField(i) = RowText(objTable, "CField" & i, _strCField(i))
            Next
            _strCompanyIDGUID = RowText(objTable, "CompanyIDGUID", _strCompanyIDGUID)
            _strContactIDGUID = RowText(objTable, "ContactIDGUID", _strContactIDGUID)
        Catch ex As Exception
            _strErrorMsg = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' The first row's value of the column (NULL gives ""), or strDefault when there is no such
    ''' column.
    ''' </summary>
    Private Shared Function RowText(ByVal objTable As DataTable, ByVal strColumn As String, ByVal strDefault As String) As String
        If Not objTable.Columns.Contains(strColumn) Then Return strDefault
        If IsDBNull(objTable.Rows(0)(strColumn)) Then Return ""
        Return CStr(objTable.Rows(0)(strColumn))
    End Function
End Class
