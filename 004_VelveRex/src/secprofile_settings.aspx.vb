Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

''' <summary>
''' Admin page that shows and saves the permission flags of one security profile as yes/no radio
''' pairs. A normal request renders the pairs from the stored profile, and a postback reads the
''' posted radios, saves them and redirects back to the normal request.
''' </summary>
Public Class secprofile_settings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This is an Integer, so assigning a request value to it converts that value immediately.
    ''' </summary>
    Dim intProfileID As Integer
    ''' <summary>
    ''' The arrays have 18 slots (0 to 17), but only the first intMaxOptions entries are read or
    ''' written.
    ''' </summary>
    Dim SecProfileState(17) As Boolean
    ''' <summary>
    ''' Only column 1 of the second dimension holds labels.
    ''' </summary>
    Dim SecProfileList(17, 2) As String
    Dim FormSecProfileState(17) As String
    ''' <summary>
    ''' These are public fields for the markup: the radio rows, a main radio value and the profile
    ''' ID as text.
    ''' </summary>
    Public strClientBlock1, strMainRadio, strSecProfileID As String
    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim oSecurityProfile As New AlreRen.VelveRex.Library.SecurityProfile
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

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

        If Not CheckSecurity.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            CheckSecurity.UserID = objUserDetails.UserID

            If Not CheckSecurity.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        End If

        Dim intCounter As Integer
        ' Indices 0 to 4 map to the five flags in a fixed order, which must match the labels, the
        ' SecProfileState assignments and the radio0 to radio4 reads on postback.
        Dim intMaxOptions As Integer = 5

        SecProfileList(0, 1) = "Edit General Records"
        SecProfileList(1, 1) = "Edit Private Details"
        SecProfileList(2, 1) = "View Private Details"
        SecProfileList(3, 1) = "Edit Correspondence"
        SecProfileList(4, 1) = "Edit Notes"

        SecProfileList(5, 1) = ""
        SecProfileList(6, 1) = ""
        SecProfileList(7, 1) = ""
        SecProfileList(8, 1) = ""
        SecProfileList(9, 1) = ""
        SecProfileList(10, 1) = ""
        SecProfileList(11, 1) = ""
        SecProfileList(12, 1) = ""
        SecProfileList(13, 1) = ""
        SecProfileList(14, 1) = ""
        SecProfileList(15, 1) = ""
        SecProfileList(16, 1) = ""
        SecProfileList(17, 1) = ""

        If Me.Page.IsPostBack = False Then

            strClientBlock1 = ""
            For intCounter = 0 To 17
                strMainRadio = "0"
                SecProfileState(intCounter) = False
            Next

            ' A missing spid converts to 0, and text that is not a number fails conversion at this
            ' line.
            intProfileID = Request.QueryString("spid")

            If IsNumeric(intProfileID) Then
                strSecProfileID = intProfileID
            Else
                strSecProfileID = "0"
            End If

            ' An ID of 0 means no profile is shown, so no rows are built and strClientBlock1 stays
            ' empty.
            If IsNumeric(intProfileID) And intProfileID <> 0 Then

                oSecurityProfile.SecProfileID = intProfileID
                oSecurityProfile.ConnectionString = strConnect
                ' The ID and connection string must be set before Get_Profile loads the flags.
                oSecurityProfile.Get_Profile()

                SecProfileState(0) = oSecurityProfile.CanEditRecords
                ' The flags after index 0 are only ever set to True, relying on the reset loop
                ' above for False.
                If oSecurityProfile.CanEditPrivate Then SecProfileState(1) = True
                If oSecurityProfile.CanViewPrivate Then SecProfileState(2) = True
                If oSecurityProfile.CanEditCorrespondence Then SecProfileState(3) = True
                If oSecurityProfile.CanEditNotes Then SecProfileState(4) = True

                For intCounter = 0 To intMaxOptions - 1

                    Dim strEditGeneralRecordsChecked As String = ""
                    Dim strEditGeneralRecordsNotChecked As String = ""

                    ' Exactly one radio of each pair is checked; the shared name radioN makes the
                    ' pair exclusive, and it posts 1 for yes and 0 for no.
                    If SecProfileState(intCounter) Then
                        strEditGeneralRecordsChecked = "checked"
                    Else
                        strEditGeneralRecordsNotChecked = "checked"
                    End If

                    Dim strHTML As String = "<TR class=""style1"">" & vbCrLf & _
                        "<TD WIDTH=""200"" VALIGN=""center"" ALIGN=""left"">" & vbCrLf & _
                        SecProfileList(intCounter, 1) & vbCrLf & _
                        "</TD>" & vbCrLf & _
                        "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" & vbCrLf & _
                        "<input type=radio name=radio" & intCounter & " " & strEditGeneralRecordsChecked & " value=""1"">" & vbCrLf & _
                        "</TD>" & vbCrLf & _
                        "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" & vbCrLf & _
                        "<input type=radio name=radio" & intCounter & " " & strEditGeneralRecordsNotChecked & " value=""0"">" & vbCrLf & _
                        "</TD>" & vbCrLf & _
                        "</TR>"


                    strClientBlock1 &= strHTML & vbCrLf

                Next

            End If

        Else

            ' On postback the profile ID comes from a posted form field named spid rather than the
            ' query string.
            intProfileID = Request.Form("spid")

            If IsNumeric(intProfileID) And intProfileID <> 0 Then

                For intCounter = 0 To intMaxOptions - 1
                    FormSecProfileState(intCounter) = Request.Form("radio" & intCounter)
                Next

                oSecurityProfile.ConnectionString = strConnect
                oSecurityProfile.SecProfileID = intProfileID

                ' A missing radio posts nothing, and CInt turns that into 0, which clears the
                ' flag.
                If CInt(Request.Form("radio0")) = 1 Then
                    oSecurityProfile.CanEditRecords = True
                Else
                    oSecurityProfile.CanEditRecords = False
                End If

                If CInt(Request.Form("radio1")) = 1 Then
                    oSecurityProfile.CanEditPrivate = True
                Else
                    oSecurityProfile.CanEditPrivate = False
                End If

                If CInt(Request.Form("radio2")) = 1 Then
                    oSecurityProfile.CanViewPrivate = True
                Else
                    oSecurityProfile.CanViewPrivate = False
                End If

                If CInt(Request.Form("radio3")) = 1 Then
                    oSecurityProfile.CanEditCorrespondence = True
                Else
                    oSecurityProfile.CanEditCorrespondence = False
                End If

                If CInt(Request.Form("radio4")) = 1 Then
                    oSecurityProfile.CanEditNotes = True
                Else
                    oSecurityProfile.CanEditNotes = False
                End If

                ' Set_Profile is called after all five flags are assigned, so every flag is
                ' written from the posted form.
                oSecurityProfile.Set_Profile()

                ' Redirecting to a normal request reloads the saved state, so refreshing the page
                ' does not post the form again.
                Response.Redirect("secprofile_settings.aspx?spid=" & intProfileID)

            End If

        End If

    End Sub

End Class
