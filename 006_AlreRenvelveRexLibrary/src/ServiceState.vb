Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' The last heartbeat of the CRM mail-out service (tbl_ServiceState row RecID 1, column VelveRexMailOut).
''' </summary>
Public Class ServiceState

#Region " Private Members "
    Private _strConnectionString As String
    Private _datVelveRexMailOut As Date
    Private strSQL As String
#End Region

#Region " Public Properties "
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property
    Public ReadOnly Property VelveRexMailOut() As Date
        Get
            Return _datVelveRexMailOut
        End Get
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Reads the heartbeat; with no row or a NULL it stays 0001-01-01 (never run).
    ''' </summary>
    Public Sub GetServiceState()
        strSQL = "Select VelveRexMailOut From tbl_ServiceState Where RecID = 1"
        Dim dbState As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = CType(dbState.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If objReader.Read Then
            If Not IsDBNull(objReader("VelveRexMailOut")) Then _datVelveRexMailOut = CDate(objReader("VelveRexMailOut"))
        End If
        objReader.Close()
        objReader = Nothing
    End Sub
#End Region

End Class
