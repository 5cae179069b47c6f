Option Compare Text

Imports AlreRen.VelveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

' The organizations found by the search that Search.aspx?ParentTypeID=1 posts: its keywords (any word or the exact
' phrase, in all the organization fields of tbl_VCRMSearchableFields or the one chosen), its categories and its date
' field, as ContactList.aspx reads them for contacts. Archived organizations are left out.
Public Class OrganizationList : Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents dgOrganizations As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label

    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Public objUserDetails

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSecurity As New SecurityCheck                  'Define new Security Class
        If Not oSecurity.RunCheck(objUserDetails) Then      'Execute the 'RunCheck' function of the Security Class
            Response.Redirect("Denied.aspx?ErrorID=1001")   'Send User away with a message
        End If

        Show_Organizations()
        Page.DataBind()
    End Sub

    Public Sub Show_Organizations()
        Dim objSQLDB As New SqlDatabase(strConnect)
        Dim sqlCMD As DbCommand = objSQLDB.GetSqlStringCommand("")
        Dim strCriteria As String = " Where IsNull(tbl_VCRMOrganization.ToBeDeleted, 0) <> 1"
        Dim dsResults As DataSet

        If IsNumeric(Request.Form("hdnUsing")) Then   'If a search was posted.

            If IsNumeric(Request.Form("hdnDateField")) AndAlso CInt(Request.Form("hdnDateField")) > 0 Then
                strCriteria = strCriteria & Get_DateCriteria(objSQLDB, sqlCMD)
            End If

            If IsNumeric(Request.Form("hdnCategory1")) Then
                strCriteria = strCriteria & " And tbl_VCRMOrganizationCategory.PrimaryCategoryID = @Category1"
                objSQLDB.AddInParameter(sqlCMD, "Category1", DbType.Int32, CInt(Request.Form("hdnCategory1")))
            End If

            If IsNumeric(Request.Form("hdnCategory2")) Then
                strCriteria = strCriteria & " And tbl_VCRMOrganizationCategory.SecondaryCategoryID = @Category2"
                objSQLDB.AddInParameter(sqlCMD, "Category2", DbType.Int32, CInt(Request.Form("hdnCategory2")))
            End If

            If Request.Form("hdnKeywords") <> "" Then
                strCriteria = strCriteria & " And " & GetKeywords(objSQLDB, sqlCMD)
            End If

        End If

        sqlCMD.CommandText = "Select Distinct tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 From tbl_VCRMOrganization" & _
            " Left Outer Join tbl_VCRMAddresses On tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID And tbl_VCRMAddresses.ParentTypeID = 1" & _
            " Left Outer Join tbl_VCRMOrganizationCategory On tbl_VCRMOrganizationCategory.OrganizationID = tbl_VCRMOrganization.OrganizationID" & _
            strCriteria & " Order By tbl_VCRMOrganization.Name1"

        dsResults = objSQLDB.ExecuteDataSet(sqlCMD)
        dgOrganizations.DataSource = dsResults.Tables(0).DefaultView
        lblSysMsg.Visible = (dsResults.Tables(0).Rows.Count = 0)
    End Sub

    'The date field chosen (FieldTypeID 2) from the start date, to the end date, or both.
    Public Function Get_DateCriteria(ByVal objSQLDB As SqlDatabase, ByVal sqlCMD As DbCommand) As String
        Dim objFieldCMD As DbCommand
        Dim dsField As DataSet
        Dim strFieldName As String = ""
        Dim strCriteria As String = ""
        Dim oDateFormat As New AlreRen.VelveRex.Library.DateFormatTools
        oDateFormat.Region = intRegion

        strSQL = "Select FieldName From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID = 2 AND SearchWithinID = @SearchWithinID"
        objFieldCMD = objSQLDB.GetSqlStringCommand(strSQL)
        objSQLDB.AddInParameter(objFieldCMD, "SearchWithinID", DbType.Int32, CInt(Request.Form("hdnDateField")))
        dsField = objSQLDB.ExecuteDataSet(objFieldCMD)
        If dsField.Tables(0).Rows.Count > 0 Then strFieldName = dsField.Tables(0).Rows(0).Item("FieldName")

        If strFieldName <> "" Then
            If Request.Form("hdnSDate") <> "" Then
                strCriteria = strCriteria & " And DateDiff(d, @SDate, " & strFieldName & ") >= 0"
                objSQLDB.AddInParameter(sqlCMD, "SDate", DbType.String, oDateFormat.CorrectFormat(Request.Form("hdnSDate")))
            End If
            If Request.Form("hdnEDate") <> "" Then
                strCriteria = strCriteria & " And DateDiff(d, @EDate, " & strFieldName & ") <= 0"
                objSQLDB.AddInParameter(sqlCMD, "EDate", DbType.String, oDateFormat.CorrectFormat(Request.Form("hdnEDate")))
            End If
        End If

        Return strCriteria
    End Function

    'Any of the words (hdnUsing 0) or the exact phrase (1), in every keyword field or the one chosen (hdnSearchWithin).
    Public Function GetKeywords(ByVal objSQLDB As SqlDatabase, ByVal sqlCMD As DbCommand) As String
        Dim dsSearchables As DataSet
        Dim str_array() As String
        Dim strCriteria As String = ""
        Dim intSearchWithin As Integer = Val(Request.Form("hdnSearchWithin"))
        Dim i As Integer
        Dim h As Integer

        If CInt(Request.Form("hdnUsing")) = 0 Then
            str_array = Split(Trim(Request.Form("hdnKeywords")), " ")
            For h = 0 To UBound(str_array)
                objSQLDB.AddInParameter(sqlCMD, "Keyword" & h, DbType.String, "%" & str_array(h) & "%")
            Next
        Else
            str_array = New String() {Request.Form("hdnKeywords")}
            objSQLDB.AddInParameter(sqlCMD, "Keyword0", DbType.String, str_array(0))
        End If

        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID = 1 ORDER BY SearchWithinID"
        dsSearchables = objSQLDB.ExecuteDataSet(CommandType.Text, strSQL)

        For i = 0 To dsSearchables.Tables(0).Rows.Count - 1
            If intSearchWithin = 0 Or intSearchWithin = dsSearchables.Tables(0).Rows(i).Item("SearchWithinID") Then
                For h = 0 To UBound(str_array)
                    If strCriteria <> "" Then strCriteria = strCriteria & " Or "
                    strCriteria = strCriteria & dsSearchables.Tables(0).Rows(i).Item("FieldName") & " Like @Keyword" & h
                Next
            End If
        Next

        If strCriteria = "" Then strCriteria = "1=0"
        Return "(" & strCriteria & ")"
    End Function

End Class
