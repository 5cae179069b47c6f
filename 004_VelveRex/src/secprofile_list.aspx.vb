Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

''' <summary>
''' Admin page that builds an HTML table of security profile names in strClientBlock1 for the markup
''' to output; clicking a name calls cmdHighlight with that profile's ID.
''' </summary>
Public Class secprofile_list
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' This is public so the markup can write it; it holds only table rows, with no surrounding
    ''' TABLE tag.
    ''' </summary>
    Public strClientBlock1 As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private objUserDetails
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim CheckSecurity As New SecurityCheck

        ' A failed login check and a non-administrator are sent to different denied pages.
        If Not CheckSecurity.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            CheckSecurity.UserID = objUserDetails.UserID

            If Not CheckSecurity.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        End If


        ' The rows are built only on the first request; on a postback strClientBlock1 is left as
        ' Nothing.
        If Me.Page.IsPostBack = False Then
            Set_SecurityProfilesTable()
        End If

    End Sub

    Sub Set_SecurityProfilesTable()

        Dim strHTML As String
        Dim strProfileName As String
        Dim recProfiles As SqlDataReader

        ' Profiles are sorted by name here, unlike the ID order used by the edit form.
        strSQL = "Select SecProfileID, ProfileName From tbl_VCRMSecurityProfiles Order By ProfileName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        recProfiles = db.ExecuteReader(CommandType.Text, strSQL)

        strClientBlock1 = ""

        Dim intCount As Integer = 0
        While recProfiles.Read = True
            intCount += 1

            ' The name is HTML-encoded before it is placed in the cell, while the ID is inserted
            ' from the reader as is.
            strProfileName = Server.HtmlEncode(CStr(recProfiles.Item("ProfileName")))

            strHTML = "<TR class=""style1""><TD WIDTH=""20"" VALIGN=""MIDDLE"" ALIGN=""LEFT"">" & vbCrLf & _
                    "<IMG SRC=""images/people1.gif"" ALT=""Security Profile"" WIDTH=""16"" HEIGHT=""16""></TD>" & vbCrLf & _
                    "<TD onclick=""cmdHighlight(this, '" & recProfiles.Item("SecProfileID") & "');"" WIDTH=""205"" VALIGN=""MIDDLE"" ALIGN=""LEFT"">" & vbCrLf & _
                    strProfileName & vbCrLf & _
                    "</TD></TR>"

            strClientBlock1 &= strHTML

        End While

        recProfiles.Close()

    End Sub
End Class
