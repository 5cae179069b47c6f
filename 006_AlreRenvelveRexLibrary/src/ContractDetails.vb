' Keeps one row of tbl_VCRMContracts in private fields exposed as properties. Get_ContractDetails
' loads the row for the current ContractID, and Set_ContractDetails writes the fields back,
' calling IsUpdate first to choose between an UPDATE and an INSERT. Get_Next_ContractID bumps a
' shared counter row and returns the new number; it does not assign it to ContractID, so the
' caller does that. Every database method builds its own SqlDatabase from ConnectionString and
' keys on ContractID, so both must be set before any of them is called. A Date field left at its
' default value is written as NULL.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

Public Class ContractDetails

#Region " Private Variables "
    ''' <summary>
    ''' Read by every database method to build a new SqlDatabase on each call, so it must be set
    ''' before the first load, save, existence check or counter call.
    ''' </summary>
    Private _strConnectionString As String

    ''' <summary>
    ''' The single key for the whole class: the load, the existence check, the UPDATE's WHERE clause
    ''' and the INSERT's ContractID column all use this value.
    ''' </summary>
    Private _intContractID As Integer
    Private _strContractNum As String
    ''' <summary>
    ''' Filled only by Get_ContractDetails; the INSERT writes the current time for DateEntered
    ''' instead of this field, and the UPDATE never touches that column.
    ''' </summary>
    Private _datDateEntered As Date
    ''' <summary>
    ''' Filled only by Get_ContractDetails; both save paths send the current time for LastUpdated,
    ''' never this field.
    ''' </summary>
    Private _datLastUpdated As Date
    ''' <summary>
    ''' Sent only on the INSERT path; an UPDATE leaves the stored CreatedBy as it was.
    ''' </summary>
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer
    ''' <summary>
    ''' An unset Guid field holds Guid.Empty, and the save paths send it as that value, not as NULL.
    ''' </summary>
    Private _guidContactID As Guid
    Private _guidOrganizationID As Guid
    Private _strContractTitle As String
    Private _intContractTypeID As Integer
    Private _intContractStatusID As Integer
    Private _strPONumber As String
    Private _strInvoiceNumber As String
    Private _datStartDate As Date
    Private _datEndDate As Date
    Private _intNotifyDays As Integer
    Private _dblContractAmount As Double   ' Money
    Private _intOwnerID As Integer
    ''' <summary>
    ''' Read-only text built by a subquery in Get_Contract Details from the user matching OwnerID;
    ''' neither save path writes it.
    ''' </summary>
    Private _strOwnerName As String
    Private _intSignedByID As Integer
    ''' <summary>
    ''' Built like the owner name, from the user matching SignedByID, and likewise never saved.
    ''' </summary>
    Private _strSignedByName As String
    Private _strDescription As String
    Private _strNotes As String
    Private _dblMonthlyCost As Double   ' Money
    Private _dblCurrentCost As Double   ' Money
    Private _dblDiscount As Double
    ''' <summary>
    ''' A Date left at its default (0001-01-01) means "no date" here: both save paths send NULL for
    ''' it instead of a value.
    ''' </summary>
    Private _datRevDate As Date
    Private _intRevNDays As Integer
    Private _datPriceRevDate As Date
    Private _intPriceRevNDays As Integer
    Private _datInsCertDate As Date
    Private _intInsCertNDays As Integer
    Private _strTerms As String
    Private _strTermination As String
    Private _strLicense As String
    Private _strOwnership As String
    Private _strWarranty As String
    Private _strConfidentiality As String
    Private _strIndemnification As String

#End Region

#Region " Properties "

    ''' <summary>
    ''' Must be assigned before any other member touches the database, since each of them opens its
    ''' own SqlDatabase from it.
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
    ''' Choose this before calling Get_ContractDetails, IsUpdate or Set_ContractDetails; for a new
    ''' record, Get_Next_ContractID is the source of fresh numbers shown in this class.
    ''' </summary>
    Public Property ContractID() As Integer
        Get
            Return _intContractID
        End Get
        Set(ByVal Value As Integer)
            _intContractID = Value
        End Set
    End Property

    Public Property ContractNum() As String
        Get
            Return _strContractNum
        End Get
        Set(ByVal Value As String)
            _strContractNum = Value
        End Set
    End Property
    ''' <summary>
    ''' No setter, so a caller can only learn this value by loading the row.
    ''' </summary>
    Public ReadOnly Property DateEntered() As Date
        Get
            Return _datDateEntered
        End Get
    End Property
    ''' <summary>
    ''' No setter; a save stamps the current time in the database without refreshing this field.
    ''' </summary>
    Public ReadOnly Property LastUpdated() As Date
        Get
            Return _datLastUpdated
        End Get
    End Property
    Public Property CreatedBy() As Integer
        Get
            Return _intCreatedBy
        End Get
        Set(ByVal Value As Integer)
            _intCreatedBy = Value
        End Set
    End Property
    Public Property LastUpdatedBy() As Integer
        Get
            Return _intLastUpdatedBy
        End Get
        Set(ByVal Value As Integer)
            _intLastUpdatedBy = Value
        End Set
    End Property
    Public Property ContactID() As Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property
    Public Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property
    Public Property ContractTitle() As String
        Get
            Return _strContractTitle
        End Get
        Set(ByVal Value As String)
            _strContractTitle = Value
        End Set
    End Property
    Public Property ContractTypeID() As Integer
        Get
            Return _intContractTypeID
        End Get
        Set(ByVal Value As Integer)
            _intContractTypeID = Value
        End Set
    End Property
    Public Property ContractStatusID() As Integer
        Get
            Return _intContractStatusID
        End Get
        Set(ByVal Value As Integer)
            _intContractStatusID = Value
        End Set
    End Property
    Public Property PONumber() As String
        Get
            Return _strPONumber
        End Get
        Set(ByVal Value As String)
            _strPONumber = Value
        End Set
    End Property
    Public Property InvoiceNumber() As String
        Get
            Return _strInvoiceNumber
        End Get
        Set(ByVal Value As String)
            _strInvoiceNumber = Value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            Return _datStartDate
        End Get
        Set(ByVal Value As Date)
            _datStartDate = Value
        End Set
    End Property
    Public Property EndDate() As Date
        Get
            Return _datEndDate
        End Get
        Set(ByVal Value As Date)
            _datEndDate = Value
        End Set
    End Property
    Public Property NotifyDays() As Integer
        Get
            Return _intNotifyDays
        End Get
        Set(ByVal Value As Integer)
            _intNotifyDays = Value
        End Set
    End Property
    Public Property ContractAmount() As Double
        Get
            Return _dblContractAmount
        End Get
        Set(ByVal Value As Double)
            _dblContractAmount = Value
        End Set
    End Property
    Public Property OwnerID() As Integer
        Get
            Return _intOwnerID
        End Get
        Set(ByVal Value As Integer)
            _intOwnerID = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only because it comes from tbl_Users through the load query; change OwnerID to change
    ''' the owner.
    ''' </summary>
    Public ReadOnly Property OwnerName() As String
        Get
            Return _strOwnerName
        End Get
    End Property
    Public Property SignedByID() As Integer
        Get
            Return _intSignedByID
        End Get
        Set(ByVal Value As Integer)
            _intSignedByID = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only for the same reason as OwnerName, derived from SignedByID at load time.
    ''' </summary>
    Public ReadOnly Property SignedByName() As String
        Get
            Return _strSignedByName
        End Get
    End Property
    Public Property Description() As String
        Get
            Return _strDescription
        End Get
        Set(ByVal Value As String)
            _strDescription = Value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return _strNotes
        End Get
        Set(ByVal Value As String)
            _strNotes = Value
        End Set
    End Property
    Public Property MonthlyCost() As Double
        Get
            Return _dblMonthlyCost
        End Get
        Set(ByVal Value As Double)
            _dblMonthlyCost = Value
        End Set
    End Property
    Public Property CurrentCost() As Double
        Get
            Return _dblCurrentCost
        End Get
        Set(ByVal Value As Double)
            _dblCurrentCost = Value
        End Set
    End Property
    Public Property Discount() As Double
        Get
            Return _dblDiscount
        End Get
        Set(ByVal Value As Double)
            _dblDiscount = Value
        End Set
    End Property
    Public Property RevDate() As Date
        Get
            Return _datRevDate
        End Get
        Set(ByVal Value As Date)
            _datRevDate = Value
        End Set
    End Property
    Public Property RevNDays() As Integer
        Get
            Return _intRevNDays
        End Get
        Set(ByVal Value As Integer)
            _intRevNDays = Value
        End Set
    End Property
    Public Property PriceRevDate() As Date
        Get
            Return _datPriceRevDate
        End Get
        Set(ByVal Value As Date)
            _datPriceRevDate = Value
        End Set
    End Property
    Public Property PriceRevNDays() As Integer
        Get
            Return _intPriceRevNDays
        End Get
        Set(ByVal Value As Integer)
            _intPriceRevNDays = Value
        End Set
    End Property
    Public Property InsCertDate() As Date
        Get
            Return _datInsCertDate
        End Get
        Set(ByVal Value As Date)
            _datInsCertDate = Value
        End Set
    End Property
    Public Property InsCertNDays() As Integer
        Get
            Return _intInsCertNDays
        End Get
        Set(ByVal Value As Integer)
            _intInsCertNDays = Value
        End Set
    End Property
    Public Property Terms() As String
        Get
            Return _strTerms
        End Get
        Set(ByVal Value As String)
            _strTerms = Value
        End Set
    End Property
    Public Property Termination() As String
        Get
            Return _strTermination
        End Get
        Set(ByVal Value As String)
            _strTermination = Value
        End Set
    End Property
    Public Property License() As String
        Get
            Return _strLicense
        End Get
        Set(ByVal Value As String)
            _strLicense = Value
        End Set
    End Property
    Public Property Ownership() As String
        Get
            Return _strOwnership
        End Get
        Set(ByVal Value As String)
            _strOwnership = Value
        End Set
    End Property
    Public Property Warranty() As String
        Get
            Return _strWarranty
        End Get
        Set(ByVal Value As String)
            _strWarranty = Value
        End Set
    End Property
    Public Property Confidentiality() As String
        Get
            Return _strConfidentiality
        End Get
        Set(ByVal Value As String)
            _strConfidentiality = Value
        End Set
    End Property
    Public Property Indemnification() As String
        Get
            Return _strIndemnification
        End Get
        Set(ByVal Value As String)
            _strIndemnification = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True when a row with the current ContractID is found and copies its columns into the
    ''' fields; returns False and leaves every field untouched when no row matches.
    ''' </summary>
    Public Function Get_ContractDetails(ByVal NameDisplayMode As Integer) As Boolean

        Dim blnAns As Boolean = False

        Dim drdReader As SqlDataReader

        Dim objDb As SqlDatabase
        Dim cmdDBCommand As DbCommand
        Dim strSQL As String

        ' Mode 1 builds names as "FirstName LastName"; any other value, including 0 or a negative
        ' number, gives "LastName, FirstName". A user named Ann Lee therefore shows as "Ann Lee"
        ' or "Lee, Ann". A NULL FirstName or LastName makes the whole concatenation NULL under SQL
        ' Server's default null-concatenation setting.
        If NameDisplayMode = 1 Then ' FirstName LastName
            strSQL = "SELECT *, " & _
                       "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.OwnerID) As OwnerName, " & _
                       "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.SignedByID) As SignedByName " & _
                       "FROM tbl_VCRMContracts WHERE ContractID = @ContractID"
        Else
            strSQL = "SELECT *, " & _
                       "(SELECT LastName + ', ' + FirstName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.OwnerID) As OwnerName, " & _
                       "(SELECT LastName + ', ' + FirstName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.SignedByID) As SignedByName " & _
                       "FROM tbl_VCRMContracts WHERE ContractID = @ContractID"
        End If

        ' A new SqlDatabase is built from the connection string on every call; no connection is
        ' shared with the other methods.
        objDb = New SqlDatabase(_strConnectionString)
        cmdDBCommand = objDb.GetSqlStringCommand(strSQL)
        ' The ContractID value is passed as a typed Int parameter and bound to @ContractID in the
        ' query text, rather than being pasted into the SQL string.
        objDb.AddInParameter(cmdDBCommand, "ContractID", SqlDbType.Int, _intContractID)
        drdReader = objDb.ExecuteReader(cmdDBCommand)

        ' Only the first returned row is read; any further rows are ignored.
        If drdReader.Read() Then
            blnAns = True

            ' Each column is copied only when it is not NULL, so a NULL column keeps whatever the
            ' field already held. On an instance that is reused, values from an earlier contract
            ' or from the caller can survive the load.
            If Not IsDBNull(drdReader("ContractNum")) Then _strContractNum = CStr(drdReader("ContractNum"))
            If Not IsDBNull(drdReader("DateEntered")) Then _datDateEntered = CDate(drdReader("DateEntered"))
            If Not IsDBNull(drdReader("LastUpdated")) Then _datLastUpdated = CDate(drdReader("LastUpdated"))
            If Not IsDBNull(drdReader("CreatedBy")) Then _intCreatedBy = CInt(drdReader("CreatedBy"))
            If Not IsDBNull(drdReader("LastUpdatedBy")) Then _intLastUpdatedBy = CInt(drdReader("LastUpdatedBy"))

            ' Assigned without a conversion function, which relies on the column value already
            ' being a Guid.
            If Not IsDBNull(drdReader("ContactID")) Then _guidContactID = drdReader("ContactID")
            If Not IsDBNull(drdReader("OrganizationID")) Then _guidOrganizationID = drdReader("OrganizationID")

            If Not IsDBNull(drdReader("ContractTitle")) Then _strContractTitle = CStr(drdReader("ContractTitle"))
            If Not IsDBNull(drdReader("ContractTypeID")) Then _intContractTypeID = CInt(drdReader("ContractTypeID"))
            If Not IsDBNull(drdReader("ContractStatusID")) Then _intContractStatusID = CInt(drdReader("ContractStatusID"))

            If Not IsDBNull(drdReader("PONumber")) Then _strPONumber = CStr(drdReader("PONumber"))
            If Not IsDBNull(drdReader("InvoiceNumber")) Then _strInvoiceNumber = CStr(drdReader("InvoiceNumber"))

            If Not IsDBNull(drdReader("StartDate")) Then _datStartDate = CDate(drdReader("StartDate"))
            If Not IsDBNull(drdReader("EndDate")) Then _datEndDate = CDate(drdReader("EndDate"))
            If Not IsDBNull(drdReader("NotifyDays")) Then _intNotifyDays = CInt(drdReader("NotifyDays"))

            ' The column is read through CDbl, so a money value becomes a Double in memory and
            ' goes back as SqlDbType.Money on save.
            If Not IsDBNull(drdReader("ContractAmount")) Then _dblContractAmount = CDbl(drdReader("ContractAmount"))

            If Not IsDBNull(drdReader("OwnerID")) Then _intOwnerID = CInt(drdReader("OwnerID"))
            ' OwnerName is the alias of the subquery, not a table column; if no user matches
            ' OwnerID, the subquery yields NULL and the field keeps its previous value.
            If Not IsDBNull(drdReader("OwnerName")) Then _strOwnerName = CStr(drdReader("OwnerName"))

            If Not IsDBNull(drdReader("SignedByID")) Then _intSignedByID = CInt(drdReader("SignedByID"))
            If Not IsDBNull(drdReader("SignedByName")) Then _strSignedByName = CStr(drdReader("SignedByName"))

            If Not IsDBNull(drdReader("Description")) Then _strDescription = CStr(drdReader("Description"))
            If Not IsDBNull(drdReader("Notes")) Then _strNotes = CStr(drdReader("Notes"))

            If Not IsDBNull(drdReader("MonthlyCost")) Then _dblMonthlyCost = CDbl(drdReader("MonthlyCost"))
            If Not IsDBNull(drdReader("CurrentCost")) Then _dblCurrentCost = CDbl(drdReader("CurrentCost"))
            If Not IsDBNull(drdReader("Discount")) Then _dblDiscount = CDbl(drdReader("Discount"))

            If Not IsDBNull(drdReader("RevDate")) Then _datRevDate = CDate(drdReader("RevDate"))
            If Not IsDBNull(drdReader("RevNDays")) Then _intRevNDays = CInt(drdReader("RevNDays"))

            If Not IsDBNull(drdReader("PriceRevDate")) Then _datPriceRevDate = CDate(drdReader("PriceRevDate"))
            ' The value passes through its string form before CInt, so a stored 30 becomes "30"
            ' and then 30; any value whose text CInt cannot parse raises an exception here.
            If Not IsDBNull(drdReader("PriceRevNDays")) Then _intPriceRevNDays = CInt(CStr(drdReader("PriceRevNDays")))
            If Not IsDBNull(drdReader("InsCertDate")) Then _datInsCertDate = CDate(drdReader("InsCertDate"))
            If Not IsDBNull(drdReader("InsCertNDays")) Then _intInsCertNDays = CInt(drdReader("InsCertNDays"))

            If Not IsDBNull(drdReader("Terms")) Then _strTerms = CStr(drdReader("Terms"))
            If Not IsDBNull(drdReader("Termination")) Then _strTermination = CStr(drdReader("Termination"))
            If Not IsDBNull(drdReader("License")) Then _strLicense = CStr(drdReader("License"))
            If Not IsDBNull(drdReader("Ownership")) Then _strOwnership = CStr(drdReader("Ownership"))
            If Not IsDBNull(drdReader("Warranty")) Then _strWarranty = CStr(drdReader("Warranty"))
            If Not IsDBNull(drdReader("Confidentiality")) Then _strConfidentiality = CStr(drdReader("Confidentiality"))
            If Not IsDBNull(drdReader("Indemnification")) Then _strIndemnification = CStr(drdReader("Indemnification"))

        End If

        ' The reader is closed before returning so its connection is not held open after the load.
        drdReader.Close()

        drdReader = Nothing
        objDb = Nothing

        Return blnAns

    End Function


    ''' <summary>
    ''' Writes every editable field back in one statement. It runs IsUpdate first, as a separate
    ''' query, and uses the result to choose UPDATE for an existing ContractID or INSERT for a new
    ''' one.
    ''' </summary>
    Public Sub Set_ContractDetails()

        Dim intReturn As Integer
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim cmdDBCommand As DbCommand
        Dim strSQL As String
        Dim strValues As String

        ' The decision rests on the ContractID value at the moment of the call. If a row with that
        ' ID already exists, the INSERT branch is never taken.
        If IsUpdate() Then   ' UPDATE
            strSQL = "Update tbl_VCRMContracts " & _
                     "Set " & _
                     "ContractNum = @ContractNum, " & _
                     "ContactID = @ContactID, " & _
                     "OrganizationID = @OrganizationID, " & _
                     "ContractTitle = @ContractTitle, " & _
                     "ContractTypeID = @ContractTypeID, " & _
                     "ContractStatusID = @ContractStatusID, " & _
                     "PONumber = @PONumber, " & _
                     "InvoiceNumber = @InvoiceNumber, " & _
                     "StartDate = @StartDate, " & _
                     "EndDate = @EndDate, " & _
                     "NotifyDays = @NotifyDays, " & _
                     "ContractAmount = @ContractAmount, " & _
                     "OwnerID = @OwnerID, " & _
                     "SignedByID = @SignedByID, " & _
                     "Description = @Description, " & _
                     "Notes = @Notes, " & _
                     "MonthlyCost = @MonthlyCost, " & _
                     "CurrentCost = @CurrentCost, " & _
                     "Discount = @Discount, " & _
                     "RevDate = @RevDate, " & _
                     "RevNDays = @RevNDays, " & _
                     "PriceRevDate = @PriceRevDate, " & _
                     "PriceRevNDays = @PriceRevNDays, " & _
                     "InsCertDate = @InsCertDate, " & _
                     "InsCertNDays = @InsCertNDays, " & _
                     "Terms = @Terms, " & _
                     "Termination = @Termination, " & _
                     "License = @License, " & _
                     "Ownership = @Ownership, " & _
                     "Warranty = @Warranty, " & _
                     "Confidentiality = @Confidentiality, " & _
                     "Indemnification = @Indemnification, " & _
                     "LastUpdated = @LastUpdated, " & _
                     "LastUpdatedBy = @LastUpdatedBy " & _
                     " Where ContractID = @ContractID"
            ' Parameter values are read mostly from the private fields. ContactID, OrganizationID,
            ' ContractTitle and ContractID go through their property getters, which return the
            ' same fields.
            cmdDBCommand = objDB.GetSqlStringCommand(strSQL)
            objDB.AddInParameter(cmdDBCommand, "ContractNum", SqlDbType.NVarChar, _strContractNum)
            objDB.AddInParameter(cmdDBCommand, "ContactID", SqlDbType.UniqueIdentifier, ContactID)
            objDB.AddInParameter(cmdDBCommand, "OrganizationID", SqlDbType.UniqueIdentifier, OrganizationID)
            objDB.AddInParameter(cmdDBCommand, "ContractTitle", SqlDbType.NVarChar, ContractTitle)
            objDB.AddInParameter(cmdDBCommand, "ContractTypeID", SqlDbType.Int, _intContractTypeID)
            objDB.AddInParameter(cmdDBCommand, "ContractStatusID", SqlDbType.Int, _intContractStatusID)
            objDB.AddInParameter(cmdDBCommand, "PONumber", SqlDbType.NVarChar, _strPONumber)
            objDB.AddInParameter(cmdDBCommand, "InvoiceNumber", SqlDbType.NVarChar, _strInvoiceNumber)

            ' Only the date part is compared, so a field left at its default, or set to any time
            ' on 0001-01-01, is sent as DBNull. Other dates go as text in the "yyyy/MM/dd
            ' HH:mm:ss" pattern, which drops fractions of a second. In .NET custom formats the
            ' slash is replaced by the current culture's date separator.
            If Format(_datStartDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "StartDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "StartDate", SqlDbType.DateTime, Format(_datStartDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            ' Same NULL rule as StartDate; each of the five date fields gets its own check in both
            ' branches.
            If Format(_datEndDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "EndDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "EndDate", SqlDbType.DateTime, Format(_datEndDate, "yyyy/MM/dd HH:mm:ss"))
            End If

            objDB.AddInParameter(cmdDBCommand, "NotifyDays", SqlDbType.Int, _intNotifyDays)
            ' The Double field is sent with the Money type.
            objDB.AddInParameter(cmdDBCommand, "ContractAmount", SqlDbType.Money, _dblContractAmount)
            objDB.AddInParameter(cmdDBCommand, "OwnerID", SqlDbType.Int, _intOwnerID)
            objDB.AddInParameter(cmdDBCommand, "SignedByID", SqlDbType.Int, _intSignedByID)
            ' Long text fields are sent as NText; a Nothing string field is passed as the
            ' parameter value just as it is.
            objDB.AddInParameter(cmdDBCommand, "Description", SqlDbType.NText, _strDescription)
            objDB.AddInParameter(cmdDBCommand, "Notes", SqlDbType.NText, _strNotes)
            objDB.AddInParameter(cmdDBCommand, "MonthlyCost", SqlDbType.Money, _dblMonthlyCost)
            objDB.AddInParameter(cmdDBCommand, "CurrentCost", SqlDbType.Money, _dblCurrentCost)
            ' Discount is stored as Float, unlike the three cost fields, which use Money.
            objDB.AddInParameter(cmdDBCommand, "Discount", SqlDbType.Float, _dblDiscount)

            ' Same default-date-to-NULL rule, applied to the review date.
            If Format(_datRevDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "RevDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "RevDate", SqlDbType.DateTime, Format(_datRevDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "RevNDays", SqlDbType.Int, _intRevNDays)

            ' Same default-date-to-NULL rule for the price review date; the matching day count
            ' beside it is always sent as a plain Int.
            If Format(_datPriceRevDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "PriceRevDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "PriceRevDate", SqlDbType.DateTime, Format(_datPriceRevDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "PriceRevNDays", SqlDbType.Int, _intPriceRevNDays)

            ' Same rule again for the insurance certificate date.
            If Format(_datInsCertDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "InsCertDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "InsCertDate", SqlDbType.DateTime, Format(_datInsCertDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "InsCertNDays", SqlDbType.Int, _intInsCertNDays)

            objDB.AddInParameter(cmdDBCommand, "Terms", SqlDbType.NText, _strTerms)
            objDB.AddInParameter(cmdDBCommand, "Termination", SqlDbType.NText, _strTermination)
            objDB.AddInParameter(cmdDBCommand, "License", SqlDbType.NText, _strLicense)
            objDB.AddInParameter(cmdDBCommand, "Ownership", SqlDbType.NText, _strOwnership)
            objDB.AddInParameter(cmdDBCommand, "Warranty", SqlDbType.NText, _strWarranty)
            objDB.AddInParameter(cmdDBCommand, "Confidentiality", SqlDbType.NText, _strConfidentiality)
            objDB.AddInParameter(cmdDBCommand, "Indemnification", SqlDbType.NText, _strIndemnification)
            ' The timestamp comes from the local clock at save time, formatted to whole seconds.
            ' The LastUpdated property is ignored here and is not refreshed afterwards.
            objDB.AddInParameter(cmdDBCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            objDB.AddInParameter(cmdDBCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
            ' The WHERE key is the same ContractID that IsUpdate just found.
            objDB.AddInParameter(cmdDBCommand, "ContractID", SqlDbType.Int, ContractID)

        Else   'INSERT
            ' This branch runs only when no row has this ContractID, and it inserts that ID
            ' explicitly rather than letting the database choose one. The column list and the
            ' placeholder list pair up by position, 37 entries each, so a column added to one must
            ' be added at the same spot in the other.
            strValues = "(ContractID, ContractNum, ContactID, OrganizationID, ContractTitle, ContractTypeID, ContractStatusID, PONumber, InvoiceNumber, StartDate, EndDate, NotifyDays, ContractAmount, OwnerID, SignedByID, Description, Notes, MonthlyCost, CurrentCost, Discount, " & _
                        "RevDate, RevNDays, PriceRevDate, PriceRevNDays, InsCertDate, InsCertNDays, Terms, Termination, License, Ownership, Warranty, Confidentiality, Indemnification, LastUpdated, LastUpdatedBy, DateEntered, CreatedBy)"
            Dim strItems As String = "(@ContractID, @ContractNum, @ContactID, @OrganizationID, @ContractTitle, @ContractTypeID, @ContractStatusID, @PONumber, @InvoiceNumber, @StartDate, @EndDate, @NotifyDays, @ContractAmount, @OwnerID, @SignedByID, @Description, @Notes, @MonthlyCost, @CurrentCost, @Discount, " & _
                                     "@RevDate, @RevNDays, @PriceRevDate, @PriceRevNDays, @InsCertDate, @InsCertNDays, @Terms, @Termination, @License, @Ownership, @Warranty, @Confidentiality, @Indemnification, @LastUpdated, @LastUpdatedBy, @DateEntered, @CreatedBy)"
            strSQL = "Insert Into tbl_VCRMContracts " & strValues & " Values " & strItems
            cmdDBCommand = objDB.GetSqlStringCommand(strSQL)
            ' The only parameter that the UPDATE branch adds last is added first here; order does
            ' not matter, because parameters bind by name.
            objDB.AddInParameter(cmdDBCommand, "ContractID", SqlDbType.Int, _intContractID)
            objDB.AddInParameter(cmdDBCommand, "ContractNum", SqlDbType.NVarChar, _strContractNum)
            objDB.AddInParameter(cmdDBCommand, "ContactID", SqlDbType.UniqueIdentifier, ContactID)
            objDB.AddInParameter(cmdDBCommand, "OrganizationID", SqlDbType.UniqueIdentifier, OrganizationID)
            objDB.AddInParameter(cmdDBCommand, "ContractTitle", SqlDbType.NVarChar, ContractTitle)
            objDB.AddInParameter(cmdDBCommand, "ContractTypeID", SqlDbType.Int, _intContractTypeID)
            objDB.AddInParameter(cmdDBCommand, "ContractStatusID", SqlDbType.Int, _intContractStatusID)
            objDB.AddInParameter(cmdDBCommand, "PONumber", SqlDbType.NVarChar, _strPONumber)
            objDB.AddInParameter(cmdDBCommand, "InvoiceNumber", SqlDbType.NVarChar, _strInvoiceNumber)

            If Format(_datStartDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "StartDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "StartDate", SqlDbType.DateTime, Format(_datStartDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            If Format(_datEndDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "EndDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "EndDate", SqlDbType.DateTime, Format(_datEndDate, "yyyy/MM/dd HH:mm:ss"))
            End If

            objDB.AddInParameter(cmdDBCommand, "NotifyDays", SqlDbType.Int, _intNotifyDays)
            objDB.AddInParameter(cmdDBCommand, "ContractAmount", SqlDbType.Money, _dblContractAmount)
            objDB.AddInParameter(cmdDBCommand, "OwnerID", SqlDbType.Int, _intOwnerID)
            objDB.AddInParameter(cmdDBCommand, "SignedByID", SqlDbType.Int, _intSignedByID)
            objDB.AddInParameter(cmdDBCommand, "Description", SqlDbType.NText, _strDescription)
            objDB.AddInParameter(cmdDBCommand, "Notes", SqlDbType.NText, _strNotes)
            objDB.AddInParameter(cmdDBCommand, "MonthlyCost", SqlDbType.Money, _dblMonthlyCost)
            objDB.AddInParameter(cmdDBCommand, "CurrentCost", SqlDbType.Money, _dblCurrentCost)
            objDB.AddInParameter(cmdDBCommand, "Discount", SqlDbType.Float, _dblDiscount)

            If Format(_datRevDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "RevDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "RevDate", SqlDbType.DateTime, Format(_datRevDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "RevNDays", SqlDbType.Int, _intRevNDays)

            If Format(_datPriceRevDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "PriceRevDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "PriceRevDate", SqlDbType.DateTime, Format(_datPriceRevDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "PriceRevNDays", SqlDbType.Int, _intPriceRevNDays)

            If Format(_datInsCertDate, "yyyy-MM-dd") = "0001-01-01" Then
                objDB.AddInParameter(cmdDBCommand, "InsCertDate", SqlDbType.DateTime, DBNull.Value)
            Else
                objDB.AddInParameter(cmdDBCommand, "InsCertDate", SqlDbType.DateTime, Format(_datInsCertDate, "yyyy/MM/dd HH:mm:ss"))
            End If
            objDB.AddInParameter(cmdDBCommand, "InsCertNDays", SqlDbType.Int, _intInsCertNDays)

            objDB.AddInParameter(cmdDBCommand, "Terms", SqlDbType.NText, _strTerms)
            objDB.AddInParameter(cmdDBCommand, "Termination", SqlDbType.NText, _strTermination)
            objDB.AddInParameter(cmdDBCommand, "License", SqlDbType.NText, _strLicense)
            objDB.AddInParameter(cmdDBCommand, "Ownership", SqlDbType.NText, _strOwnership)
            objDB.AddInParameter(cmdDBCommand, "Warranty", SqlDbType.NText, _strWarranty)
            objDB.AddInParameter(cmdDBCommand, "Confidentiality", SqlDbType.NText, _strConfidentiality)
            objDB.AddInParameter(cmdDBCommand, "Indemnification", SqlDbType.NText, _strIndemnification)

            ' LastUpdated and DateEntered come from two separate Now() calls, so they can differ
            ' by a second if a second boundary passes between them.
            objDB.AddInParameter(cmdDBCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            objDB.AddInParameter(cmdDBCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
            objDB.AddInParameter(cmdDBCommand, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            ' CreatedBy is written only here, so a row keeps its creator through later updates.
            objDB.AddInParameter(cmdDBCommand, "CreatedBy", SqlDbType.Int, _intCreatedBy)

        End If

        ' Runs whichever command the branch built. Nothing in this method catches exceptions, so a
        ' database error such as a constraint violation reaches the caller.
        intReturn = objDB.ExecuteNonQuery(cmdDBCommand)

    End Sub

    ''' <summary>
    ''' Returns True when a row with the current ContractID exists and False otherwise; a ContractID
    ''' of 0 is looked up like any other value.
    ''' </summary>
    Public Function IsUpdate() As Boolean

        Dim blnAns As Boolean = False

        Dim drdReader As SqlDataReader

        Dim objDb As SqlDatabase
        Dim cmdDBCommand As DbCommand
        Dim strSQL As String

        ' Only the key column is selected, because the method needs just whether a row comes back.
        strSQL = "SELECT ContractID FROM tbl_VCRMContracts WHERE ContractID = @ContractID"

        objDb = New SqlDatabase(_strConnectionString)
        cmdDBCommand = objDb.GetSqlStringCommand(strSQL)
        objDb.AddInParameter(cmdDBCommand, "ContractID", SqlDbType.Int, _intContractID)
        drdReader = objDb.ExecuteReader(cmdDBCommand)

        ' Any returned row counts as existing; the column value itself is never read.
        If drdReader.Read() Then
            blnAns = True
        End If

        drdReader.Close()

        drdReader = Nothing
        objDb = Nothing

        Return blnAns

    End Function

    ''' <summary>
    ''' Increments the counter column in the tbl_VCRMCounters row with RecID 1 and returns the
    ''' incremented value; a counter at 41 becomes 42, and 42 is returned. Returns 0 when no row has
    ''' RecID 1, because the SELECT then yields nothing. The result is not stored in ContractID.
    ''' </summary>
    Public Function Get_Next_ContractID() As Integer

        Dim intID As Integer = 0

        Dim drdReader As SqlDataReader

        Dim objDb As SqlDatabase
        Dim strSQL As String

        ' The update and the read-back run in one batch inside one transaction, so the SELECT sees
        ' the value this batch just wrote.
        strSQL = "BEGIN TRAN; Update tbl_VCRMCounters SET ContractID = ContractID + 1 WHERE RecID = 1; SELECT ContractID FROM tbl_VCRMCounters WHERE RecID = 1; COMMIT TRAN"

        objDb = New SqlDatabase(_strConnectionString)
        ' This overload takes the SQL text directly; the UPDATE produces no result set, so the
        ' first one the reader sees is the SELECT's.
        drdReader = objDb.ExecuteReader(CommandType.Text, strSQL)

        If drdReader.Read() Then
            ' Only the first row is read; with one RecID 1 row, that is the new counter value.
            intID = CInt(drdReader("ContractID"))
        End If

        drdReader.Close()

        drdReader = Nothing
        objDb = Nothing

        Return intID

    End Function

End Class
