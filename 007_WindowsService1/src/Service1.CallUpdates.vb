' Two database helpers for the service that build SQL text and run it through an Enterprise
' Library SqlDatabase opened on the shared connection string strConnect. UpdateCallDueDate stores
' a new due date on one call and clears that call's escalation triggers. It stamps both rows with
' the site's replication value and writes its statements into the class-level strSQL.
' UpdateDTStamp records the current time in the service state column chosen by a service number.
' Neither method rethrows: failures are written to strDebugLogFileName and reported through the
' return value.
Imports System.ServiceProcess
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient

Imports SSL.Net.Pop3
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports SSL.Net.Imap4

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Variables"

#Region "Server Variables"
    ' *********************************************************************************************************************************
    '
    ' Server Variables
    '
    ' *********************************************************************************************************************************

#End Region

#Region "Debugging Variables"
    ' *********************************************************************************************************************************
    '
    ' Debugging Variables
    '
    ' *********************************************************************************************************************************

#End Region

#End Region

    ''' <summary>
    ''' Returns True only when the call update touched exactly one row and the escalation reset
    ''' brought the running row count to exactly two. A call with no escalation row, or with
    ''' several, therefore returns False even when both statements ran.
    ''' </summary>
    Function UpdateCallDueDate(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal datDueDate As Date) As Boolean

        Dim objCallReplDB As SqlDatabase
        Dim intNoOfRecs As Integer
        Dim intSysReplication As Integer
        Dim boolSuccess As Boolean

        intNoOfRecs = 0
        intSysReplication = 0
        boolSuccess = False

        ' Calculate the replication flag for this site
        intSysReplication = CInt(2 ^ intSiteID)

        ' Reset the due date trigger in the database
        strSQL = "UPDATE tbl_Calls SET DueDateNotification = 0, DueDate = '" & DBTools.DBDateWriteFormat(datDueDate) & "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE CallID=" & intCallID.ToString

        ' intSysReplication is 2 raised to the site ID, so site 3 gives 8, a single bit for that
        ' site. The same connection object serves both statements.
        objCallReplDB = New SqlDatabase(strConnect)
        Try
            intNoOfRecs = objCallReplDB.ExecuteNonQuery(CommandType.Text, strSQL)
            ' A count other than 1, such as no matching CallID, is treated as failure.
            If intNoOfRecs = 1 Then
                boolSuccess = True
            Else
                boolSuccess = False
            End If

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Call Due Date: " & ex.Source & " - " & ex.Message)
        End Try
        ' This also fires after an exception, because boolSuccess is still False then, so the
        ' failing SQL text is logged alongside the error.
        If boolSuccess = False Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Call Due Date: SQL = " & strSQL)
        End If

        ' Reset the call escalation trigger so that the process will trigger any missed escalations
        strSQL = "UPDATE tbl_CallEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE CallID=" & intCallID.ToString
        ' The escalation reset runs even if the call update failed, and its result overwrites
        ' boolSuccess.
        Try
            intNoOfRecs = intNoOfRecs + objCallReplDB.ExecuteNonQuery(CommandType.Text, strSQL)
            ' Counts add up across both statements: one call row plus one escalation row gives 2.
            ' If the first update affected 0 rows, one escalation row gives 1, which fails.
            If intNoOfRecs = 2 Then ' If both action were successful
                boolSuccess = True
            Else
                boolSuccess = False
            End If

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to reset Call Escalations: " & ex.Source & " - " & ex.Message)
        End Try
        If boolSuccess = False Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to reset Call Escalations: SQL = " & strSQL)
        End If

        ' Clean up objects
        objCallReplDB = Nothing

        Return boolSuccess

    End Function


    ''' <summary>
    ''' Returns the number of rows updated. Service IDs 1 to 4 select the mail in, mail out,
    ''' scheduler and replication columns of the row with RecID 1. Any other ID, or an error before
    ''' the update runs, returns 0.
    ''' </summary>
    Function UpdateDTStamp(ByVal intServiceID As Integer) As Integer

        Dim strSQL As String
        Dim objDB As SqlDatabase
        Dim intNoOfRecs As Integer

        strSQL = ""
        intNoOfRecs = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)
        intNoOfRecs = 0
        Try

            Select Case intServiceID
                Case 1
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorMailIn = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 2
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorMailOut = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 3
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorScheduler = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 4
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorReplication = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
            End Select

            ' An unknown service ID leaves strSQL empty, so no database call is made and no
            ' success message is logged.
            If strSQL <> "" Then
                objDB = New SqlDatabase(strConnect)
                intNoOfRecs = objDB.ExecuteNonQuery(CommandType.Text, strSQL)

                objDB = Nothing
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Date/Time Stamp Updated")

            End If

        Catch ex As Exception
            ' Only a fixed message is logged here, without the exception details or the SQL.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp")
        End Try

        Return intNoOfRecs

    End Function


End Class
