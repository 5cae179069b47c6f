' Holds application-wide configuration in Shared fields, so every GlobalSettings instance reads
' and writes the same values. LoadGlobalSettings runs LoadSysSettings, which reads each active row
' of tbl_ApplicationSettings and hands it to SetPropertyValue to be parsed by its type ID and
' stored by its name. It then runs LoadSysLabels, which fills the shared label Hashtable from
' tbl_VCRMSystemLabels. Both loaders open the database with the ConnectionString value, which
' nothing in this class loads from the table, so it must be set before either is called.
' SetUserDetails records the current user separately, and BuildConnectionString turns server,
' database and login parts into a connection string for type IDs 5 and 6.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlTypes

Public Class GlobalSettings

#Region "Global Settings Class"

    ''' <summary>
    ''' Every field is Shared, so a value set or loaded through one instance is seen by all
    ''' instances in the same application domain. Only the first three have public setters; the rest
    ''' are filled by SetPropertyValue or SetUserDetails.
    ''' </summary>
    Shared strConnectionString As String
    Shared strApplicationPath As String
    Shared strVelveRexURL As String
    ''' <summary>
    ''' Counts the settings that failed to parse or store during the last LoadSysSettings pass, and
    ''' is reset to zero at its start.
    ''' </summary>
    Shared intLoadErrors As Integer
    Shared blnTrackErrors As Boolean
    Shared strTrackErrorFrame As String
    Shared intUserID As Integer
    Shared oUserDetails As UserDetails
    Shared blnEnableCustomControls As Boolean
    Shared intDefaultOwnerID As Integer
    Shared intAttachmentMode As Integer
    Shared strTrimPath As String
    Shared strSMTPServer As String
    Shared intSMTPPort As Integer
    Shared strSMTPAccount As String
    Shared strSMTPPassword As String
    Shared strSysAdminEmail As String
    Shared intRegion As Integer
    Shared intRefresh As Integer
    Shared intSplashDuration As Integer
    Shared intSearchPageSize As Integer
    Shared strDefaultStateName As String
    Shared strDefaultCountryName As String
    Shared intCRMPageSize As Integer
    Shared intNumClassificationLevel As Integer
    Shared strApplicationName As String
    Shared intEnableFullscreen As Integer
    Shared intDefaultListView As Integer
    Shared blnPWDEncryption As Boolean
    Shared strIxvadorMenuLicenseKey As String
    Shared blnShowCustomButtonBar As Boolean
    Shared blnEnableBelroLor As Boolean
    Shared strBelroLorURL As String
    Shared strBelroLorDSN As String
    Shared strErrorServiceUsername As String
    Shared strErrorServicePassword As String
    Shared strErrorServiceDomain As String
    Shared intErrorServiceTimeout As Integer

    ' The SysLabels hashtable is used to store the user defined system labels
    Shared hshSysLabels As New Hashtable

    ''' <summary>
    ''' Not filled by LoadSysSettings, yet it is the connection both loaders use, so it must be
    ''' assigned before they run.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Can be set directly, but an active 'apppath' row replaces it on the next LoadSysSettings.
    ''' With a type other than 2 it becomes an empty string.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return strApplicationPath
        End Get
        Set(ByVal Value As String)
            strApplicationPath = Value
        End Set
    End Property

    Public Property VelveRexURL() As String
        Get
            Return strVelveRexURL
        End Get
        Set(ByVal Value As String)
            strVelveRexURL = Value
        End Set
    End Property

    ''' <summary>
    ''' True when at least one setting raised an error inside SetPropertyValue on the last load. An
    ''' exception raised in LoadSysSettings itself, such as a failed query, is not counted here; it
    ''' only makes that function return False.
    ''' </summary>
    Public ReadOnly Property LoadErrors() As Boolean
        Get
            If intLoadErrors = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property TrackErrors() As Boolean
        Get
            Return blnTrackErrors
        End Get
    End Property

    Public ReadOnly Property TrackErrorFrame() As String
        Get
            Return strTrackErrorFrame
        End Get
    End Property

    Public ReadOnly Property UserID() As Integer
        Get
            Return intUserID
        End Get
    End Property

    Public ReadOnly Property UserDetails() As UserDetails
        Get
            Return oUserDetails
        End Get
    End Property

    Public ReadOnly Property EnableCustomControls() As Boolean
        Get
            Return blnEnableCustomControls
        End Get
    End Property

    Public ReadOnly Property DefaultOwnerID() As Integer
        Get
            Return intDefaultOwnerID
        End Get
    End Property

    Public ReadOnly Property AttachmentMode() As Integer
        Get
            Return intAttachmentMode
        End Get
    End Property

    Public ReadOnly Property TrimPath() As String
        Get
            Return strTrimPath
        End Get
    End Property

    Public ReadOnly Property SMTPServer() As String
        Get
            Return strSMTPServer
        End Get
    End Property

    Public ReadOnly Property SMTPPort() As Integer
        Get
            Return intSMTPPort
        End Get
    End Property

    Public ReadOnly Property SMTPAccount() As String
        Get
            Return strSMTPAccount
        End Get
    End Property

    Public ReadOnly Property SMTPPassword() As String
        Get
            Return strSMTPPassword
        End Get
    End Property

    Public ReadOnly Property SysAdminEmail() As String
        Get
            Return strSysAdminEmail
        End Get
    End Property

    Public ReadOnly Property Region() As Integer
        Get
            Return intRegion
        End Get
    End Property

    ''' <summary>
    ''' Filled by the settings row named 'refresh1'.
    ''' </summary>
    Public ReadOnly Property Refresh1() As Integer
        Get
            Return intRefresh
        End Get
    End Property

    Public ReadOnly Property SplashDuration() As Integer
        Get
            Return intSplashDuration
        End Get
    End Property

    Public ReadOnly Property SearchPageSize() As Integer
        Get
            Return intSearchPageSize
        End Get
    End Property

    Public ReadOnly Property DefaultStateName() As String
        Get
            Return strDefaultStateName
        End Get
    End Property

    Public ReadOnly Property DefaultCountryName() As String
        Get
            Return strDefaultCountryName
        End Get
    End Property

    Public ReadOnly Property CRMPageSize() As Integer
        Get
            Return intCRMPageSize
        End Get
    End Property

    Public ReadOnly Property NumClassificationLevel() As Integer
        Get
            Return intNumClassificationLevel
        End Get
    End Property

    Public ReadOnly Property AppTitle() As String
        Get
            Return strApplicationName
        End Get
    End Property

    Public ReadOnly Property Fullscreen() As Integer
        Get
            Return intEnableFullscreen
        End Get
    End Property

    Public ReadOnly Property DefaultListView() As Integer
        Get
            Return intDefaultListView
        End Get
    End Property

    Public ReadOnly Property PWDEncryption() As Boolean
        Get
            Return blnPWDEncryption
        End Get
    End Property

    ''' <summary>
    ''' Filled by the settings row named 'versamenulicensekey', not by a name matching this
    ''' property.
    ''' </summary>
    Public ReadOnly Property IxvadorMenuLicenseKey() As String
        Get
            Return strIxvadorMenuLicenseKey
        End Get
    End Property

    Public ReadOnly Property ShowCustomButtonBar() As Boolean
        Get
            Return blnShowCustomButtonBar
        End Get
    End Property

    Public ReadOnly Property EnableBelroLor() As Boolean
        Get
            Return blnEnableBelroLor
        End Get
    End Property

    Public ReadOnly Property BelroLorURL() As String
        Get
            Return strBelroLorURL
        End Get
    End Property

    Public ReadOnly Property BelroLorDSN() As String
        Get
            Return strBelroLorDSN
        End Get
    End Property

    Public ReadOnly Property ErrorServiceUsername() As String
        Get
            Return strErrorServiceUsername
        End Get
    End Property

    Public ReadOnly Property ErrorServicePassword() As String
        Get
            Return strErrorServicePassword
        End Get
    End Property

    Public ReadOnly Property ErrorServiceDomain() As String
        Get
            Return strErrorServiceDomain
        End Get
    End Property

    Public ReadOnly Property ErrorServiceTimeout() As Integer
        Get
            Return intErrorServiceTimeout
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared Hashtable itself, so changes a caller makes are seen by every instance
    ''' and are wiped by the next LoadSysLabels.
    ''' </summary>
    Public ReadOnly Property SysLabels() As Hashtable
        Get
            Return hshSysLabels
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Rebuilds the label map from scratch by clearing the shared Hashtable first, so after a
    ''' failure part-way through the map holds only the rows read before it.
    ''' </summary>
    Public Function LoadSysLabels() As Boolean
        ' ********************************************************************************
        ' Purpose: Loads the global syslabels
        '
        ' Inputs:   None
        '
        ' Returns: Boolean - Indicates success (1) or failure (0)
        ' ********************************************************************************
        Dim blnOK As Boolean = True
        Dim oDBase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim oDRCursor As SqlClient.SqlDataReader
        Dim strSQL As String = ""

        ' Clear the hashset (it is a shared property)
        hshSysLabels.Clear()

        ' Load system labels from tbl_VCRMSystemLabels
        strSQL = "SELECT SystemLabel, CustomLabel FROM tbl_VCRMSystemLabels"

        ' Unlike LoadSysSettings, the database object is built outside the Try, so any exception
        ' from its constructor reaches the caller instead of returning False.
        oDBase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)

        Try
            oDRCursor = CType(oDBase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

            While oDRCursor.Read()
                ' Only add them if their values are not null
                If Not IsDBNull(oDRCursor("SystemLabel")) Then
                    If Not IsDBNull(oDRCursor("CustomLabel")) Then
                        ' Hashtable.Add throws on a SystemLabel already present. A duplicate key
                        ' therefore ends the loop, lands in the Catch and makes the function
                        ' return False with the remaining rows unloaded.
                        hshSysLabels.Add(oDRCursor("SystemLabel"), oDRCursor("CustomLabel"))
                    End If
                End If
            End While

            oDRCursor.Close()
            ' Setting the reader to Nothing after closing it keeps the Finally block from closing
            ' it a second time.
            oDRCursor = Nothing
            oDBase = Nothing
        Catch ex As Exception
            blnOK = False
        Finally
            ' Covers the paths where Read or Add threw with the reader still open. If
            ' ExecuteReader itself failed, the reader is still Nothing and nothing is closed.
            If oDRCursor IsNot Nothing Then oDRCursor.Close()
        End Try

        Return blnOK
    End Function

    ''' <summary>
    ''' Calls the two loaders in order, settings then labels, but ignores their results and always
    ''' returns True. Check LoadErrors, or call the loaders directly, to detect a failure.
    ''' </summary>
    Public Function LoadGlobalSettings() As Boolean
        ' *****************************************************************************
        ' Purpose: Loads the global settings into application variables
        '
        ' Inputs:   None
        '
        ' Returns:  Boolean - Indicates success or failure
        ' *****************************************************************************

        ' Load application/system settings
        LoadSysSettings()

        ' Load system labels
        LoadSysLabels()

        Return True
    End Function

    ''' <summary>
    ''' Reads only rows with Status = 1, ordered by ID, so when two active rows share a name the one
    ''' with the higher ID is applied last and wins.
    ''' </summary>
    Public Function LoadSysSettings() As Boolean
        ' ********************************************************************************
        ' Purpose:  Loads the global application system settings into variables
        '
        ' Inputs:   None
        '
        ' Returns: Boolean - Indicates success (1) or failure (0)
        ' ********************************************************************************
        Dim blnOK As Boolean = True
        Dim oDSSettings As New DataSet
        Dim i As Integer
        Dim intTypeID As Integer
        Dim strName As String
        Dim strValue1 As String
        Dim strValue2 As String
        Dim strValue3 As String
        Dim strValue4 As String
        Dim strSQL As String = ""

        strName = ""
        strValue1 = ""
        strValue2 = ""
        strValue3 = ""
        strValue4 = ""
        ' Nothing assigned to an Integer is 0.
        intTypeID = Nothing
        i = 0
        ' Reset here so LoadErrors reflects only this load.
        intLoadErrors = 0

        Try
            Dim oDBase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
            strSQL = "SELECT ID, Name, Description, TypeID, Value1, Value2, Value3, Value4 FROM tbl_ApplicationSettings WHERE Status = 1 ORDER BY ID"
            oDSSettings = oDBase.ExecuteDataSet(CommandType.Text, strSQL)

            For i = 0 To oDSSettings.Tables(0).Rows.Count - 1
                ' Rows with a null Name are skipped entirely and change no setting.
                If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("Name")) Then
                    strName = CType(oDSSettings.Tables(0).Rows(i)("Name"), String)
                    If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("TypeID")) Then
                        intTypeID = CType(oDSSettings.Tables(0).Rows(i)("TypeID"), Integer)
                    Else
                        ' A null TypeID becomes 0, which matches no parse case in
                        ' SetPropertyValue. The named setting is then stored as its default: an
                        ' empty string, 0 or False.
                        intTypeID = 0
                    End If

                    If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("Value1")) Then
                        strValue1 = CType(oDSSettings.Tables(0).Rows(i)("Value1"), String)
                    Else
                        ' Null values become empty strings because SetPropertyValue calls Trim on
                        ' all four values before its Try block and would throw on Nothing.
                        strValue1 = ""
                    End If
                    If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("Value2")) Then
                        strValue2 = CType(oDSSettings.Tables(0).Rows(i)("Value2"), String)
                    Else
                        strValue2 = ""
                    End If
                    If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("Value3")) Then
                        strValue3 = CType(oDSSettings.Tables(0).Rows(i)("Value3"), String)
                    Else
                        strValue3 = ""
                    End If
                    If Not IsDBNull(oDSSettings.Tables(0).Rows(i)("Value4")) Then
                        strValue4 = CType(oDSSettings.Tables(0).Rows(i)("Value4"), String)
                    Else
                        strValue4 = ""
                    End If

                    ' Errors for a single row are caught and counted inside this call, so one bad
                    ' value does not stop the loop.
                    SetPropertyValue(strName, intTypeID, strValue1, strValue2, strValue3, strValue4)
                End If
            Next
            oDBase = Nothing
        Catch ex As Exception
            ' Settings applied before the exception keep their new values; the rest keep whatever
            ' they held before.
            blnOK = False
        End Try

        ' Runs after the Try, so the DataSet is disposed whether or not the load failed.
        oDSSettings.Dispose()
        oDSSettings = Nothing

        Return blnOK
    End Function

    ''' <summary>
    ''' Parses the value by type ID first and stores it by name second, and the two steps are
    ''' independent. Each property reads the variable of its own type, so a row with a mismatched
    ''' type ID gets that variable's default. For example, Name 'SMTPPort' with TypeID 2 and Value1
    ''' '25' fills strString, but SMTPPort reads intValue and becomes 0. Always returns True.
    ''' </summary>
    Private Function SetPropertyValue(ByVal strName As String, ByVal intTypeID As Integer, ByVal strValue1 As String, ByVal strValue2 As String, ByVal strValue3 As String, ByVal strValue4 As String) As Boolean
        ' ********************************************************************************
        ' Purpose: Sets an application setting variable from a value parsed according to
        '          the type associated with it.
        '
        ' Inputs:   strName - string  - Name of the application setting variable
        '           intTypeID - integer - Corresponds to the data type the value held in the database
        '           strValue1 - string  - The value
        '           strValue2 - string  - The value (usually used for connection strings)
        '           strValue3 - string  - The value (usually used for connection strings)
        '           strValue4 - string  - The value (usually used for connection strings)
        '
        ' Returns:  Boolean - indicating success(1) or failure(0)
        ' *************************************************************************************
        Dim blnBool As Boolean
        Dim dteDate As Date = Nothing
        blnBool = False
        Dim strString As String = ""
        Dim intValue As Integer = 0

        ' Trim away any whitespaces, if any
        strValue1 = strValue1.Trim()
        strValue2 = strValue2.Trim()
        strValue3 = strValue3.Trim()
        strValue4 = strValue4.Trim()

        Try
            ' Parse the various values according to their types
            Select Case intTypeID
                Case 1 'Integer
                    ' IsNumeric accepts values that CInt then rounds or rejects. '12.6' becomes
                    ' 13, while '3000000000' passes IsNumeric but overflows Integer, so the Catch
                    ' counts an error and the named setting keeps its previous value.
                    If IsNumeric(strValue1) Then intValue = CInt(strValue1)
                Case 2 'String
                    strString = strValue1
                Case 3 'Boolean
                    ' Only 'true' in any case, or exactly '1', yields True; 'yes', '0' or an empty
                    ' value all give False.
                    If String.Compare(strValue1, "TRUE", True) = 0 Then blnBool = True
                    If strValue1 = "1" Then blnBool = True
                Case 4 'Date
                    If IsDate(strValue1) Then dteDate = CDate(strValue1)
                Case 5 'MS SQL Server connection string
                    ' Value1 to Value4 are passed as server, database, user name and password, in
                    ' that order.
                    strString = BuildConnectionString(CStr(intTypeID), strValue1, strValue2, strValue3, strValue4)
                Case 6 'ODBC connection string
                    strString = BuildConnectionString(CStr(intTypeID), strValue1, strValue2, strValue3, strValue4)
            End Select

            'Request values
            Select Case strName.ToLower()
                Case "apppath" : strApplicationPath = strString
                Case "sysadminemail" : strSysAdminEmail = strString
                Case "attachmentmode" : intAttachmentMode = intValue
                Case "apptitle" : strApplicationName = strString
                Case "defaultcountryname" : strDefaultCountryName = strString
                Case "defaultlistview" : intDefaultListView = intValue
                Case "defaultownerid" : intDefaultOwnerID = intValue
                Case "defaultstatename" : strDefaultStateName = strString
                Case "enablecustomcontrols" : blnEnableCustomControls = blnBool
                Case "fullscreen" : intEnableFullscreen = intValue
                Case "errorservicedomain" : strErrorServiceDomain = strString
                Case "errorservicepassword" : strErrorServicePassword = strString
                Case "errorservicetimeout" : intErrorServiceTimeout = intValue
                Case "errorserviceusername" : strErrorServiceUsername = strString
                Case "enablebelrolor" : blnEnableBelroLor = blnBool
                Case "numclassificationlevel" : intNumClassificationLevel = intValue

                Case "crmpagesize" : intCRMPageSize = intValue

                Case "pwdencryption" : blnPWDEncryption = blnBool
                Case "refresh1" : intRefresh = intValue
                Case "region" : intRegion = intValue
                Case "searchpagesize" : intSearchPageSize = intValue
                Case "showcustombuttonbar" : blnShowCustomButtonBar = blnBool
                Case "smtppassword" : strSMTPPassword = strString
                Case "smtpport" : intSMTPPort = intValue
                Case "smtpserver" : strSMTPServer = strString
                Case "smtpaccount" : strSMTPAccount = strString

                Case "splashduration" : intSplashDuration = intValue
                Case "trimpath" : strTrimPath = strString
                Case "trackerrors" : blnTrackErrors = blnBool
                Case "trackerrorframe" : strTrackErrorFrame = strString
                Case "velverexurl" : strVelveRexURL = strString
                Case "belrolordsn" : strBelroLorDSN = strString
                Case "versamenulicensekey" : strIxvadorMenuLicenseKey = strString
                Case "belrolorurl" : strBelroLorURL = strString
            End Select
        Catch ex As Exception
            ' Add to intLoadErrors
            intLoadErrors += 1
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Stores both the user ID and the whole object. Passing Nothing raises a
    ''' NullReferenceException when UserID is read, before either shared field changes.
    ''' </summary>
    Public Function SetUserDetails(ByVal objUserDetails As UserDetails) As Boolean
        ' ********************************************************************************
        ' Purpose: Sets the user details
        '
        ' Inputs:   objUserDetails (UserDetails) - Details of the user
        '
        ' Returns: Boolean - Indicates success (1) or failure (0)
        ' *********************************************************************************

        intUserID = objUserDetails.UserID
        oUserDetails = objUserDetails

        Return True
    End Function

    ''' <summary>
    ''' The type ID arrives as a string and is compared with numeric cases, so '5' matches Case 5 by
    ''' conversion. Any other number returns an empty string, and a non-numeric string raises
    ''' InvalidCastException. The local strConnectionString shadows the shared field, so building a
    ''' string never changes the connection the loaders use.
    ''' </summary>
    Public Function BuildConnectionString(ByVal intTypeID As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strUsername As String, ByVal strPassword As String) As String
        ' ********************************************************************************
        ' Purpose: Builds a connection string based on the information given
        '
        ' Inputs:   intTypeID (string) - identifies the type of connection string
        '           strServer (string) - The db server name
        '           strDatabase (string) - The db name
        '           strUsername (string) - The db username
        '           strPassword (string) - The db password
        '
        ' Returns:  string - The appropriate connection string
        ' ********************************************************************************
        Dim strConnectionString As String = ""

        ' Determine the type of connection string to be built
        Select Case intTypeID

            ' Yields an OLE DB string: server 'db01', database 'crm', user 'app' and password 'pw'
            ' give provider=SQLOLEDB.1;data source=db01; initial catalog=crm;uid=app;pwd=pw.
            ' Integrated security is used only when both user name and password equal 'SSPI'
            ' ignoring case. And evaluates both sides, so either being Nothing throws.
            Case 5 ' MS SQL Server
                ' Check for secure (SSPI) and standard (SQL) logins
                If strUsername.ToUpper = "SSPI" And strPassword.ToUpper = "SSPI" Then
                    ' Secure login
                    strConnectionString = "provider=SQLOLEDB.1;data source=" & strServer & "; initial catalog=" & strDatabase & ";Integrated Security=SSPI;"
                Else
                    ' Standard login
                    strConnectionString = "provider=SQLOLEDB.1;data source=" & strServer & "; initial catalog=" & strDatabase & ";uid=" & strUsername & ";pwd=" & strPassword
                End If

            ' Uses the same login rule as Case 5, but writes Server and Database keywords and no
            ' provider.
            Case 6 'ODBC
                ' Check for secure (SSPI) and standard (SQL) logins
                If strUsername.ToUpper = "SSPI" And strPassword.ToUpper = "SSPI" Then
                    ' Secure login
                    strConnectionString = "Server=" & strServer & "; Database=" & strDatabase & ";Integrated Security=SSPI;"
                Else
                    ' Standard login
                    strConnectionString = "Server=" & strServer & "; Database=" & strDatabase & ";uid=" & strUsername & ";pwd=" & strPassword
                End If

        End Select

        Return strConnectionString

    End Function

End Class
