Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' The helpdesk settings (tbl_ApplicationSettings, active rows) and the labels
''' (tbl_SystemLabels) in Shared fields, so every instance sees the last load. Set
''' ConnectionString before LoadGlobalSettings.
''' </summary>
Public Class GlobalSettings

#Region "Global Settings Class"

    Shared strConnectionString As String = ""
    Shared strTempFolder As String = ""
    Shared strPOP3Server As String = ""
    Shared strPOP3Profile As String = ""
    Shared strPOP3Password As String = ""
    Shared strErrorEmail As String = ""
    Shared strBccAddress As String = ""
    Shared strRedirectTag As String = ""
    Shared strCallTagPrefix As String = ""
    Shared strCallTagSuffix As String = ""
    Shared strTaskTagPrefix As String = ""
    Shared strTaskTagSuffix As String = ""
    Shared strSMTPServer As String = ""
    Shared strSMTPServer2 As String = ""
    Shared strSMTPAccount As String = ""
    Shared strSMTPPassword As String = ""
    Shared strProxyURL As String = ""
    Shared strProxyPort As String = ""
    Shared strProxyUsername As String = ""
    Shared strProxyPassword As String = ""
    Shared strProxyDomain As String = ""
    Shared strSysServiceURL As String = ""
    Shared strSysServiceUserName As String = ""
    Shared strSysServicePassword As String = ""
    Shared strSysServiceDomain As String = ""
    Shared strIxvadorSurveyURL As String = ""
    Shared strFCTDSN As String = ""
    ' Numeric settings kept as text: the services test them with IsNumeric and fall back to their own defaults.
    Shared strServiceRefresh As String = ""
    Shared strMaxLogFileSize As String = ""
    Shared strSysServiceTimeout As String = ""
    Shared strDefaultQueue As String = ""
    Shared strRedirectQueue As String = ""
    Shared strProcessMailBody As String = ""
    Shared strMailFormat As String = ""
    Shared strCodeBase As String = ""
    Shared strSMTPPort As String = ""
    Shared strSMTPRetries As String = ""
    Shared strSMTPAuthentication As String = ""
    Shared strEmailRequestors As String = ""
    Shared intSiteID As Integer
    Shared intRegion As Integer
    Shared intPOP3Port As Integer
    Shared intPOP3Timeout As Integer
    Shared intDefaultCallTypeForEmail As Integer
    Shared blnUseMasterCounters As Boolean
    Shared blnPOP3SSL As Boolean
    Shared blnMultiPOP3 As Boolean
    Shared blnApplyDefaultQueue As Boolean
    Shared blnUpdateDueDateOnEmailUpdate As Boolean
    Shared blnReOpenClosed As Boolean
    Shared blnApplyCustomRoutingRules As Boolean
    Shared blnAppendTask As Boolean
    Shared blnOwnerIsCallWatcher As Boolean
    Shared blnNotifyOwnerOnEmailUpdateFromRequestor As Boolean
    Shared blnEmailResolveAndClose As Boolean
    Shared blnCallEscalation As Boolean
    Shared blnTaskEscalation As Boolean
    Shared blnSMTPLog As Boolean
    Shared blnIxvadorSurveys As Boolean

    ' SysLabels("SysLabel1") .. SysLabels("SysLabel19"): the system label names and their custom text
    Shared hshSysLabels As New Hashtable

    ''' <summary>
    ''' The setter writes the Shared field, so a value set through any instance becomes the database
    ''' that every instance's next LoadGlobalSettings reads. An empty value makes the SqlDatabase
    ''' constructor throw, which the loaders catch and report as False.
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
    ''' Returns the Shared Hashtable itself, not a copy, so a caller's edits reach every instance.
    ''' Each successful label query clears this same table, so a reference held across a reload sees
    ''' the new contents. Keys use the default comparer and must match the SystemLabel text exactly,
    ''' case included.
    ''' </summary>
    Public ReadOnly Property SysLabels() As Hashtable
        Get
            Return hshSysLabels
        End Get
    End Property

    ''' <summary>
    ''' Every read-only setting below changes only through SetPropertyValue during LoadSysSettings.
    ''' A setting whose row is missing, inactive or misnamed keeps whatever the previous load left,
    ''' or "" on the first load, because loading never resets the fields.
    ''' </summary>
    Public ReadOnly Property TempFolder() As String
        Get
            Return strTempFolder
        End Get
    End Property
    Public ReadOnly Property POP3Server() As String
        Get
            Return strPOP3Server
        End Get
    End Property
    Public ReadOnly Property POP3Profile() As String
        Get
            Return strPOP3Profile
        End Get
    End Property
    Public ReadOnly Property POP3Password() As String
        Get
            Return strPOP3Password
        End Get
    End Property
    Public ReadOnly Property ErrorEmail() As String
        Get
            Return strErrorEmail
        End Get
    End Property
    Public ReadOnly Property BccAddress() As String
        Get
            Return strBccAddress
        End Get
    End Property
    Public ReadOnly Property RedirectTag() As String
        Get
            Return strRedirectTag
        End Get
    End Property
    Public ReadOnly Property CallTagPrefix() As String
        Get
            Return strCallTagPrefix
        End Get
    End Property
    Public ReadOnly Property CallTagSuffix() As String
        Get
            Return strCallTagSuffix
        End Get
    End Property
    Public ReadOnly Property TaskTagPrefix() As String
        Get
            Return strTaskTagPrefix
        End Get
    End Property
    Public ReadOnly Property TaskTagSuffix() As String
        Get
            Return strTaskTagSuffix
        End Get
    End Property
    Public ReadOnly Property SMTPServer() As String
        Get
            Return strSMTPServer
        End Get
    End Property
    Public ReadOnly Property SMTPServer2() As String
        Get
            Return strSMTPServer2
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
    Public ReadOnly Property ProxyURL() As String
        Get
            Return strProxyURL
        End Get
    End Property
    Public ReadOnly Property ProxyPort() As String
        Get
            Return strProxyPort
        End Get
    End Property
    Public ReadOnly Property ProxyUsername() As String
        Get
            Return strProxyUsername
        End Get
    End Property
    Public ReadOnly Property ProxyPassword() As String
        Get
            Return strProxyPassword
        End Get
    End Property
    Public ReadOnly Property ProxyDomain() As String
        Get
            Return strProxyDomain
        End Get
    End Property
    Public ReadOnly Property SysServiceURL() As String
        Get
            Return strSysServiceURL
        End Get
    End Property
    Public ReadOnly Property SysServiceUserName() As String
        Get
            Return strSysServiceUserName
        End Get
    End Property
    Public ReadOnly Property SysServicePassword() As String
        Get
            Return strSysServicePassword
        End Get
    End Property
    Public ReadOnly Property SysServiceDomain() As String
        Get
            Return strSysServiceDomain
        End Get
    End Property
    Public ReadOnly Property IxvadorSurveyURL() As String
        Get
            Return strIxvadorSurveyURL
        End Get
    End Property
    Public ReadOnly Property FCTDSN() As String
        Get
            Return strFCTDSN
        End Get
    End Property
    Public ReadOnly Property ServiceRefresh() As String
        Get
            Return strServiceRefresh
        End Get
    End Property
    Public ReadOnly Property MaxLogFileSize() As String
        Get
            Return strMaxLogFileSize
        End Get
    End Property
    Public ReadOnly Property SysServiceTimeout() As String
        Get
            Return strSysServiceTimeout
        End Get
    End Property
    Public ReadOnly Property DefaultQueue() As String
        Get
            Return strDefaultQueue
        End Get
    End Property
    Public ReadOnly Property RedirectQueue() As String
        Get
            Return strRedirectQueue
        End Get
    End Property
    Public ReadOnly Property ProcessMailBody() As String
        Get
            Return strProcessMailBody
        End Get
    End Property
    Public ReadOnly Property MailFormat() As String
        Get
            Return strMailFormat
        End Get
    End Property
    Public ReadOnly Property CodeBase() As String
        Get
            Return strCodeBase
        End Get
    End Property
    Public ReadOnly Property SMTPPort() As String
        Get
            Return strSMTPPort
        End Get
    End Property
    Public ReadOnly Property SMTPRetries() As String
        Get
            Return strSMTPRetries
        End Get
    End Property
    Public ReadOnly Property SMTPAuthentication() As String
        Get
            Return strSMTPAuthentication
        End Get
    End Property
    Public ReadOnly Property EmailRequestors() As String
        Get
            Return strEmailRequestors
        End Get
    End Property
    ''' <summary>
    ''' The Integer settings are 0 until loaded, and also 0 when the stored text is not numeric, as
    ''' ToInteger gives.
    ''' </summary>
    Public ReadOnly Property SiteID() As Integer
        Get
            Return intSiteID
        End Get
    End Property
    Public ReadOnly Property Region() As Integer
        Get
            Return intRegion
        End Get
    End Property
    Public ReadOnly Property POP3Port() As Integer
        Get
            Return intPOP3Port
        End Get
    End Property
    Public ReadOnly Property POP3Timeout() As Integer
        Get
            Return intPOP3Timeout
        End Get
    End Property
    Public ReadOnly Property DefaultCallTypeForEmail() As Integer
        Get
            Return intDefaultCallTypeForEmail
        End Get
    End Property
    ''' <summary>
    ''' The Boolean settings are False unless their Value1 was "true" in any case or "1"; ToBoolean
    ''' gives False for every other text.
    ''' </summary>
    Public ReadOnly Property UseMasterCounters() As Boolean
        Get
            Return blnUseMasterCounters
        End Get
    End Property
    Public ReadOnly Property POP3SSL() As Boolean
        Get
            Return blnPOP3SSL
        End Get
    End Property
    Public ReadOnly Property MultiPOP3() As Boolean
        Get
            Return blnMultiPOP3
        End Get
    End Property
    Public ReadOnly Property ApplyDefaultQueue() As Boolean
        Get
            Return blnApplyDefaultQueue
        End Get
    End Property
    Public ReadOnly Property UpdateDueDateOnEmailUpdate() As Boolean
        Get
            Return blnUpdateDueDateOnEmailUpdate
        End Get
    End Property
    Public ReadOnly Property ReOpenClosed() As Boolean
        Get
            Return blnReOpenClosed
        End Get
    End Property
    Public ReadOnly Property ApplyCustomRoutingRules() As Boolean
        Get
            Return blnApplyCustomRoutingRules
        End Get
    End Property
    Public ReadOnly Property AppendTask() As Boolean
        Get
            Return blnAppendTask
        End Get
    End Property
    Public ReadOnly Property OwnerIsCallWatcher() As Boolean
        Get
            Return blnOwnerIsCallWatcher
        End Get
    End Property
    Public ReadOnly Property NotifyOwnerOnEmailUpdateFromRequestor() As Boolean
        Get
            Return blnNotifyOwnerOnEmailUpdateFromRequestor
        End Get
    End Property
    Public ReadOnly Property EmailResolveAndClose() As Boolean
        Get
            Return blnEmailResolveAndClose
        End Get
    End Property
    Public ReadOnly Property CallEscalation() As Boolean
        Get
            Return blnCallEscalation
        End Get
    End Property
    Public ReadOnly Property TaskEscalation() As Boolean
        Get
            Return blnTaskEscalation
        End Get
    End Property
    Public ReadOnly Property SMTPLog() As Boolean
        Get
            Return blnSMTPLog
        End Get
    End Property
    Public ReadOnly Property IxvadorSurveys() As Boolean
        Get
            Return blnIxvadorSurveys
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Loads the settings, then the labels. False when either could not be read.
    ''' </summary>
    Public Function LoadGlobalSettings() As Boolean
        ' The settings load first and their result is kept, so the labels still load when the
        ' settings query fails.
        Dim blnSettings As Boolean = LoadSysSettings()
        ' The label loader is called first in this expression, so it runs whatever blnSettings
        ' holds. The method returns True only when both loads succeeded.
        Return LoadSysLabels() And blnSettings
    End Function

    Private Function LoadSysSettings() As Boolean
        Dim oDSSettings As DataSet
        ' Only rows with Status = 1 are read. ORDER BY ID makes duplicate names resolve
        ' predictably: a later row overwrites an earlier one. For example, rows 4 and 9 both named
        ' "SMTPServer" leave row 9's value.
        Dim strSQL As String = "SELECT ID, Name, TypeID, Value1, Value2, Value3, Value4 FROM tbl_ApplicationSettings WHERE Status = 1 ORDER BY ID"

        Try
            Dim db As New SqlDatabase(strConnectionString)
            oDSSettings = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Rows apply one by one into the Shared fields. An exception part way through leaves
            ' the earlier rows' values in place while the method returns False.
            For Each objRow As DataRow In oDSSettings.Tables(0).Rows
                ' A row with a NULL Name is skipped, not treated as an error.
                If Not IsDBNull(objRow("Name")) Then
                    ' A NULL TypeID becomes 0, which takes the plain Value1 path in
                    ' SetPropertyValue. A TypeID that CInt cannot convert throws and ends the load
                    ' as a failure. The Value columns arrive trimmed and never Nothing, because
                    ' ColumnText turns NULL into "".
                    SetPropertyValue(CStr(objRow("Name")), CInt(If(IsDBNull(objRow("TypeID")), 0, objRow("TypeID"))), _
                        ColumnText(objRow, "Value1"), ColumnText(objRow, "Value2"), ColumnText(objRow, "Value3"), ColumnText(objRow, "Value4"))
                End If
            Next
        Catch ex As Exception
            ' The exception text is dropped, so a caller learns only that loading failed, not why.
            Return False
        End Try
        Return True
    End Function

    Private Function LoadSysLabels() As Boolean
        Dim oDSLabels As DataSet
        Dim strSQL As String = "SELECT SystemLabel, DefaultLabel, CustomLabel FROM tbl_SystemLabels"

        Try
            Dim db As New SqlDatabase(strConnectionString)
            oDSLabels = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Clearing happens only after the query returned, so a failed query keeps the previous
            ' labels. A failure inside the loop, such as a NULL SystemLabel that CStr cannot
            ' convert, leaves the table partly refilled.
            hshSysLabels.Clear()
            For Each objRow As DataRow In oDSLabels.Tables(0).Rows
                ' A label with no custom text keeps its default text.
                hshSysLabels(CStr(objRow("SystemLabel"))) = If(ColumnText(objRow, "CustomLabel") = "", ColumnText(objRow, "DefaultLabel"), ColumnText(objRow, "CustomLabel"))
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns "" for NULL and otherwise the trimmed text, so callers can test for "" without a
    ''' separate null check. For example, "  Queue " gives "Queue".
    ''' </summary>
    Private Shared Function ColumnText(ByVal objRow As DataRow, ByVal strColumn As String) As String
        If IsDBNull(objRow(strColumn)) Then Return ""
        Return CStr(objRow(strColumn)).Trim
    End Function

    Private Shared Function ToInteger(ByVal strValue As String) As Integer
        ' IsNumeric accepts text that CInt then rounds or scales: "12.7" gives 13 and "1e3" gives
        ' 1000. A numeric text beyond the Integer range passes IsNumeric, but CInt then throws
        ' OverflowException, which ends LoadSysSettings as a failure. Empty text gives 0.
        If IsNumeric(strValue) Then Return CInt(strValue)
        Return 0
    End Function

    Private Shared Function ToBoolean(ByVal strValue As String) As Boolean
        ' Only "true" in any case, or exactly "1", gives True; "yes", "-1" and "" give False.
        ' Trailing spaces are no problem because ColumnText has already trimmed the value.
        Return String.Compare(strValue, "true", True) = 0 Or strValue = "1"
    End Function

    ''' <summary>
    ''' Stores one setting by its name (any case). TypeID 5 and 6 rows hold a SQL Server
    ''' connection in Value1..Value4 (server, database, username, password); every other row
    ''' holds its value in Value1. Unknown names are ignored.
    ''' </summary>
    Private Sub SetPropertyValue(ByVal strName As String, ByVal intTypeID As Integer, ByVal strValue1 As String, ByVal strValue2 As String, ByVal strValue3 As String, ByVal strValue4 As String)
        ' Every row type other than 5 and 6 uses Value1 alone; Value2 to Value4 are ignored for
        ' those rows.
        Dim strValue As String = strValue1

        If intTypeID = 5 Or intTypeID = 6 Then
            ' Integrated security is chosen when both the username and password are empty, or both
            ' are "SSPI" in any case. With only one of them empty, the uid/pwd form is built with
            ' the other left blank. For example, server "srv", database "hd", "" and "" give
            ' "Server=srv;Database=hd;Integrated Security=SSPI;".
            If (strValue3 = "" And strValue4 = "") Or (strValue3.ToUpper = "SSPI" And strValue4.ToUpper = "SSPI") Then
                strValue = "Server=" & strValue1 & ";Database=" & strValue2 & ";Integrated Security=SSPI;"
            Else
                ' Values are joined as they stand, with no quoting, and the result has no trailing
                ' semicolon, unlike the SSPI form.
                strValue = "Server=" & strValue1 & ";Database=" & strValue2 & ";uid=" & strValue3 & ";pwd=" & strValue4
            End If
        End If

        ' Matching ignores case but not spaces, because Name is read without ColumnText. A name
        ' stored as "SMTPServer " with a trailing space matches no case and is silently ignored.
        Select Case strName.ToLower()
            Case "tempfolder" : strTempFolder = strValue
            Case "pop3server" : strPOP3Server = strValue
            Case "pop3profile" : strPOP3Profile = strValue
            Case "pop3password" : strPOP3Password = strValue
            Case "erroremail" : strErrorEmail = strValue
            Case "bccaddress" : strBccAddress = strValue
            Case "redirecttag" : strRedirectTag = strValue
            Case "calltagprefix" : strCallTagPrefix = strValue
            Case "calltagsuffix" : strCallTagSuffix = strValue
            Case "tasktagprefix" : strTaskTagPrefix = strValue
            Case "tasktagsuffix" : strTaskTagSuffix = strValue
            Case "smtpserver" : strSMTPServer = strValue
            Case "smtpserver2" : strSMTPServer2 = strValue
            Case "smtpaccount" : strSMTPAccount = strValue
            Case "smtppassword" : strSMTPPassword = strValue
            Case "proxyurl" : strProxyURL = strValue
            Case "proxyport" : strProxyPort = strValue
            Case "proxyusername" : strProxyUsername = strValue
            Case "proxypassword" : strProxyPassword = strValue
            Case "proxydomain" : strProxyDomain = strValue
            Case "sysserviceurl" : strSysServiceURL = strValue
            Case "sysserviceusername" : strSysServiceUserName = strValue
            Case "sysservicepassword" : strSysServicePassword = strValue
            Case "sysservicedomain" : strSysServiceDomain = strValue
            Case "ixvadorsurveyurl" : strIxvadorSurveyURL = strValue
            ' FormDetails uses this value as its connection string. When its row has TypeID 5 or
            ' 6, the value here is the connection string built above, not the raw Value1.
            Case "fctdsn" : strFCTDSN = strValue
            Case "servicerefresh" : strServiceRefresh = strValue
            Case "maxlogfilesize" : strMaxLogFileSize = strValue
            Case "sysservicetimeout" : strSysServiceTimeout = strValue
            Case "defaultqueue" : strDefaultQueue = strValue
            Case "redirectqueue" : strRedirectQueue = strValue
            Case "processmailbody" : strProcessMailBody = strValue
            Case "mailformat" : strMailFormat = strValue
            Case "codebase" : strCodeBase = strValue
            Case "smtpport" : strSMTPPort = strValue
            Case "smtpretries" : strSMTPRetries = strValue
            Case "smtpauthentication" : strSMTPAuthentication = strValue
            Case "emailrequestors" : strEmailRequestors = strValue
            ' SiteID, Region, POP3Port, POP3Timeout and DefaultCallTypeForEmail are converted once
            ' here, so their properties stay Integer. The setting texts declared above are instead
            ' kept unparsed for the services.
            Case "siteid" : intSiteID = ToInteger(strValue)
            Case "region" : intRegion = ToInteger(strValue)
            Case "pop3port" : intPOP3Port = ToInteger(strValue)
            Case "pop3timeout" : intPOP3Timeout = ToInteger(strValue)
            Case "defaultcalltypeforemail" : intDefaultCallTypeForEmail = ToInteger(strValue)
            ' Each Boolean setting below goes through ToBoolean, so any unrecognised text stores
            ' False and overwrites a True left by an earlier load.
            Case "usemastercounters" : blnUseMasterCounters = ToBoolean(strValue)
            Case "pop3ssl" : blnPOP3SSL = ToBoolean(strValue)
            Case "multipop3" : blnMultiPOP3 = ToBoolean(strValue)
            Case "applydefaultqueue" : blnApplyDefaultQueue = ToBoolean(strValue)
            Case "updateduedateonemailupdate" : blnUpdateDueDateOnEmailUpdate = ToBoolean(strValue)
            Case "reopenclosed" : blnReOpenClosed = ToBoolean(strValue)
            Case "applycustomroutingrules" : blnApplyCustomRoutingRules = ToBoolean(strValue)
            Case "appendtask" : blnAppendTask = ToBoolean(strValue)
            Case "owneriscallwatcher" : blnOwnerIsCallWatcher = ToBoolean(strValue)
            Case "notifyowneronemailupdatefromrequestor" : blnNotifyOwnerOnEmailUpdateFromRequestor = ToBoolean(strValue)
            Case "emailresolveandclose" : blnEmailResolveAndClose = ToBoolean(strValue)
            Case "callescalation" : blnCallEscalation = ToBoolean(strValue)
            Case "taskescalation" : blnTaskEscalation = ToBoolean(strValue)
            Case "smtplog" : blnSMTPLog = ToBoolean(strValue)
            ' A name that matches no case falls through the Select without an error or a log
            ' entry, so a misspelt setting simply never takes effect.
            Case "ixvadorsurveys" : blnIxvadorSurveys = ToBoolean(strValue)
        End Select
    End Sub

End Class
