Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports Microsoft.ApplicationBlocks.Data

Public Class LicenseNotification
    Inherits System.Web.UI.Page

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Dim strConnect As String = ConfigurationSettings.AppSettings("CRMDSN")

    Dim strSQL As String = ""
    Dim intRegion As Integer = CInt(ConfigurationSettings.AppSettings("Region"))

    Protected WithEvents dgLicenses As System.Web.UI.WebControls.DataGrid

#Region " Page Events "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Bind Data to datagrid
        strSQL = "Select FirstName + ' ' + LastName As [Name], CourseName As [Course Name], " & _
                 "LicenseExpiry As [License Expiry], TrainingPoints As [Training Points] " & _
                 "From tbl_OBTAFENTraining " & _
                 "INNER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_OBTAFENTraining.ContactID " & _
                 "INNER JOIN tbl_OBTAFENCourses ON tbl_OBTAFENCourses.CourseID = tbl_OBTAFENTraining.CourseID  " & _
                 "Where (DateDiff(m, LicenseExpiry, GETDATE()) >= 0) OR (DateDiff(m, LicenseExpiry, GETDATE()) IN (-1, -2))"

        Dim objDataSet As DataSet = SqlHelper.ExecuteDataset(strConnect, CommandType.Text, strSQL)

        dgLicenses.DataSource = objDataSet.Tables(0).DefaultView
        dgLicenses.DataBind()

    End Sub

#End Region

    Sub Bind_CourseTraining(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim rowView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
        End If
    End Sub
End Class
