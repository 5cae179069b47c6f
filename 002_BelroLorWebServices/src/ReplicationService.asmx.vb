#Region " Imports "

Option Strict On

Imports System.Transactions
Imports System.ComponentModel
Imports System.Data
Imports System.Web.Services

Imports AlreRen.belroLor.Library
Imports BelroLorWebServices.AppConfiguration

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region

''' <summary>
''' Exposes SOAP web methods that write call, action, audit, escalation, asset, billing and
''' attachment records into a SQL Server database, and one method that reads an attachment back.
''' Most Set_ methods follow one pattern: open a TransactionScope, build a SqlDatabase from the
''' shared connection string, and probe the target table with a SELECT on the record's key. If no
''' row comes back they run a hand-built INSERT, otherwise an UPDATE keyed on the same columns, and
''' they return True only when that write reports an affected row. Set_AuditLogAttachmentAndBLOB and
''' Manage_DBRecords work differently: they first delete, then copy caller rows into a schema
''' fetched with SELECT TOP 1 and insert them through parameterised commands with UpdateDataSet. No
''' state is shared between calls beyond the connection string, so the methods can be called in any
''' order.
''' </summary>
<System.Web.Services.WebService([Namespace]:="http://alreren.com/webservices/")> _
Public Class ReplicationService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read once when the service instance is created. Each web method builds its own SqlDatabase
    ''' from this string instead of holding a connection, so every command a call issues runs inside
    ''' that call's own TransactionScope.
    ''' </summary>
    Dim strConnect As String = ConnectionStringSettings.ConnectionString

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Runs the designer initialisation, which only creates the components container that Dispose
    ''' later releases.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Releases the designer container only on an explicit dispose, when disposing is True, and
    ''' then always hands on to the base WebService.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Set AuditLog Table "

    ''' <summary>
    ''' Writes one tbl_CallAudit row keyed on ActionCount. When the probe finds nothing, the INSERT
    ''' writes ActionCount along with every other listed column; when a row exists, the UPDATE
    ''' rewrites all columns except the key. Text goes in as N'...' literals with single quotes
    ''' doubled, so it's becomes it''s. Dates become quoted literals or null, and integers are
    ''' written as their decimal text. Any exception inside the Try ends as a False result.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_AuditLog(ByVal intActionCount As Int32, ByVal intCallID As Int32, ByVal intLinkID As Int32, ByVal intSiteID As Int32, _
    ByVal intActionID As Int32, ByVal strActionDate As String, ByVal strPerformedOn As String, ByVal intTimeWorked As Int32, _
    ByVal intUserID As Int32, ByVal strDescription As String, ByVal strNotes As String, ByVal strHeaders As String, _
    ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String, ByVal strMailBcc As String, _
    ByVal strSubject As String, ByVal intResUserID As Int32, ByVal intIsUnRead As Int32, ByVal intFlag As Int32) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' SendMail is written as 0 on both the insert and the update, whatever the caller sends;
        ' no parameter feeds it.
        Dim intSendMail As Int32 = 0
        ' SysReplication is likewise written as 0 on both paths, so an existing row has that
        ' column reset to 0 by every update.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so a skipped write, a write touching no rows and a caught exception all
        ' return False.
        Dim blnSetAuditLog As Boolean = False

        ' IsNumeric on an Int32 argument always returns True, so this guard admits every call.
        If IsNumeric(intActionCount) = True Then

            ' Commands run on connections opened inside this scope enlist in its transaction,
            ' which commits only if Complete is reached before End Using disposes the scope.
            Using ts As New TransactionScope

                Try

                    'Instantiate new database object
                    Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)
                    ' Only whether a row comes back matters, not the value read. For ActionCount
                    ' 1234 the text is SELECT ActionCount From tbl_CallAudit Where
                    ' ActionCount=1234.
                    SQLIUD = "SELECT ActionCount From tbl_CallAudit Where ActionCount=" & intActionCount.ToString
                    ' ExecuteReader returns an IDataReader; under Option Strict On the cast to
                    ' SqlDataReader has to be written with CType.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    ' A successful first Read means the key already exists, so the method updates
                    ' that row instead of inserting a second one with the same ActionCount.
                    If objDataReader.Read = True Then
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' The reader is closed before the write, so the next command is not issued
                    ' while a reader is still open.
                    objDataReader.Close()
                    objDataReader = Nothing

                    ' Each date string is turned into a SQL fragment held in the same variable.
                    ' Text that IsDate accepts is wrapped in single quotes for SQL Server to
                    ' parse. Anything else, such as abc, Nothing or empty text, becomes the bare
                    ' keyword null. These lines must run exactly once, after the probe and before
                    ' the statements are built: a second pass would see the quoted text, reject it
                    ' as a date and turn it into null.
                    If IsDate(strPerformedOn) = True Then strPerformedOn = "'" & strPerformedOn & "'" Else strPerformedOn = "null"
                    If IsDate(strActionDate) = True Then strActionDate = "'" & strActionDate & "'" Else strActionDate = "null"

                    ' The column list and the value list are matched by position, with 21 entries
                    ' in each. Adding, removing or reordering a column means editing both strings
                    ' in step, or values land in the wrong columns.
                    If blnInsert = True Then

                        'String for Columns for Insert 
                        strSQLFields = "(ActionCount, CallID, LinkID, SiteID, ActionID, ActionDate, UserID, " & _
                        "Description, MailFrom, MailTo, MailCc, MailBcc, Subject, Notes, PerformedOn, TimeWorked, ResUserID, SendMail, IsUnRead, Flag, SysReplication)"

                        'String for Values for Insert
                        strSQLValues = "(" & intActionCount.ToString & ", " & _
                        intCallID.ToString & ", " & _
                        intLinkID.ToString & ", " & _
                        intSiteID.ToString & ", " & _
                        intActionID.ToString & ", " & _
                        strActionDate & ", " & _
                        intUserID.ToString & ", N'" & _
                        Replace(strDescription, "'", "''") & "', N'" & _
                        Replace(strMailFrom, "'", "''") & "', N'" & _
                        Replace(strMailTo, "'", "''") & "', N'" & _
                        Replace(strMailCc, "'", "''") & "', N'" & _
                        Replace(strMailBcc, "'", "''") & "', N'" & _
                        Replace(strSubject, "'", "''") & "', N'" & _
                        Replace(strNotes, "'", "''") & "', " & _
                        strPerformedOn & ", " & _
                        intTimeWorked.ToString & ", " & _
                        intResUserID.ToString & ", " & _
                        intSendMail.ToString & ", " & _
                        intIsUnRead.ToString & ", " & _
                        intFlag.ToString & ", " & _
                        intSysReplication & ")"

                        'Action Log Insert string
                        SQLIUD = "INSERT INTO tbl_CallAudit " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Action Log Update string
                        SQLIUD = "UPDATE tbl_CallAudit Set " & _
                        "CallID = " & intCallID.ToString & ", " & _
                        "LinkID = " & intLinkID.ToString & ", " & _
                        "SiteID = " & intSiteID.ToString & ", " & _
                        "ActionID = " & intActionID.ToString & ", " & _
                        "ActionDate = " & strActionDate & ", " & _
                        "UserID = " & intUserID.ToString & ", " & _
                        "Description = N'" & Replace(strDescription, "'", "''") & "', " & _
                        "MailFrom = N'" & Replace(strMailFrom, "'", "''") & "', " & _
                        "MailTo = N'" & Replace(strMailTo, "'", "''") & "', " & _
                        "MailCc = N'" & Replace(strMailCc, "'", "''") & "', " & _
                        "MailBcc = N'" & Replace(strMailBcc, "'", "''") & "', " & _
                        "Subject = N'" & Replace(strSubject, "'", "''") & "', " & _
                        "Notes = N'" & Replace(strNotes, "'", "''") & "', " & _
                        "PerformedOn = " & strPerformedOn & ", " & _
                        "TimeWorked = " & intTimeWorked.ToString & ", " & _
                        "ResUserID = " & intResUserID.ToString & ", " & _
                        "SendMail = " & intSendMail.ToString & ", " & _
                        "IsUnRead = " & intIsUnRead.ToString & ", " & _
                        "Flag = " & intFlag.ToString & ", " & _
                        "SysReplication = " & intSysReplication.ToString & " " & _
                        "WHERE ActionCount = " & intActionCount.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetAuditLog = True
                    ' Clears only the local reference; the transaction's outcome is still decided
                    ' by Complete below.
                    objDatabase = Nothing

                Catch ex As Exception
                    ' A failure in the probe, in the SQL text or in the write is not passed on;
                    ' the caller only sees False.
                    blnSetAuditLog = False
                End Try

                ' Marks the work in the scope for commit when End Using disposes it.
                ts.Complete()

            End Using

        End If

        ' True means the INSERT or UPDATE reported at least one affected row.
        Return blnSetAuditLog

    End Function

#End Region

#Region " Set AuditLogAttachment Table "

    ''' <summary>
    ''' Writes one tbl_CallAuditAttach row identified by the pair ActionCount and SeqNum, storing
    ''' the file name and size but no file bytes. The probe and the UPDATE's WHERE clause both use
    ''' that pair, so attachments 1 and 2 of the same action stay separate rows. The UPDATE also
    ''' assigns ActionCount and SeqNum the very values it matched on, which leaves them unchanged.
    ''' Returns True when a row was written and False otherwise or on any exception.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_AuditLogAttachment(ByVal intCallID As Int32, ByVal intActionCount As Int32, _
    ByVal intSeqNum As Int32, ByVal strFileName As String, ByVal intFileSize As Int32, _
    ByVal intSiteID As Int32) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        Dim intSendMail As Int32 = 0
        ' Written as 0 on both the insert and the update, whatever the row held before.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so every path that does not reach a successful write returns False.
        Dim blnSetAuditLogAttachment As Boolean = False

        ' Always True for an Int32 argument, so the scope below runs on every call.
        If IsNumeric(intActionCount) = True Then

            ' The probe and the write share this scope's transaction.
            Using ts As New TransactionScope

                Try

                    'Instantiate new database object
                    Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                    'determine whether to update record if the record exists
                    SQLIUD = "SELECT ActionCount FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " AND SeqNum = " & intSeqNum.ToString
                    ' For ActionCount 50 and SeqNum 2 the probe reads SELECT ActionCount FROM
                    ' tbl_CallAuditAttach WHERE ActionCount = 50 AND SeqNum = 2; a hit means that
                    ' exact attachment slot exists.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    'Evaluate result of objDataReader
                    If (objDataReader.Read()) Then
                        ' The pair already exists, so the UPDATE below overwrites CallID,
                        ' Filename, FileSize and SiteID for it.
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' The reader is closed before the write command is issued.
                    objDataReader.Close()
                    objDataReader = Nothing

                    'evaluate blnInsert
                    If blnInsert = True Then

                        'String for Columns for Insert 
                        strSQLFields = "(CallID, ActionCount, SeqNum, Filename, FileSize, SiteID, SysReplication)"

                        'String for Values for Insert
                        strSQLValues = "(" & intCallID.ToString & ", " & _
                        intActionCount.ToString & ", " & _
                        intSeqNum.ToString & ", N'" & _
                        Replace(strFileName, "'", "''") & "', " & _
                        intFileSize.ToString & ", " & _
                        intSiteID.ToString & ", " & _
                        intSysReplication & ")"

                        'Action Log Insert string
                        SQLIUD = "INSERT INTO tbl_CallAuditAttach " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Action Log Update string
                        SQLIUD = "UPDATE tbl_CallAuditAttach Set " & _
                        "CallID = " & intCallID.ToString & ", " & _
                        "ActionCount = " & intActionCount.ToString & ", " & _
                        "SeqNum = " & intSeqNum.ToString & ", " & _
                        "Filename = N'" & Replace(strFileName, "'", "''") & "', " & _
                        "FileSize = " & intFileSize.ToString & ", " & _
                        "SiteID = " & intSiteID.ToString & ", " & _
                        "SysReplication = " & intSysReplication.ToString & " " & _
                        "WHERE ActionCount = " & intActionCount.ToString & " AND SeqNum = " & intSeqNum.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetAuditLogAttachment = True
                    ' Clears only the local reference; commit or rollback is still decided by the
                    ' scope.
                    objDatabase = Nothing

                Catch ex As Exception
                    ' An exception from any step is reported only as False.
                    blnSetAuditLogAttachment = False
                End Try

                ' Marks the scope's work for commit at End Using.
                ts.Complete()

            End Using

        End If

        ' True only when the INSERT or UPDATE affected at least one row.
        Return blnSetAuditLogAttachment

    End Function

#End Region

#Region " Set Call Table "

    ''' <summary>
    ''' Writes one tbl_Calls row keyed on CallID, taking every column as a separate argument. The
    ''' INSERT writes all 63 listed columns. The UPDATE leaves SiteID, HDUserID, DateEntered,
    ''' ElapsedTime, ClosedOnCall, Notification, EmailNotification, OpenNotificationOnLog and
    ''' CloseNotificationOnLog as stored. GUID strings go in as plain '...' literals, while the
    ''' other text fields use N'...'. intResUserID is declared as a String, so a non-numeric value
    ''' can be stored as null. Returns True when the write affected a row.
    ''' </summary>
    <WebMethod()> _
 Public Function Set_Call( _
 ByVal intCallID As Int32, _
 ByVal intCallPID As Int32, _
 ByVal intSiteID As Int32, _
 ByVal intHDUserID As Int32, _
 ByVal strDateEntered As String, _
 ByVal strLastUpdated As String, _
 ByVal strClosed As String, _
 ByVal strPerformedOn As String, _
 ByVal intResUserID As String, _
 ByVal strDateStarted As String, _
 ByVal intElapsedTime As Int32, _
 ByVal intCallType As Int32, _
 ByVal intReceivedBy As Int32, _
 ByVal intCallStatusID As Int32, _
 ByVal strSubject As String, _
 ByVal strDescription As String, _
 ByVal intHotNewsID As Int32, _
 ByVal intSolutionTypeID As Int32, _
 ByVal strSolution As String, _
 ByVal intPriorityID As Int32, _
 ByVal intKey1 As Int32, _
 ByVal intKey2 As Int32, _
 ByVal intKey3 As Int32, _
 ByVal strDueDate As String, _
 ByVal intQueueID As Int32, _
 ByVal intGroupID As Int32, _
 ByVal intUserID As Int32, _
 ByVal strEstSolDate As String, _
 ByVal intNotification As Int32, _
 ByVal intEmailNotification As Int32, _
 ByVal intClosedOnCall As Int32, _
 ByVal intDueDateNotification As Int32, _
 ByVal intEstSolDateNotification As Int32, _
 ByVal intOpenNotificationOnLog As Int32, _
 ByVal intCloseNotificationOnLog As Int32, _
 ByVal intCompanyID As Int32, _
 ByVal intContactID As Int32, _
 ByVal strCompanyIDGUID As String, _
 ByVal strContactIDGUID As String, _
 ByVal strCompanyName As String, _
 ByVal strFirstName As String, _
 ByVal strLastName As String, _
 ByVal strEmail As String, _
 ByVal strUsername As String, _
 ByVal strPhone As String, _
 ByVal strDivision As String, _
 ByVal strDepartment As String, _
 ByVal strLocation As String, _
 ByVal strComputer As String, _
 ByVal intReqCompanyID As Int32, _
 ByVal intReqContactID As Int32, _
 ByVal strReqCompanyIDGUID As String, _
 ByVal strReqContactIDGUID As String, _
 ByVal strReqCompanyName As String, _
 ByVal strReqFirstName As String, _
 ByVal strReqLastName As String, _
 ByVal strReqEmail As String, _
 ByVal strReqUsername As String, _
 ByVal strReqPhone As String, _
 ByVal strReqDivision As String, _
 ByVal strReqDepartment As String, _
 ByVal strReqLocation As String, _
 ByVal strReqComputer As String) As Boolean

        ' Holds the probe text first and the INSERT or UPDATE text afterwards.
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both paths.
        Dim intSysReplication As Int32 = 0
        Dim intNewCallID As Integer = 0
        ' Starts False, so a caught exception or a write touching no rows returns False.
        Dim blnSetCall As Boolean = False

        ' Unlike the audit methods, the scope opens before the key check, and the check sits
        ' inside the Try.
        Using ts As New TransactionScope

            Try

                'Instantiate new database object
                Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                'Check if back log record has CallID
                If IsNumeric(intCallID) = True Then

                    'Check if record exists in tbl_Calls
                    SQLIUD = "SELECT SiteID From tbl_Calls Where CallID=" & intCallID.ToString
                    ' The probe selects SiteID only to learn whether a row with this CallID is
                    ' present.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    'objDataReader.read determines whether to insert or update the record.
                    If objDataReader.Read = True Then
                        ' CallID already exists, so the UPDATE is built; its WHERE clause matches
                        ' on CallID only.
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' The reader is closed before the write so the next command is not issued with
                    ' a reader open.
                    objDataReader.Close()
                    objDataReader = Nothing

                    ' Seven date strings each become a quoted literal or the keyword null, reusing
                    ' their own variables. Each must be converted exactly once, because a second
                    ' pass would reject the quoted text and turn it into null.
                    If IsDate(strDateEntered) Then strDateEntered = "'" & strDateEntered & "'" Else strDateEntered = "null"
                    If IsDate(strLastUpdated) Then strLastUpdated = "'" & strLastUpdated & "'" Else strLastUpdated = "null"
                    If IsDate(strClosed) Then strClosed = "'" & strClosed & "'" Else strClosed = "null"
                    If IsDate(strPerformedOn) Then strPerformedOn = "'" & strPerformedOn & "'" Else strPerformedOn = "null"
                    If IsDate(strDateStarted) Then strDateStarted = "'" & strDateStarted & "'" Else strDateStarted = "null"
                    If IsDate(strDueDate) Then strDueDate = "'" & strDueDate & "'" Else strDueDate = "null"
                    If IsDate(strEstSolDate) Then strEstSolDate = "'" & strEstSolDate & "'" Else strEstSolDate = "null"

                    'ResUserID is written as a number, or null when it is not one
                    Dim intResUserIDValue As Int32
                    ' For example, 17 stays 17, while text such as x or 3.5 fails TryParse and is
                    ' written as null. From here on the variable holds SQL text for both
                    ' statements.
                    If Int32.TryParse(intResUserID, intResUserIDValue) Then intResUserID = intResUserIDValue.ToString Else intResUserID = "null"

                    ' The 63 column names and 63 values are paired by position. A column change
                    ' must be made in both strings at the same position.
                    If blnInsert = True Then

                        'String for Columns for Insert - Calls
                        strSQLFields = "(CallID, CallPID, SiteID, SysReplication, HDUserID, DateEntered, LastUpdated, DateStarted, ElapsedTime, CallType, ReceivedBy, CallStatusID, Subject, Description, SolutionTypeID, Solution, PriorityID, Key1, Key2, Key3, QueueID, GroupID, UserID, CompanyID, ContactID, CompanyIDGUID, ContactIDGUID, CompanyName, FirstName, LastName, Email, Username, Phone, Division, Department, Location, Computer, ReqCompanyID, ReqContactID, ReqCompanyIDGUID, ReqContactIDGUID, ReqCompanyName, ReqFirstName, ReqLastName, ReqEmail, ReqUsername, ReqPhone, ReqDivision, ReqDepartment, ReqLocation, ReqComputer, Notification, EmailNotification, OpenNotificationOnLog, CloseNotificationOnLog, ClosedOnCall, Closed, PerformedOn, ResUserID, DueDate, EstSolDate, DueDateNotification, EstSolDateNotification)"

                        'String for Values for Insert
                        strSQLValues = "(" & intCallID.ToString & ", " & _
                        intCallPID.ToString & ", " & _
                        intSiteID.ToString & ", " & _
                        intSysReplication.ToString & ", " & _
                        intHDUserID.ToString & ", " & _
                        strDateEntered & ", " & _
                        strLastUpdated & ", " & _
                        strDateStarted & ", " & _
                        intElapsedTime.ToString & ", " & _
                        intCallType.ToString & ", " & _
                        intReceivedBy.ToString & ", " & _
                        intCallStatusID.ToString & ", N'" & _
                        Replace(strSubject, "'", "''") & "', N'" & _
                        Replace(strDescription, "'", "''") & "', " & _
                        intSolutionTypeID.ToString & ", N'" & _
                        Replace(strSolution, "'", "''") & "', " & _
                        intPriorityID.ToString & ", " & _
                        intKey1.ToString & ", " & _
                        intKey2.ToString & ", " & _
                        intKey3.ToString & ", " & _
                        intQueueID.ToString & ", " & _
                        intGroupID.ToString & ", " & _
                        intUserID.ToString & ", " & _
                        intCompanyID.ToString & ", " & _
                        intContactID.ToString & ", '" & _
                        Replace(strCompanyIDGUID, "'", "''") & "', '" & _
                        Replace(strContactIDGUID, "'", "''") & "', N'" & _
                        Replace(strCompanyName, "'", "''") & "', N'" & _
                        Replace(strFirstName, "'", "''") & "', N'" & _
                        Replace(strLastName, "'", "''") & "', N'" & _
                        Replace(strEmail, "'", "''") & "', N'" & _
                        Replace(strUsername, "'", "''") & "', N'" & _
                        Replace(strPhone, "'", "''") & "', N'" & _
                        Replace(strDivision, "'", "''") & "', N'" & _
                        Replace(strDepartment, "'", "''") & "', N'" & _
                        Replace(strLocation, "'", "''") & "', N'" & _
                        Replace(strComputer, "'", "''") & "', " & _
                        intReqCompanyID.ToString & ", " & _
                        intReqContactID.ToString & ", '" & _
                        Replace(strReqCompanyIDGUID, "'", "''") & "', '" & _
                        Replace(strReqContactIDGUID, "'", "''") & "', N'" & _
                        Replace(strReqCompanyName, "'", "''") & "', N'" & _
                        Replace(strReqFirstName, "'", "''") & "', N'" & _
                        Replace(strReqLastName, "'", "''") & "', N'" & _
                        Replace(strReqEmail, "'", "''") & "', N'" & _
                        Replace(strReqUsername, "'", "''") & "', N'" & _
                        Replace(strReqPhone, "'", "''") & "', N'" & _
                        Replace(strReqDivision, "'", "''") & "', N'" & _
                        Replace(strReqDepartment, "'", "''") & "', N'" & _
                        Replace(strReqLocation, "'", "''") & "', N'" & _
                        Replace(strReqComputer, "'", "''") & "', " & _
                        intNotification.ToString & ", " & _
                        intEmailNotification.ToString & ", " & _
                        intOpenNotificationOnLog.ToString & ", " & _
                        intCloseNotificationOnLog.ToString & ", " & _
                        intClosedOnCall.ToString & ", " & _
                        strClosed & ", " & _
                        strPerformedOn & ", " & _
                        intResUserID.ToString & ", " & _
                        strDueDate & ", " & _
                        strEstSolDate & ", " & _
                        intDueDateNotification.ToString & ", " & _
                        intEstSolDateNotification.ToString & ")"

                        'Call Log Insert string
                        SQLIUD = "INSERT INTO tbl_Calls " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Call Log Update string
                        SQLIUD = "UPDATE tbl_Calls Set " & _
                        "CallPID = " & intCallPID.ToString & ", " & _
                        "SysReplication = " & intSysReplication.ToString & ", " & _
                        "LastUpdated = " & strLastUpdated & ", " & _
                        "Closed = " & strClosed & ", " & _
                        "PerformedOn = " & strPerformedOn & ", " & _
                        "ResUserID = " & intResUserID.ToCharArray & ", " & _
                        "DateStarted = " & strDateStarted & ", " & _
                        "CallType = " & intCallType.ToString & ", " & _
                        "ReceivedBy = " & intReceivedBy.ToString & ", " & _
                        "CallStatusID = " & intCallStatusID.ToString & ", " & _
                        "Subject = N'" & Replace(strSubject, "'", "''") & "', " & _
                        "Description = N'" & Replace(strDescription, "'", "''") & "', " & _
                        "PriorityID = " & intPriorityID.ToString & ", " & _
                        "Key1 = " & intKey1.ToString & ", " & _
                        "Key2 = " & intKey2.ToString & ", " & _
                        "Key3 = " & intKey3.ToString & ", " & _
                        "DueDate = " & strDueDate & ", " & _
                        "QueueID = " & intQueueID.ToString & ", " & _
                        "GroupID = " & intGroupID.ToString & ", " & _
                        "UserID = " & intUserID.ToString & ", " & _
                        "DueDateNotification = " & intDueDateNotification.ToString & ", " & _
                        "EstSolDate = " & strEstSolDate & ", " & _
                        "EstSolDateNotification = " & intEstSolDateNotification.ToString & ", " & _
                        "SolutionTypeID = " & intSolutionTypeID.ToString & ", " & _
                        "Solution = N'" & Replace(strSolution, "'", "''") & "', " & _
                        "CompanyID = " & intCompanyID.ToString & ", " & _
                        "ContactID = " & intContactID.ToString & ", " & _
                        "CompanyIDGUID = '" & Replace(strCompanyIDGUID, "'", "''") & "', " & _
                        "ContactIDGUID = '" & Replace(strContactIDGUID, "'", "''") & "', " & _
                        "CompanyName = N'" & Replace(strCompanyName, "'", "''") & "', " & _
                        "FirstName = N'" & Replace(strFirstName, "'", "''") & "', " & _
                        "LastName = N'" & Replace(strLastName, "'", "''") & "', " & _
                        "Email = N'" & Replace(strEmail, "'", "''") & "', " & _
                        "Username = N'" & Replace(strUsername, "'", "''") & "', " & _
                        "Phone = N'" & Replace(strPhone, "'", "''") & "', " & _
                        "Division = N'" & Replace(strDivision, "'", "''") & "', " & _
                        "Department = N'" & Replace(strDepartment, "'", "''") & "', " & _
                        "Location = N'" & Replace(strLocation, "'", "''") & "', " & _
                        "Computer = N'" & Replace(strComputer, "'", "''") & "', " & _
                        "ReqCompanyID = " & intReqCompanyID.ToString & ", " & _
                        "ReqContactID = " & intReqContactID.ToString & ", " & _
                        "ReqCompanyIDGUID = '" & Replace(strReqCompanyIDGUID, "'", "''") & "', " & _
                        "ReqContactIDGUID = '" & Replace(strReqContactIDGUID, "'", "''") & "', " & _
                        "ReqCompanyName = N'" & Replace(strReqCompanyName, "'", "''") & "', " & _
                        "ReqFirstName = N'" & Replace(strReqFirstName, "'", "''") & "', " & _
                        "ReqLastName = N'" & Replace(strReqLastName, "'", "''") & "', " & _
                        "ReqEmail = N'" & Replace(strReqEmail, "'", "''") & "', " & _
                        "ReqUsername = N'" & Replace(strReqUsername, "'", "''") & "', " & _
                        "ReqPhone = N'" & Replace(strReqPhone, "'", "''") & "', " & _
                        "ReqDivision = N'" & Replace(strReqDivision, "'", "''") & "', " & _
                        "ReqDepartment = N'" & Replace(strReqDepartment, "'", "''") & "', " & _
                        "ReqLocation = N'" & Replace(strReqLocation, "'", "''") & "', " & _
                        "ReqComputer = N'" & Replace(strReqComputer, "'", "''") & "' " & _
                        "WHERE CallID = " & intCallID.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = 0
                    ' An INSERT normally reports 1. An UPDATE reports the number of rows matching
                    ' CallID, so 0 leaves blnSetCall False.
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetCall = True

                End If

                'release the objDatabase object
                objDatabase = Nothing

            Catch ex As Exception
                ' Any exception, including one from the SQL text being rejected, reaches the
                ' caller only as False.
                blnSetCall = False
            End Try

            ' Marks the scope's work for commit at End Using.
            ts.Complete()

        End Using

        ' True only when the write reported at least one affected row.
        Return blnSetCall

    End Function

#End Region

#Region " Set CallEscalations Table "

    ''' <summary>
    ''' Writes one tbl_CallEscalations row keyed on CallID, holding ten integer trigger values and
    ''' SiteID. There is no guard before the scope, so every call probes and writes. The INSERT and
    ''' UPDATE set the same columns, apart from CallID, which the UPDATE uses only in its WHERE
    ''' clause. Returns True when a row was affected.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_CallEscalation(ByVal intCallID As Int32, ByVal intSiteID As Int32, _
    ByVal intTrigger1 As Int32, ByVal intTrigger2 As Int32, ByVal intTrigger3 As Int32, _
    ByVal intTrigger4 As Int32, ByVal intTrigger5 As Int32, ByVal intTrigger6 As Int32, _
    ByVal intTrigger7 As Int32, ByVal intTrigger8 As Int32, ByVal intTrigger9 As Int32, _
    ByVal intTrigger10 As Int32) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both the insert and the update.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so a caught exception or a zero row count returns False.
        Dim blnSetCallEscalation As Boolean = False

        ' The probe and the write run in this one transaction scope.
        Using ts As New TransactionScope

            Try

                'Instantiate new database object
                Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                ''determine whether to update record if the record exists
                SQLIUD = "SELECT SiteID FROM tbl_CallEscalations WHERE CallID=" & intCallID.ToString
                ' The probe reads SiteID only to learn whether an escalation row for this CallID
                ' exists.
                Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                'Evaluate result of objDataReader
                If (objDataReader.Read()) Then
                    ' A row exists, so all ten triggers and SiteID are overwritten in place.
                    blnInsert = False
                Else
                    blnInsert = True
                End If

                ' Closed before the write so the next command is not issued with the reader open.
                objDataReader.Close()
                objDataReader = Nothing

                'evaluate blnInsert
                If blnInsert = True Then

                    'String for Columns for Insert - Call Escalations
                    strSQLFields = "(CallID, SiteID, Trigger1, Trigger2, Trigger3, Trigger4, " & _
                    "Trigger5, Trigger6, Trigger7, Trigger8, Trigger9, Trigger10, SysReplication)"

                    'String for Values for Insert
                    strSQLValues = "(" & intCallID.ToString & ", " & _
                    intSiteID.ToString & ", " & _
                    intTrigger1.ToString & ", " & _
                    intTrigger2.ToString & ", " & _
                    intTrigger3.ToString & ", " & _
                    intTrigger4.ToString & ", " & _
                    intTrigger5.ToString & ", " & _
                    intTrigger6.ToString & ", " & _
                    intTrigger7.ToString & ", " & _
                    intTrigger8.ToString & ", " & _
                    intTrigger9.ToString & ", " & _
                    intTrigger10.ToString & ", " & _
                    intSysReplication.ToString & ")"

                    'Call Escalations Insert string
                    SQLIUD = "INSERT INTO tbl_CallEscalations " & strSQLFields & " VALUES " & strSQLValues

                Else

                    'Call Escalations Update string
                    SQLIUD = "UPDATE tbl_CallEscalations Set " & _
                    "SiteID = " & intSiteID.ToString & ", " & _
                    "Trigger1 = " & intTrigger1.ToString & ", " & _
                    "Trigger2 = " & intTrigger2.ToString & ", " & _
                    "Trigger3 = " & intTrigger3.ToString & ", " & _
                    "Trigger4 = " & intTrigger4.ToString & ", " & _
                    "Trigger5 = " & intTrigger5.ToString & ", " & _
                    "Trigger6 = " & intTrigger6.ToString & ", " & _
                    "Trigger7 = " & intTrigger7.ToString & ", " & _
                    "Trigger8 = " & intTrigger8.ToString & ", " & _
                    "Trigger9 = " & intTrigger9.ToString & ", " & _
                    "Trigger10 = " & intTrigger10.ToString & ", " & _
                    "SysReplication = " & intSysReplication.ToString & " " & _
                    "WHERE CallID = " & intCallID.ToString

                End If

                'execute SQLIUD command and retain number of rows affected
                intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                'check number of affected rows
                If intRowsAffected > 0 Then blnSetCallEscalation = True
                ' Clears only the local reference; the scope still governs the commit.
                objDatabase = Nothing

            Catch ex As Exception
                ' A failure anywhere in the Try is reported only as False.
                blnSetCallEscalation = False
            End Try

            ' Marks the scope's work for commit at End Using.
            ts.Complete()

        End Using

        ' True only when the write affected at least one row.
        Return blnSetCallEscalation

    End Function

#End Region

#Region " Set Billing Table "

    ''' <summary>
    ''' Writes one tbl_Billing row keyed on CallID. Charge and Quote arrive as strings and are
    ''' embedded without quotes as numeric literals. ChargeCompany, SLA, RefNum and Notes go in as
    ''' N'...' text with single quotes doubled. The UPDATE rewrites every column except CallID.
    ''' Returns True when a row was affected.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_Billing(ByVal intCallID As Int32, ByVal intSiteID As Int32, ByVal intNumTransactions As Int32, _
    ByVal intCumulativeTime As Int32, ByVal intEstimatedTime As Int32, ByVal strCharge As String, _
    ByVal intChargeType As Int32, ByVal strChargeCompany As String, ByVal intBilledTo As Int32, _
    ByVal strSLA As String, ByVal strQuote As String, ByVal strRefNum As String, ByVal strNotes As String) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both paths.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so anything short of a successful write returns False.
        Dim blnSetBilling As Boolean = False

        ' Always True for an Int32 argument, so the scope below runs on every call.
        If IsNumeric(intCallID) = True Then

            ' The probe and the write share this scope's transaction.
            Using ts As New TransactionScope

                Try

                    'Instantiate new database object
                    Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                    'determine whether to update record if the record exists
                    SQLIUD = "SELECT SiteID From tbl_Billing Where CallID=" & intCallID.ToString
                    ' The probe reads SiteID only to learn whether billing for this CallID is
                    ' already stored.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    'Evaluate result of objDataReader
                    If (objDataReader.Read()) Then
                        ' A billing row exists, so it is overwritten rather than duplicated.
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' Closed before the write so the next command is not issued while the reader
                    ' is open.
                    objDataReader.Close()
                    objDataReader = Nothing

                    ' A value that IsNumeric accepts is placed in the SQL exactly as typed, so
                    ' 12.50 becomes 12.50. Anything else, including empty text, becomes 0.0, so
                    ' this method never writes null to Charge or Quote.
                    If IsNumeric(strCharge) = False Then strCharge = "0.0"
                    If IsNumeric(strQuote) = False Then strQuote = "0.0"

                    'evaluate blnInsert
                    If blnInsert = True Then

                        'String for Columns for Insert - Billing
                        strSQLFields = "(CallID, SiteID, NumTransactions, CumulativeTime, " & _
                        "EstimatedTime, Charge, ChargeType, ChargeCompany, BilledTo, SLA, Quote, RefNum, Notes, SysReplication)"

                        'String for Values for Insert
                        strSQLValues = "(" + intCallID.ToString + ", " & _
                        intSiteID.ToString & ", " & _
                        intNumTransactions.ToString & ", " & _
                        intCumulativeTime.ToString & ", " & _
                        intEstimatedTime.ToString & ", " & _
                        strCharge & ", " & _
                        intChargeType.ToString & ", N'" & _
                        Replace(strChargeCompany, "'", "''") & "', " & _
                        intBilledTo.ToString & ", N'" & _
                        Replace(strSLA, "'", "''") & "', " & _
                        strQuote & ", N'" & _
                        Replace(strRefNum, "'", "''") & "', N'" & _
                        Replace(strNotes, "'", "''") & "', " & _
                        intSysReplication & ")"

                        'Billing Insert string
                        SQLIUD = "INSERT INTO tbl_Billing " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Billing Update string
                        SQLIUD = "UPDATE tbl_Billing Set " & _
                        "SiteID = " & intSiteID.ToString & ", " & _
                        "NumTransactions = " & intNumTransactions.ToString & ", " & _
                        "CumulativeTime = " & intCumulativeTime.ToString & ", " & _
                        "EstimatedTime = " & intEstimatedTime.ToString & ", " & _
                        "Charge = " & strCharge & ", " & _
                        "ChargeType = " & intChargeType.ToString & ", " & _
                        "ChargeCompany = N'" & Replace(strChargeCompany, "'", "''") & "', " & _
                        "BilledTo = " & intBilledTo.ToString & ", " & _
                        "SLA = N'" & Replace(strSLA, "'", "''") & "', " & _
                        "Quote = " & strQuote & ", " & _
                        "RefNum = N'" & Replace(strRefNum, "'", "''") & "', " & _
                        "Notes = N'" & Replace(strNotes, "'", "''") & "', " & _
                        "SysReplication = " & intSysReplication.ToString & " " & _
                        "WHERE CallID = " & intCallID.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetBilling = True
                    objDatabase = Nothing

                Catch ex As Exception
                    blnSetBilling = False
                End Try

                ts.Complete()

            End Using

        End If

        Return blnSetBilling

    End Function

#End Region

#Region " Set AuditLogAttachmentAndBLOB "

    ''' <summary>
    ''' Replaces one attachment slot, including its file bytes, from a caller DataSet whose first
    ''' table's first row supplies ActionCount and SeqNum. The method deletes any stored row for
    ''' that pair, loads the table's schema, and copies every source row into it column by column.
    ''' It then inserts those rows through a parameterised command, so the FileObject bytes pass as
    ''' a binary parameter rather than as SQL text. The result is converted from a Boolean with
    ''' CInt.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_AuditLogAttachmentAndBLOB(ByVal objSourceDBTableDataSet As DataSet) As Integer

        'define local variables
        Dim dsDestinationDBTableDataSet As DataSet = New DataSet
        Dim intActionCount As Integer
        Dim intSeqNum As Integer
        Dim intRowsAffected As Integer
        Dim strSQLFields As String
        Dim strSQLValues As String
        Dim strSQLIUD As String
        ' Becomes True only when UpdateDataSet reports at least one inserted row.
        Dim blnSetAuditLogAttachmentAndBLOB As Boolean = False

        ' The DELETE and the inserts share this scope, so both are committed together at Complete.
        Using ts As New TransactionScope

            Try

                'instantiate new database object
                Dim objDatabase As New Sql.SqlDatabase(strConnect)

                'Read value for ActionCount from objSourceDBTableDataSet
                If Not IsDBNull(objSourceDBTableDataSet.Tables(0).Rows(0).Item("ActionCount")) Then

                    ' Only the first row's key is read. If the table has no rows, Rows(0) throws,
                    ' and the Catch returns 0.
                    intActionCount = CInt(objSourceDBTableDataSet.Tables(0).Rows(0).Item("ActionCount"))

                Else

                    ' A DBNull key falls back to 0, so the DELETE below then targets ActionCount
                    ' 0.
                    intActionCount = 0

                End If

                'Read value for SeqNum from objSourceDBTableDataSet
                If Not IsDBNull(objSourceDBTableDataSet.Tables(0).Rows(0).Item("SeqNum")) Then

                    intSeqNum = CInt(objSourceDBTableDataSet.Tables(0).Rows(0).Item("SeqNum"))

                Else

                    ' Likewise a DBNull SeqNum becomes 0 for the DELETE.
                    intSeqNum = 0

                End If

                'Delete existing rows if any for a specific SeqNum for a specific ActionCount
                strSQLIUD = "DELETE FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " AND SeqNum = " & intSeqNum.ToString

                ' The count is overwritten later; a slot with no stored row simply deletes
                ' nothing.
                intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, strSQLIUD)

                'Instantiate dsDBTable
                strSQLIUD = "SELECT TOP 1 * FROM tbl_CallAuditAttach"
                ' SELECT TOP 1 * brings back the table's columns to copy into. Any single existing
                ' row it returns stays Unchanged, and UpdateDataSet sends only Added rows to the
                ' insert command, so that row is not written again.
                dsDestinationDBTableDataSet = objDatabase.ExecuteDataSet(CommandType.Text, strSQLIUD)
                'Provide a Name for the Action Log Download DataSet
                dsDestinationDBTableDataSet.DataSetName = "tbl_CallAuditAttach"

                'copy the rows from objSourceDBTableDataSet to dsDestinationDBTableDataSet
                Dim SourceDTAL As DataTable = objSourceDBTableDataSet.Tables(0)
                ' The first table of the fetched DataSet is the destination that the copied rows
                ' are added to.
                Dim DestinationDTAL As DataTable = dsDestinationDBTableDataSet.Tables(0)
                Dim DRAttachment As DataRow
                Dim intAL As Integer
                Dim intColumn As Integer

                'Copy rows from CallAuditAttach to Local Data Table
                For intAL = 0 To SourceDTAL.Rows.Count - 1

                    ' NewRow gives a row with the destination's columns, detached until Rows.Add.
                    DRAttachment = DestinationDTAL.NewRow

                    ' Columns are copied by position. The source row's first N columns must
                    ' therefore line up, in order and with convertible types, with the
                    ' destination's N columns. A source with fewer columns throws, and the method
                    ' returns 0.
                    For intColumn = 0 To DestinationDTAL.Columns.Count - 1

                        DRAttachment.Item(intColumn) = SourceDTAL.Rows(intAL).Item(intColumn)

                    Next

                    ' Rows.Add puts the row in the Added state, which is what makes UpdateDataSet
                    ' run the insert command for it.
                    DestinationDTAL.Rows.Add(DRAttachment)

                Next

                'define values for UpdateCommand
                Dim UpdateCommand As System.Data.Common.DbCommand
                ' UpdateDataSet takes a DbCommand object, so one is created with empty text here
                ' and given its INSERT text below.
                UpdateCommand = objDatabase.GetSqlStringCommand(String.Empty)

                'Define Update Parameter Field and Value Names
                strSQLFields = "(CallID, ActionCount, SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                ' Each placeholder here has a matching AddInParameter below, which binds it to the
                ' source column of the same name.
                strSQLValues = "(@CallID, @ActionCount, @SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"

                UpdateCommand.CommandText = "Insert Into tbl_CallAuditAttach " & strSQLFields & " Values " & strSQLValues
                ' Binding each parameter to a source column with DataRowVersion.Current lets
                ' UpdateDataSet fill it from every Added row in turn, so one command inserts any
                ' number of rows.
                objDatabase.AddInParameter(UpdateCommand, "@CallID", DbType.Int32, "CallID", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@ActionCount", DbType.Int32, "ActionCount", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@SeqNum", DbType.Int32, "SeqNum", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@Filename", DbType.String, "Filename", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@FileSize", DbType.Int32, "FileSize", DataRowVersion.Current)
                ' FileObject goes as DbType.Binary, so the attachment bytes are sent as parameter
                ' data rather than built into the SQL text.
                objDatabase.AddInParameter(UpdateCommand, "@FileObject", DbType.Binary, "FileObject", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@UpdateGUID", DbType.String, "UpdateGUID", DataRowVersion.Current)
                objDatabase.AddInParameter(UpdateCommand, "@SiteID", DbType.Int32, "SiteID", DataRowVersion.Current)
                ' This command is passed in UpdateDataSet's insert position with no update or
                ' delete command; with UpdateBehavior.Standard, an error stops the batch and
                ' reaches the Catch.
                objDatabase.AddInParameter(UpdateCommand, "@SysReplication", DbType.Int32, "SysReplication", DataRowVersion.Current)

                'initialize intRowsAffected
                intRowsAffected = 0

                'execute UpdateDataSet Method
                intRowsAffected = objDatabase.UpdateDataSet(dsDestinationDBTableDataSet, DestinationDTAL.TableName, UpdateCommand, Nothing, Nothing, Microsoft.Practices.EnterpriseLibrary.Data.UpdateBehavior.Standard)

                'release objDatabase
                objDatabase = Nothing

                'check number of affected rows
                If intRowsAffected > 0 Then blnSetAuditLogAttachmentAndBLOB = True

            Catch ex As Exception
                ' Leaving before Complete rolls back the delete.
                Return CInt(False)
            End Try

            ' Reached only when no exception occurred, so the delete and the inserts commit
            ' together.
            ts.Complete()

        End Using

        ' CInt(True) is -1 in Visual Basic, so success returns -1. An empty source table, like a
        ' failure, returns 0.
        Return CInt(blnSetAuditLogAttachmentAndBLOB)

    End Function

#End Region

#Region " Manage Setup DB Tables "

    ' ''' <summary>
    ' ''' Web service method to insert, update or delete records into the specified DB Table
    ' ''' </summary>
    ' ''' <param name="strTableName">Name of the DB table data to be set into requested web server DB table</param>
    ' ''' <param name="intAppend">Determines whether or not to retain existing records which may not be in Source table.</param>
    ' ''' <param name="objSourceDBTableDataSet">Set of records to be set into the DB table DB to replace</param>
    <WebMethod()> _
    Public Function Manage_DBRecords(ByVal strTableName As String, _
    ByVal intAppend As Integer, ByVal objSourceDBTableDataSet As DataSet) As Integer

        'define values to be returned
        Dim intRowsAffected As Integer
        ' Replaced by the schema fetched from strTableName; rows copied from the caller are added
        ' to its first table.
        Dim dsDestinationDBTableDataSet As DataSet = New DataSet
        Dim strSQLIUD As String

        ' The optional DELETE of all rows and the following inserts share this scope, so they
        ' commit together or not at all.
        Using ts As New TransactionScope

            ' The name check below accepts only word characters, dots and square brackets.
            ' dbo.tbl_Calls or [dbo].[tbl_Calls] pass, while a name with a space, quote or
            ' semicolon throws, and the method returns -99.
            Try

                'accept only plain table names
                If Not System.Text.RegularExpressions.Regex.IsMatch(strTableName, "^[\w\.\[\]]+$") Then Throw New ArgumentException("Invalid table name.", "strTableName")

                'instantiate new database object
                Dim objDatabase As New Sql.SqlDatabase(strConnect)

                'evaluate intAppend
                If intAppend = 0 Then

                    'delete all records from intDBTableToUpdate
                    strSQLIUD = "DELETE FROM " & strTableName
                    ' With intAppend 0 the table is emptied first, making the copy a full
                    ' replacement; any other value keeps existing rows and adds to them. The
                    ' delete count is discarded, because the return value is overwritten by the
                    ' insert count below.
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, strSQLIUD)

                End If

                'instantiate dsDBTable
                strSQLIUD = "SELECT TOP 1 * FROM " & strTableName
                ' SELECT TOP 1 * supplies the destination columns. A row it returns stays
                ' Unchanged and is not re-inserted, because only Added rows reach the insert
                ' command.
                dsDestinationDBTableDataSet = objDatabase.ExecuteDataSet(CommandType.Text, strSQLIUD)

                'provide name for the dsDBTable
                dsDestinationDBTableDataSet.DataSetName = strTableName

                'copy the rows from objSourceDBTableDataSet to dsDestinationDBTableDataSet
                Dim SourceDT As DataTable = objSourceDBTableDataSet.Tables(0)
                ' The destination's columns, not the source's, decide how many values each copied
                ' row takes.
                Dim DestinationDT As DataTable = dsDestinationDBTableDataSet.Tables(0)
                Dim DR As DataRow
                Dim int1, int2 As Integer

                ' Each source row becomes one new destination row; an empty source table inserts
                ' nothing and the method returns 0.
                For int1 = 0 To SourceDT.Rows.Count - 1

                    ' NewRow carries the destination schema, so values are converted to its column
                    ' types on assignment.
                    DR = DestinationDT.NewRow

                    ' Copying is by position, so the source's columns must be in the table's
                    ' order; extra trailing source columns are ignored, and too few throw and
                    ' return -99.
                    For int2 = 0 To DestinationDT.Columns.Count - 1

                        DR.Item(int2) = SourceDT.Rows(int1).Item(int2)

                    Next

                    ' Rows.Add marks the row Added, the state UpdateDataSet sends to the insert
                    ' command.
                    DestinationDT.Rows.Add(DR)

                Next

                'write the copied rows to the table, each value a parameter bound to its column
                Dim InsertCommand As System.Data.Common.DbCommand = objDatabase.GetSqlStringCommand(String.Empty)
                ' Both lists start empty and gain a leading ", " per column; the first separator
                ' is cut off when the statement is assembled.
                Dim strSQLFields As String = ""
                Dim strSQLValues As String = ""
                ' For columns Id and Name the loop yields ", [Id], [Name]" and ", @p0, @p1", which
                ' become [Id], [Name] and @p0, @p1 after Substring(2).
                For int2 = 0 To DestinationDT.Columns.Count - 1
                    strSQLFields = strSQLFields & ", [" & DestinationDT.Columns(int2).ColumnName & "]"
                    strSQLValues = strSQLValues & ", @p" & int2.ToString
                    ' Each parameter is named by position and bound by SourceColumn, with no
                    ' DbType given, so its type is taken from the value each row supplies.
                    InsertCommand.Parameters.Add(New SqlClient.SqlParameter With {.ParameterName = "@p" & int2.ToString, .SourceColumn = DestinationDT.Columns(int2).ColumnName})
                Next
                ' Column names are bracketed, so names with spaces or reserved words still work in
                ' the column list.
                InsertCommand.CommandText = "INSERT INTO " & strTableName & " (" & strSQLFields.Substring(2) & ") VALUES (" & strSQLValues.Substring(2) & ")"
                ' The insert command is passed in UpdateDataSet's insert position with no update
                ' or delete command, and the returned row count becomes the method's result.
                intRowsAffected = objDatabase.UpdateDataSet(dsDestinationDBTableDataSet, DestinationDT.TableName, InsertCommand, Nothing, Nothing, Microsoft.Practices.EnterpriseLibrary.Data.UpdateBehavior.Standard)

            Catch ex As Exception
                ' Leaving before Complete rolls back the delete.
                Return -99
            End Try

            ' Reached only when no exception occurred, so the delete and the inserts commit
            ' together.
            ts.Complete()

        End Using

        ' The number of rows inserted. The count from the earlier DELETE is never returned, and
        ' any failure returns -99 instead.
        Return intRowsAffected

    End Function

#End Region

#Region " Get Attachment "
    'Function to return attachment to the desktop client
    <WebMethod()> _
    Public Function Get_Attachment(ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As System.Data.DataSet

        'define local variables
        Dim Attachment As DataSet = New DataSet
        ' Holds the SELECT for the requested attachment pair.
        Dim strSQLIUD As String

        ' The read runs inside its own scope like the writes, though it changes nothing.
        Using ts As New TransactionScope

            Try

                'instantiate new database object
                Dim objDatabase As New Sql.SqlDatabase(strConnect)

                'get the Attachment file bytestream from the webserver
                strSQLIUD = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach Where ActionCount=" & CStr(intActionCount) & " AND SeqNum=" & CStr(intSeqNum)

                'provide name for the Attachments dataset
                Attachment.DataSetName = "Attachments"

                'execute command and return as DataSet
                Attachment = objDatabase.ExecuteDataSet(CommandType.Text, strSQLIUD)

                'release the database object
                objDatabase = Nothing

            Catch ex As Exception
            End Try

            ' Marks the scope complete; the read made no changes to commit.
            ts.Complete()

        End Using

        ' On success this holds FileName, FileSize and FileObject for rows matching the pair, with
        ' an empty table when none match. On failure the exception is discarded and the DataSet
        ' created at the start is returned with no tables.
        Return Attachment

    End Function

#End Region

#Region " Set CallAssets Table "

    ''' <summary>
    ''' Writes one tbl_CallAssets row identified by the pair CallID and AssetID, so one call can
    ''' list several assets as separate rows. The probe and the UPDATE's WHERE clause both use that
    ''' pair, and the UPDATE reassigns the matched key values along with SiteID and Removed. Returns
    ''' True when the write affected a row.
    ''' </summary>
    <WebMethod()> _
        Public Function Set_CallAsset(ByVal intCallID As Int32, ByVal intSiteID As Int32, ByVal intAssetID As Int32, ByVal intRemoved As Int32) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both the insert and the update.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so a caught exception or a zero row count returns False.
        Dim blnSetCallAssets As Boolean = False

        ' Always True for an Int32 argument, so the scope below runs on every call.
        If IsNumeric(intCallID) = True Then

            ' The probe and the write share this scope's transaction.
            Using ts As New TransactionScope

                Try

                    'instantiate new database object
                    Dim objDatabase As Sql.SqlDatabase = New SqlDatabase(strConnect)

                    'determine whether to update record if the record exists
                    SQLIUD = "SELECT AssetID From tbl_CallAssets WHERE CallID = " & intCallID.ToString & " AND AssetID = " & intAssetID.ToString
                    ' For CallID 9 and AssetID 4 the probe matches CallID = 9 AND AssetID = 4; any
                    ' hit means that asset is already linked to the call.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    'Evaluate result of objDataReader
                    If (objDataReader.Read()) Then
                        ' The link exists, so Removed and SiteID are overwritten in place.
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' Closed before the write command is issued.
                    objDataReader.Close()
                    objDataReader = Nothing

                    'evaluate blnInsert
                    If blnInsert = True Then

                        ' Five columns, matched by position with the five values below.
                        strSQLFields = "(CallID, SiteID, AssetID, Removed, SysReplication)"

                        strSQLValues = "(" & intCallID.ToString & ", " & _
                        intSiteID.ToString & ", " & _
                        intAssetID.ToString & ", " & _
                        intRemoved.ToString & ", " & _
                        intSysReplication & ")"

                        'Call Asset Insert string
                        SQLIUD = "INSERT INTO tbl_CallAssets " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Call Asset SQLIUD command
                        SQLIUD = "UPDATE tbl_CallAssets Set " & _
                        "CallID = " & intCallID.ToString & ", " & _
                        "SiteID = " & intSiteID.ToString & ", " & _
                        "AssetID = " & intAssetID.ToString & ", " & _
                        "Removed = " & intRemoved.ToString & ", " & _
                        "SysReplication = " & intSysReplication.ToString & " " & _
                        "WHERE CallID = " & intCallID.ToString & " AND AssetID = " & intAssetID.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetCallAssets = True
                    ' Clears only the local reference; the scope still decides the commit.
                    objDatabase = Nothing

                Catch ex As Exception
                    ' Any exception is reported only as False.
                    blnSetCallAssets = False
                End Try

                ' Marks the scope's work for commit at End Using.
                ts.Complete()

            End Using


        End If

        ' True only when the write affected at least one row.
        Return blnSetCallAssets

    End Function

#End Region

#Region " Set CallActions Table "

    ''' <summary>
    ''' Writes one tbl_Actions row identified by the pair CallActionID and CallID. The INSERT writes
    ''' all 36 listed columns. The UPDATE leaves SiteID, HDUserID and DateEntered as stored and
    ''' matches on both key columns. Dates become quoted literals or null, GUIDs plain '...' text,
    ''' and other text N'...' with single quotes doubled. Returns True when a row was affected.
    ''' </summary>
    <WebMethod()> _
   Public Function Set_Action(ByVal intCallActionID As Int32, ByVal intCallID As Int32, _
   ByVal intSiteID As Int32, ByVal intHDUserID As Int32, ByVal strDateEntered As String, _
   ByVal strLastUpdated As String, ByVal strDateStarted As String, ByVal strDueDate As String, _
   ByVal strDateCompleted As String, ByVal strActionTitle As String, ByVal strActionDescription As String, _
   ByVal strNotes As String, ByVal strResolution As String, ByVal intActionTypeID As Int32, _
   ByVal intActionCustom1ID As Int32, ByVal intActionCustom2ID As Int32, ByVal intActionCustom3ID As Int32, _
   ByVal intActionStatusID As Int32, ByVal intPercentComplete As Int32, ByVal intRiskID As Int32, _
   ByVal intActionCheck1 As Int32, ByVal intAssignedToCompanyID As Int32, ByVal intAssignedToContactID As Int32, _
   ByVal strAssignedToCompanyIDGUID As String, ByVal strAssignedToContactIDGUID As String, _
   ByVal strAssignedToCompanyName As String, ByVal strAssignedToFirstName As String, _
   ByVal strAssignedToLastName As String, ByVal strAssignedToEmail As String, _
   ByVal strAssignedToUsername As String, ByVal strAssignedToPhone As String, _
   ByVal strAssignedToDivision As String, ByVal strAssignedToDepartment As String, _
   ByVal strAssignedToLocation As String, ByVal strAssignedToComputer As String) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both paths.
        Dim intSysReplication As Int32 = 0
        ' Starts False, so a caught exception or a zero row count returns False.
        Dim blnSetAction As Boolean = False

        ' The scope opens before the key check, and the check and the write both run inside it.
        Using ts As New TransactionScope

            ' Creating the database object inside the Try sends any failure from here on to the
            ' False result.
            Try

                'Instantiate new database object
                Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                'Check if back log record has CallActionID and CallID
                If IsNumeric(intCallActionID) = True And _
                IsNumeric(intCallID) = True Then

                    'Check if record exists in tbl_Actions
                    SQLIUD = "SELECT SiteID FROM tbl_Actions WHERE CallActionID = " & intCallActionID.ToString & " AND CallID = " & intCallID.ToString
                    ' The probe reads SiteID only to learn whether this action exists under this
                    ' call.
                    Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                    'objDataReader.read determines whether to insert or update the record.
                    If objDataReader.Read = True Then
                        ' The pair exists, so the UPDATE is built with CallActionID and CallID in
                        ' its WHERE clause.
                        blnInsert = False
                    Else
                        blnInsert = True
                    End If

                    ' Closed before the write so the next command is not issued with the reader
                    ' open.
                    objDataReader.Close()
                    objDataReader = Nothing

                    ' Five date strings each become a quoted literal or null, once only, since a
                    ' second pass would turn the quoted text into null.
                    If IsDate(strDateEntered) Then strDateEntered = "'" & strDateEntered & "'" Else strDateEntered = "null"
                    If IsDate(strLastUpdated) Then strLastUpdated = "'" & strLastUpdated & "'" Else strLastUpdated = "null"
                    If IsDate(strDateStarted) Then strDateStarted = "'" & strDateStarted & "'" Else strDateStarted = "null"
                    If IsDate(strDueDate) Then strDueDate = "'" & strDueDate & "'" Else strDueDate = "null"
                    If IsDate(strDateCompleted) Then strDateCompleted = "'" & strDateCompleted & "'" Else strDateCompleted = "null"

                    ' The INSERT lists 36 columns and 36 values that pair by position, so a column
                    ' change must be made in both strings together.
                    If blnInsert = True Then

                        'String for Columns for Insert - Action 
                        strSQLFields = "(CallActionID, CallID, SiteID, SysReplication, HDUserID, " & _
                        "DateEntered, LastUpdated, DateStarted, DueDate, DateCompleted, " & _
                        "ActionTitle, ActionDescription, Notes, Resolution, ActionTypeID, " & _
                        "ActionCustom1ID, ActionCustom2ID, ActionCustom3ID, ActionStatusID, " & _
                        "PercentComplete, RiskID, ActionCheck1, " & _
                        "AssignedToCompanyID, AssignedToContactID, AssignedToCompanyIDGUID, " & _
                        "AssignedToContactIDGUID, AssignedToCompanyName, AssignedToFirstName, " & _
                        "AssignedToLastName, AssignedToEmail, AssignedToUsername, AssignedToPhone, " & _
                        "AssignedToDivision, AssignedToDepartment, AssignedToLocation, " + _
                        "AssignedToComputer)"

                        'String for Values for Insert
                        strSQLValues = "(" & intCallActionID.ToString & ", " & _
                        intCallID.ToString & ", " & _
                        intSiteID.ToString & ", " & _
                        intSysReplication.ToString & ", " & _
                        intHDUserID.ToString & ", " & _
                        strDateEntered & ", " & _
                        strLastUpdated & ", " & _
                        strDateStarted & ", " & _
                        strDueDate & ", " & _
                        strDateCompleted & ", N'" & _
                        Replace(strActionTitle, "'", "''") & "', N'" & _
                        Replace(strActionDescription, "'", "''") & "', N'" & _
                        Replace(strNotes, "'", "''") & "', N'" & _
                        Replace(strResolution, "'", "''") & "', " & _
                        intActionTypeID.ToString & ", " & _
                        intActionCustom1ID.ToString & ", " & _
                        intActionCustom2ID.ToString & ", " & _
                        intActionCustom3ID.ToString & ", " & _
                        intActionStatusID.ToString & ", " & _
                        intPercentComplete.ToString & ", " & _
                        intRiskID.ToString & ", " & _
                        intActionCheck1.ToString & ", " & _
                        intAssignedToCompanyID.ToString & ", " & _
                        intAssignedToContactID.ToString & ", '" & _
                        Replace(strAssignedToCompanyIDGUID, "'", "''") & "', '" & _
                        Replace(strAssignedToContactIDGUID, "'", "''") & "', N'" & _
                        Replace(strAssignedToCompanyName, "'", "''") & "', N'" & _
                        Replace(strAssignedToFirstName, "'", "''") & "', N'" & _
                        Replace(strAssignedToLastName, "'", "''") & "', N'" & _
                        Replace(strAssignedToEmail, "'", "''") & "', N'" & _
                        Replace(strAssignedToUsername, "'", "''") & "', N'" & _
                        Replace(strAssignedToPhone, "'", "''") & "', N'" & _
                        Replace(strAssignedToDivision, "'", "''") & "', N'" & _
                        Replace(strAssignedToDepartment, "'", "''") & "', N'" & _
                        Replace(strAssignedToLocation, "'", "''") & "', N'" & _
                        Replace(strAssignedToComputer, "'", "''") & "')"

                        'Action Log Insert string
                        SQLIUD = "INSERT INTO tbl_Actions " & strSQLFields & " VALUES " & strSQLValues

                    Else

                        'Action Log Update string
                        SQLIUD = "UPDATE tbl_Actions Set " & _
                        "SysReplication = " & intSysReplication.ToString & ", " & _
                        "LastUpdated = " & strLastUpdated & ", " & _
                        "DateStarted = " & strDateStarted & ", " & _
                        "DueDate = " & strDueDate & ", " & _
                        "DateCompleted = " & strDateCompleted & ", " & _
                        "ActionTitle = N'" & Replace(strActionTitle, "'", "''") & "', " & _
                        "ActionDescription = N'" & Replace(strActionDescription, "'", "''") & "', " & _
                        "Notes = N'" & Replace(strNotes, "'", "''") & "', " & _
                        "Resolution = N'" & Replace(strResolution, "'", "''") & "', " & _
                        "ActionTypeID = " & intActionTypeID.ToString & ", " & _
                        "ActionCustom1ID = " & intActionCustom1ID.ToString & ", " & _
                        "ActionCustom2ID = " & intActionCustom2ID.ToString & ", " & _
                        "ActionCustom3ID = " & intActionCustom3ID.ToString & ", " & _
                        "ActionStatusID = " & intActionStatusID.ToString & ", " & _
                        "PercentComplete = " & intPercentComplete.ToString & ", " & _
                        "RiskID = " & intRiskID.ToString & ", " & _
                        "ActionCheck1 = " & intActionCheck1.ToString & ", " & _
                        "AssignedToCompanyID = " & intAssignedToCompanyID.ToString & ", " & _
                        "AssignedToContactID = " & intAssignedToContactID.ToString & ", " & _
                        "AssignedToCompanyIDGUID = '" & Replace(strAssignedToCompanyIDGUID, "'", "''") & "', " & _
                        "AssignedToContactIDGUID = '" & Replace(strAssignedToContactIDGUID, "'", "''") & "', " & _
                        "AssignedToCompanyName = N'" & Replace(strAssignedToCompanyName, "'", "''") & "', " & _
                        "AssignedToFirstName = N'" & Replace(strAssignedToFirstName, "'", "''") & "', " & _
                        "AssignedToLastName = N'" & Replace(strAssignedToLastName, "'", "''") & "', " & _
                        "AssignedToEmail = N'" & Replace(strAssignedToEmail, "'", "''") & "', " & _
                        "AssignedToUsername = N'" & Replace(strAssignedToUsername, "'", "''") & "', " & _
                        "AssignedToPhone = N'" & Replace(strAssignedToPhone, "'", "''") & "', " & _
                        "AssignedToDivision = N'" & Replace(strAssignedToDivision, "'", "''") & "', " & _
                        "AssignedToDepartment = N'" & Replace(strAssignedToDepartment, "'", "''") & "', " & _
                        "AssignedToLocation = N'" & Replace(strAssignedToLocation, "'", "''") & "', " & _
                        "AssignedToComputer = N'" & Replace(strAssignedToComputer, "'", "''") & "' " & _
                        "WHERE CallActionID = " & intCallActionID.ToString & " AND CallID = " & intCallID.ToString

                    End If

                    'execute SQLIUD command and retain number of rows affected
                    intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                    'check number of affected rows
                    If intRowsAffected > 0 Then blnSetAction = True

                End If

                'release the objDatabase object
                objDatabase = Nothing

            Catch ex As Exception
                ' Any failure, including SQL text the server rejects, is reported only as False.
                blnSetAction = False
            End Try

            ' Marks the scope's work for commit at End Using.
            ts.Complete()

        End Using

        ' True only when the write affected at least one row.
        Return blnSetAction

    End Function

#End Region

#Region " Set CallActionEscalations Table "

    ''' <summary>
    ''' Writes one tbl_ActionEscalations row keyed on CallActionID, holding five trigger slots. Each
    ''' slot has a trigger date, a recipients text and an integer status. Trigger dates become
    ''' quoted literals or null, and recipients go in as N'...' text with single quotes doubled. The
    ''' INSERT and UPDATE set the same 18 columns, apart from CallActionID, which the UPDATE uses
    ''' only in its WHERE clause. Returns True when a row was affected.
    ''' </summary>
    <WebMethod()> _
    Public Function Set_ActionEscalations(ByVal intCallActionID As Int32, ByVal intSiteID As Int32, _
    ByVal strTrigger1 As String, ByVal strRecipients1 As String, ByVal intTriggerStatus1 As Int32, _
    ByVal strTrigger2 As String, ByVal strRecipients2 As String, ByVal intTriggerStatus2 As Int32, _
    ByVal strTrigger3 As String, ByVal strRecipients3 As String, ByVal intTriggerStatus3 As Int32, _
    ByVal strTrigger4 As String, ByVal strRecipients4 As String, ByVal intTriggerStatus4 As Int32, _
    ByVal strTrigger5 As String, ByVal strRecipients5 As String, ByVal intTriggerStatus5 As Int32) As Boolean

        'local variables
        Dim SQLIUD As String
        Dim strSQLValues As String
        Dim strSQLFields As String
        Dim intRowsAffected As Integer
        Dim blnInsert As Boolean
        ' Written as 0 on both paths.
        Dim intSysReplication As Int32 = 0
        ' Not assigned here, so it takes the Boolean default False until a write affects a row.
        Dim blnSetActionEscalation As Boolean

        ' The probe and the write share this scope's transaction.
        Using ts As New TransactionScope

            Try

                'instantiate new database object
                Dim objDatabase As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

                'determine whether to update record if the record exists
                SQLIUD = "SELECT SiteID FROM tbl_ActionEscalations WHERE CallActionID=" & intCallActionID.ToString
                ' The probe reads SiteID only to learn whether escalations for this action are
                ' stored.
                Dim objDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, SQLIUD), SqlClient.SqlDataReader)

                'Evaluate result of objDataReader
                If (objDataReader.Read()) Then
                    ' A row exists, so all five slots are overwritten in place.
                    blnInsert = False
                Else
                    blnInsert = True
                End If

                ' These conversions are string work only, so they can run while the reader is
                ' still open; each must still run exactly once per trigger. For example, abc
                ' becomes null.
                If IsDate(strTrigger1) Then strTrigger1 = "'" & strTrigger1 & "'" Else strTrigger1 = "null"
                If IsDate(strTrigger2) Then strTrigger2 = "'" & strTrigger2 & "'" Else strTrigger2 = "null"
                If IsDate(strTrigger3) Then strTrigger3 = "'" & strTrigger3 & "'" Else strTrigger3 = "null"
                If IsDate(strTrigger4) Then strTrigger4 = "'" & strTrigger4 & "'" Else strTrigger4 = "null"
                If IsDate(strTrigger5) Then strTrigger5 = "'" & strTrigger5 & "'" Else strTrigger5 = "null"

                ' Closed before the write command is issued.
                objDataReader.Close()
                objDataReader = Nothing

                'evaluate blnInsert
                If blnInsert = True Then

                    ' Eighteen columns, two key-side values, then three per trigger slot and
                    ' SysReplication, matched by position with the values below.
                    strSQLFields = "(CallActionID, SiteID, " & _
                    "Trigger1, Recipients1, TriggerStatus1, " & _
                    "Trigger2, Recipients2, TriggerStatus2, " & _
                    "Trigger3, Recipients3, TriggerStatus3, " & _
                    "Trigger4, Recipients4, TriggerStatus4, " & _
                    "Trigger5, Recipients5, TriggerStatus5, " & _
                    "SysReplication)"

                    ' Values follow the same slot order as the columns: date, recipients, status
                    ' for slots 1 to 5.
                    strSQLValues = "(" & _
                    intCallActionID.ToString & ", " & _
                    intSiteID.ToString & ", " & _
                    strTrigger1 & ", N'" & _
                    Replace(strRecipients1, "'", "''") & "', " & _
                    intTriggerStatus1.ToString & ", " & _
                    strTrigger2 & ", N'" & _
                    Replace(strRecipients2, "'", "''") & "', " & _
                    intTriggerStatus2.ToString & ", " & _
                    strTrigger3 & ", N'" & _
                    Replace(strRecipients3, "'", "''") & "', " & _
                    intTriggerStatus3.ToString & ", " & _
                    strTrigger4 & ", N'" & _
                    Replace(strRecipients4, "'", "''") & "', " & _
                    intTriggerStatus4.ToString & ", " & _
                    strTrigger5 & ", N'" & _
                    Replace(strRecipients5, "'", "''") & "', " & _
                    intTriggerStatus5.ToString & ", " & _
                    intSysReplication & ")"

                    'Action Escalations Insert string
                    SQLIUD = "INSERT INTO tbl_ActionEscalations " & strSQLFields & " VALUES " & strSQLValues

                Else

                    'Action Escalation SQLIUD command
                    SQLIUD = "UPDATE tbl_ActionEscalations Set " & _
                    "SiteID = " & intSiteID.ToString & ", " & _
                    "Trigger1 = " & strTrigger1 & ", " & _
                    "Recipients1 = N'" & Replace(strRecipients1, "'", "''") & "', " & _
                    "TriggerStatus1 = " & intTriggerStatus1.ToString & ", " & _
                    "Trigger2 = " & strTrigger2 & ", " & _
                    "Recipients2 = N'" & Replace(strRecipients2, "'", "''") & "', " & _
                    "TriggerStatus2 = " & intTriggerStatus2.ToString & ", " & _
                    "Trigger3 = " & strTrigger3 & ", " & _
                    "Recipients3 = N'" & Replace(strRecipients3, "'", "''") & "', " & _
                    "TriggerStatus3 = " & intTriggerStatus3.ToString & ", " & _
                    "Trigger4 = " & strTrigger4 & ", " & _
                    "Recipients4 = N'" & Replace(strRecipients4, "'", "''") & "', " & _
                    "TriggerStatus4 = " & intTriggerStatus4.ToString & ", " & _
                    "Trigger5 = " & strTrigger5 & ", " & _
                    "Recipients5 = N'" & Replace(strRecipients5, "'", "''") & "', " & _
                    "TriggerStatus5 = " & intTriggerStatus5.ToString & ", " & _
                    "SysReplication = " & intSysReplication.ToString & " " & _
                    "WHERE CallActionID = " & intCallActionID.ToString

                End If

                'execute SQLIUD command and retain number of rows affected
                intRowsAffected = objDatabase.ExecuteNonQuery(CommandType.Text, SQLIUD)

                'check number of affected rows
                If intRowsAffected > 0 Then blnSetActionEscalation = True
                ' Clears only the local reference; the scope still decides the commit.
                objDatabase = Nothing

            Catch ex As Exception
                ' Any exception is reported only as False.
                blnSetActionEscalation = False
            End Try

            ' Marks the scope's work for commit at End Using.
            ts.Complete()

        End Using

        ' True only when the write affected at least one row.
        Return blnSetActionEscalation

    End Function

#End Region

End Class
