Option Compare Text

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


'Import Database specific namespaces
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports AlreRen.velveRex.Library

Public Class troubleshoot1
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Field initialisers run in order, so the settings object exists before its ConnectionString
    ''' is read into strConnect; RunCheck may later replace strConnect with BelroLorDSN.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Untyped, so it holds an Object and member calls on it are late-bound; RunCheck receives it
    ''' ByRef and fills it in.
    ''' </summary>
    Private objUserDetails

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The Boolean result is discarded; the page only writes text showing which path identified
        ' the user.
        Call RunCheck(objUserDetails)
    End Sub

    Private Function RunCheck(ByRef oUserDetails As Object) As Boolean
        Dim blnReturn As Boolean = False
        Dim intUserID As Integer = 0

        ' An existing CRM_USER session takes priority over every other check and returns True
        ' without touching the database.
        If Not IsNothing(Session("CRM_USER")) Then
            'User session 
            oUserDetails = New AlreRen.velveRex.Library.UserDetails
            ' CType throws InvalidCastException if the session holds another type; the instance
            ' created on the line above is replaced by the cast result.
            oUserDetails = CType(Session("CRM_USER"), AlreRen.velveRex.Library.UserDetails)
            intUserID = oUserDetails.UserID
            Response.Write("CRM Session")

            blnReturn = True

        Else
            Dim blnUser As Boolean = False

            ' Forms authentication only reuses objects already in session; any other
            ' authentication type looks the user up by name.
            If LCase(User.Identity.AuthenticationType) = "forms" Then
                If Not IsNothing(Session("HD_USER")) Then
                    'SRS session 
                    oUserDetails = New AlreRen.belroLor.Library.UserDetails
                    oUserDetails = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)
                    intUserID = oUserDetails.UserID
                    Response.Write("Forms based authentication - SRS Session")
                    blnUser = True
                ElseIf Not IsNothing(Session("CRM_USER")) Then
                    'CRM session 
                    oUserDetails = New AlreRen.velveRex.Library.UserDetails
                    oUserDetails = CType(Session("CRM_USER"), AlreRen.velveRex.Library.UserDetails)
                    intUserID = oUserDetails.UserID
                    Response.Write("Forms based authentication - CRM Session")
                    blnUser = True

                End If
            Else
                'Session to establish user in table 
                Dim strUserName As String = User.Identity.Name
                Dim strLogonUser As String = Mid(strUserName, InStr(strUserName, "\") + 1, Len(strUserName) - InStr(strUserName, "\"))
                Dim strSQL As String

                strSQL = "Select UserID From tbl_Users Where UserName = @UserName"
                Response.Write("Query Username: " & strSQL)

                ' When BelroLor is enabled the lookup runs against BelroLorDSN, and that same
                ' string is what gets assigned to oUserDetails.ConnectionString below.
                If oVelveRexGlobalSettings.EnableBelroLor Then
                    strConnect = oVelveRexGlobalSettings.BelroLorDSN
                End If
                ' Reports only whether a connection string exists, never its value.
                Response.Write("Connection: " & If(String.IsNullOrEmpty(strConnect), "not set", "set"))

                Dim objectDB As New SqlDatabase(strConnect)
                Dim objCommand As DbCommand = objectDB.GetSqlStringCommand(strSQL)
                objectDB.AddInParameter(objCommand, "@UserName", DbType.String, strLogonUser)

                Dim objDR As SqlDataReader = CType(objectDB.ExecuteReader(objCommand), SqlDataReader)

                ' Only the first matching row is used; with no match blnUser stays False and
                ' nothing is stored in session.
                If objDR.Read Then

                    blnUser = True
                    intUserID = CInt(objDR.Item("UserID"))

                    If oVelveRexGlobalSettings.EnableBelroLor Then
                        'SRS session 
                        oUserDetails = New AlreRen.belroLor.Library.UserDetails
                        Response.Write("Forms based authentication - SRS Session")
                    Else
                        'CRM session 
                        oUserDetails = New AlreRen.velveRex.Library.UserDetails
                        Response.Write("Forms based authentication - CRM Session")
                    End If

                End If
                objDR.Close()
                objDR = Nothing
            End If

            ' Reached from both the forms branch and the name lookup; the session key written
            ' depends on EnableBelroLor, not on which key the object was read from.
            If blnUser Then

                oUserDetails.UserID = intUserID
                oUserDetails.ConnectionString = strConnect
                oUserDetails.GetUserDetails()

                ' assigned when user logs in
                If oVelveRexGlobalSettings.EnableBelroLor Then
                    Session("HD_USER") = oUserDetails
                Else
                    Session("CRM_USER") = oUserDetails
                End If

                Response.Write("User Authenticated")

                blnReturn = True

            End If
        End If

        Return blnReturn
    End Function

End Class
