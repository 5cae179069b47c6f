Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' One row of tbl_Users: the signed-in user that SecurityCheck keeps in the session and
''' GlobalSettings.SetUserDetails holds. The row is read as the helpdesk library reads its users;
''' Password comes back as stored (encrypted when PWDEncryption is on).
''' </summary>
Public Class UserDetails
    Inherits AlreRen.belroLor.Library.UserDetails

    ''' <summary>
    ''' Marks the user as logged in now; the active-session count reads LastLogon.
    ''' </summary>
    Public Sub UpdateLogonStatus()
        Dim strSQL As String = "Update tbl_Users Set LoggedIn = 1, LastLogon = @LastLogon Where UserID = @UserID"
        Dim dbUsers As New SqlDatabase(ConnectionString)
        Dim cmdUpdate As DbCommand = dbUsers.GetSqlStringCommand(strSQL)
        dbUsers.AddInParameter(cmdUpdate, "@LastLogon", DbType.DateTime, Now)
        dbUsers.AddInParameter(cmdUpdate, "@UserID", DbType.Int32, UserID)
        dbUsers.ExecuteNonQuery(cmdUpdate)
    End Sub

End Class
