Option Compare Text
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Diagnostics
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Imports Microsoft.VisualBasic
Imports System

Imports AlreRen.velveRex
Imports AlreRen.velveRex.Library

Imports AlreRen.ixvadorControls

<WebService(Namespace:="http://tempuri.org/VelveRex/wsUtils")> _
Public Class wsUtils
    Inherits System.Web.Services.WebService

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String = ""

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'This call is required by the Web Services Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        'CODEGEN: The following procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        components = New System.ComponentModel.Container()
    End Sub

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

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Active Sessions "
    <WebMethod(enableSession:=True)> _
    Public Function CountActiveSessions() As Integer

        Dim intRefresh As Integer = oVelveRexGlobalSettings.Refresh1
        Dim intSessions As Integer = 0

        Dim objUserDetails
        Dim oSecurityCheck As New SecurityCheck
        If oSecurityCheck.RunCheck(objUserDetails) Then
            Dim objDR As System.Data.SqlClient.SqlDataReader
            Dim o As New UserDetails
            o.ConnectionString = strConnect
            o.UserID = oSecurityCheck.UserID
            o.UpdateLogonStatus()

            strSQL = "SELECT Count(UserID) As NumUsers From tbl_Users Where DateDiff(ss, LastLogon, GetDate()) <= " & intRefresh

            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
            db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            objDR = db.ExecuteReader(CommandType.Text, strSQL)
            If objDR.Read() Then
                intSessions = objDR("NumUsers")
            End If


            objDR.Close()
            objDR = Nothing
        End If

        oSecurityCheck.Dispose()
        oSecurityCheck = Nothing

        Return intSessions

    End Function


#End Region


End Class
