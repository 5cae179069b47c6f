Option Compare Text
Option Explicit On

Imports System.Web.Security
Imports System.Web.Mail

''' <summary>
''' Login page that, on postback, checks the submitted username and password against tbl_Users; on
''' success it stores a user-details object in session and issues the forms-authentication ticket.
''' </summary>
Public Class Logon1
    Inherits System.Web.UI.Page

    ' This property will load a common Assembly Info page assuming that ProjectInfo.vb
    ' is linked into the project. See comment in ProjectInfo.vb for more info.
    Public objAssemblyInfo As New ProjectInfo
    'Web Form Designer Generated Code

    Public oUserDetails As Object

    ''' <summary>
    ''' These settings decide whether the logon uses the belroLor DSN or the regular connection
    ''' string, and which UserDetails type is created.
    ''' </summary>
    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A first request only clears the message label, and any postback counts as a logon attempt,
    ''' so Logon_Click is called from here and not from a button event.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strTempBuffer As String = Me.User.Identity.Name

        If Not IsPostBack Then
            lblLabel1.Text = ""
        Else
            ' Page is submitted, initiate logon
            Logon_Click()
        End If

        ' Force execution of any Binding commands
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Finds the row by username with a parameterized query. Authentication needs a non-null stored
    ''' password that matches exactly and a true LogonStatus. Any exception shows an error and
    ''' leaves without redirecting.
    ''' </summary>
    Public Sub Logon_Click()

        Dim blnAuthenticated As Boolean
        Dim strErrorMessage As String
        Dim intUserID As Integer
        Dim strTemp As String

        Dim strPassword As String
        Dim strUsername As String

        Dim strSQL As String

        Dim strConnect As String

        Dim oDataReader As SqlClient.SqlDataReader
        Dim oSQLDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim oException As Exception

        ' The same strConnect is used for the user lookup and is later handed to
        ' UserDetails.ConnectionString.
        If oVelveRexGlobalSettings.EnableBelroLor Then
            strConnect = oVelveRexGlobalSettings.BelroLorDSN
        Else
            strConnect = oVelveRexGlobalSettings.ConnectionString
        End If

        strUsername = txtUsername.Text
        strPassword = txtPassword.Text

        blnAuthenticated = False

        strSQL = "SELECT UserID, Username, Password, LogonStatus From tbl_Users " & _
                 "Where Username = @Username"

        ' The default message covers both an unknown username and a wrong password. It is replaced
        ' only when the password matches but LogonStatus is false.
        strErrorMessage = "Invalid credentials, please re-enter."

        Try

            oSQLDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            Dim oCommand As System.Data.Common.DbCommand = oSQLDatabase.GetSqlStringCommand(strSQL)
            oSQLDatabase.AddInParameter(oCommand, "@Username", DbType.String, strUsername)

            oDataReader = oSQLDatabase.ExecuteReader(oCommand)
            ' Only the first returned row is examined; any further rows with the same username are
            ' ignored.
            If oDataReader.Read() Then

                If Not IsDBNull(oDataReader("Password")) Then

                    strTemp = oDataReader("Password")

                    ' Option Compare Text would make = ignore case, so the password is compared ordinally.
                    If String.Equals(strTemp, strPassword) Then
                        intUserID = oDataReader("UserID")

                        ' LogonStatus is converted to Boolean implicitly; a false value keeps
                        ' blnAuthenticated False and sets the disabled-account message.
                        If oDataReader("LogonStatus") Then
                            blnAuthenticated = True
                        Else
                            strErrorMessage = "Account disabled"
                        End If

                    End If

                End If

            End If
            ' This closes the reader on the normal path. The Finally block closes it only if an
            ' exception left it open.
            oDataReader.Close()



            If blnAuthenticated Then

                If oVelveRexGlobalSettings.EnableBelroLor Then
                    ' oUserDetails is declared As Object, so the property assignments and
                    ' GetUserDetails below are late-bound and resolved at run time on whichever
                    ' type was created here.
                    Me.oUserDetails = New AlreRen.belroLor.Library.UserDetails
                Else
                    Me.oUserDetails = New AlreRen.velveRex.Library.UserDetails
                End If

                Me.oUserDetails.UserID = intUserID
                Me.oUserDetails.Username = strUsername
                Me.oUserDetails.ConnectionString = strConnect
                Me.oUserDetails.GetUserDetails()


                ' Check if belroLor is enabled
                If oVelveRexGlobalSettings.EnableBelroLor Then
                    ' The session key depends on the mode: HD_USER for belroLor and CRM_USER
                    ' otherwise, so readers of this session entry must use the matching key.
                    Session("HD_USER") = oUserDetails
                Else
                    Session("CRM_USER") = oUserDetails

                End If

            End If

        Catch oException

            lblLabel1.Text = "Error Accessing Database.<br />"

            lblLabel1.Text = "<BR />" & lblLabel1.Text

            Exit Sub
        Finally
            ' The Nothing check covers a failure before ExecuteReader returned, and the IsClosed
            ' check covers a failure after it.
            If oDataReader IsNot Nothing AndAlso Not oDataReader.IsClosed Then
                oDataReader.Close()
            End If
        End Try

        If blnAuthenticated Then

            ' The redirect sits outside the Try, so the ThreadAbortException that Response
            ' redirection raises is not turned into "Error Accessing Database". The ticket is
            ' non-persistent.
            FormsAuthentication.RedirectFromLoginPage(txtUsername.Text, False)
        Else
            lblLabel1.Text = strErrorMessage

        End If


    End Sub

End Class
