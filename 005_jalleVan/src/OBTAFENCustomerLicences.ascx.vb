''' <summary>
''' Shows and saves one record of five licence text fields (Building, Plumbing, Gas, Electrical,
''' EcoSmart) in tbl_OBTAFENLicenses, keyed by a parent GUID and a parent type number. The hosting
''' page must set ConnectionString and ParentID before Load runs. On a postback, Page_Load saves the
''' posted values first and then reloads them from the database, so the form shows what was stored.
''' The save path calls LoadControlData(False) only to learn whether a row exists, and uses that to
''' choose UPDATE or INSERT. When ParentID is Guid.Empty, nothing is read or written.
''' </summary>
Public Class OBTAFENCustomerLicences
    Inherits velveRex.ModuleControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private _intRegion As Integer = 0
    Private _strConnect As String = ""
    ''' <summary>
    ''' Guid.Empty is the "no record" marker: both SaveControlData and Page_Load skip all database
    ''' work while it holds.
    ''' </summary>
    Private _guidParentID As Guid = System.Guid.Empty
    ''' <summary>
    ''' Defaults to 1 and, together with ParentID, selects the row in every query.
    ''' </summary>
    Private _intParentTypeID As Integer = 1
    ''' <summary>
    ''' Shared scratch buffer for SQL text. LoadControlData overwrites it, so SaveControlData must
    ''' build its own statement only after the existence check returns.
    ''' </summary>
    Private strSQL As String = ""

    Public Property Region() As Integer
        Get
            Return _intRegion
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _strConnect
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property

    Public Property ParentID() As Guid
        Get
            Return _guidParentID
        End Get
        Set(ByVal Value As Guid)
            _guidParentID = Value
        End Set
    End Property

    Public Property ParentTypeID() As Integer
        Get
            Return _intParentTypeID
        End Get
        Set(ByVal Value As Integer)
            _intParentTypeID = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Me.Page.IsPostBack Then
            ' Saving comes before loading, so the LoadControlData call below reads back the row
            ' that was just written.
            SaveControlData()
        End If
        If Not _guidParentID.Equals(System.Guid.Empty) Then
            LoadControlData()
        End If
        ' Binds the whole page, not only this control, after the fields are filled.
        Me.Page.DataBind()
    End Sub

    Public Sub SaveControlData()
        Dim strFields As String = ""
        Dim strValues As String = ""

        ' Seven slots (0 to 6). The UPDATE path fills only 0 to 4; slots 5 and 6 are set only for
        ' an INSERT, where ParentID and ParentTypeID become column values.
        Dim parameters(6) As SqlClient.SqlParameter
        If Not _guidParentID.Equals(System.Guid.Empty) Then
            parameters(0) = New SqlClient.SqlParameter("@Building", SqlDbType.NVarChar, 100, "Building")
            parameters(0).Value = txtBuilding.Value
            parameters(1) = New SqlClient.SqlParameter("@Plumbing", SqlDbType.NVarChar, 100, "Plumbing")
            parameters(1).Value = txtPlumbing.Value
            parameters(2) = New SqlClient.SqlParameter("@Gas", SqlDbType.NVarChar, 100, "Gas")
            parameters(2).Value = txtGas.Value
            parameters(3) = New SqlClient.SqlParameter("@Electrical", SqlDbType.NVarChar, 100, "Electrical")
            parameters(3).Value = txtElectrical.Value
            parameters(4) = New SqlClient.SqlParameter("@EcoSmart", SqlDbType.NVarChar, 100, "EcoSmart")
            parameters(4).Value = txtEcoSmart.Value

            ' Passing False leaves the posted text box values untouched. The call only reports
            ' whether a matching row exists, which decides between updating it and inserting a new
            ' one.
            If LoadControlData(False) Then
                ' Every licence column is overwritten with the posted text, including empty
                ' strings; the row is matched on ParentID and ParentTypeID.
                strSQL = "UPDATE tbl_OBTAFENLicenses SET " & _
                "Building = @Building, " & _
                "Plumbing = @Plumbing, " & _
                "Gas = @Gas, " & _
                "Electrical = @Electrical, " & _
                "EcoSmart = @EcoSmart " & _
                "WHERE ParentID = '" + _guidParentID.ToString + "' " & _
                " AND ParentTypeID = " & _intParentTypeID
            Else
                ' A new row needs the parent keys as columns, so they are added here as @ParentID
                ' and @ParentTypeID.
                strFields = "(Building, Plumbing, Gas, Electrical, EcoSmart, ParentID, ParentTypeID)"
                strValues = "(@Building, @Plumbing, @Gas, @Electrical, @EcoSmart, @ParentID, @ParentTypeID)"
                parameters(5) = New SqlClient.SqlParameter("@ParentID", SqlDbType.UniqueIdentifier, 16, "ParentID")
                parameters(5).Value = _guidParentID
                parameters(6) = New SqlClient.SqlParameter("@ParentTypeID", SqlDbType.Int, 4, "ParentTypeID")
                parameters(6).Value = _intParentTypeID
                strSQL = "INSERT INTO tbl_OBTAFENLicenses " & strFields & " Values " & strValues
            End If
            Dim intRows As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(_strConnect, CommandType.Text, strSQL, parameters)

        End If

    End Sub

    ''' <summary>
    ''' Returns True when a row for ParentID and ParentTypeID exists, reading only the first row.
    ''' With blnSetData True, each non-null column is copied into its text box. A null column leaves
    ''' the box with its current value, for example the value just posted.
    ''' </summary>
    Public Function LoadControlData(Optional ByVal blnSetData As Boolean = True) As Boolean
        Dim blnFound As Boolean = False
        strSQL = "Select * From tbl_OBTAFENLicenses Where ParentID = '" & _guidParentID.ToString & "' " & _
        "And ParentTypeID = " & _intParentTypeID
        Dim drLicences As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(_strConnect, CommandType.Text, strSQL)
        If drLicences.Read Then
            blnFound = True
            If blnSetData Then

                If Not IsDBNull(drLicences.Item("Building")) Then
                    txtBuilding.Value = drLicences.Item("Building")
                End If
                If Not IsDBNull(drLicences.Item("Gas")) Then
                    txtGas.Value = drLicences.Item("Gas")
                End If
                If Not IsDBNull(drLicences.Item("EcoSmart")) Then
                    txtEcoSmart.Value = drLicences.Item("EcoSmart")
                End If
                If Not IsDBNull(drLicences.Item("Plumbing")) Then
                    txtPlumbing.Value = drLicences.Item("Plumbing")
                End If
                If Not IsDBNull(drLicences.Item("Electrical")) Then
                    txtElectrical.Value = drLicences.Item("Electrical")
                End If
            End If
        End If
        ' Closing the reader here, before returning, releases the connection that SqlHelper opened
        ' for it.
        drLicences.Close()
        drLicences = Nothing
        Return blnFound
    End Function

End Class
