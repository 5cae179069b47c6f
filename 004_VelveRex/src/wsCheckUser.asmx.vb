Option Compare Text

Imports System.Web.Services
Imports AlreRen.velveRex.Library
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data

<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.ComponentModel.ToolboxItem(False)> _
Public Class wsCheckUser
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Field initializers run in declaration order, so these settings must be created before
    ''' strConnect and intSearchSize read from them.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String
    Private intSearchSize As Integer = oVelveRexGlobalSettings.SearchPageSize

    ''' <summary>
    ''' The mode picks which name form the search string is matched against. Mode 1 uses the first
    ''' name, 2 the last name, 3 the first and last name joined by a space, and 4 the last name, a
    ''' comma and space, and the first name, sorted by last name. For example, mode 4 with Doe, J
    ''' matches Doe, Jane.
    ''' </summary>
    <WebMethod()> Public Function GetUserData(ByVal SearchString As String, ByVal mode As Integer) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim strXML As String = ""
        Dim oIxvadorDataset As DataSet
        Select Case mode
            Case 1
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE FirstName LIKE @SearchString ORDER BY FirstName, LastName"
            Case 2
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE LastName LIKE @SearchString ORDER BY FirstName, LastName"
            Case 3
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE FirstName + ' ' + LastName LIKE @SearchString ORDER BY FirstName, LastName"
            Case 4
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE LastName + ', ' + FirstName LIKE @SearchString ORDER BY LastName, FirstName"
        End Select

        ' Any other mode leaves strSQL unset, and an unset string compares equal to an empty one,
        ' so an XmlDocument with no root element is returned.
        If strSQL <> "" Then
            Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim oDTS As New DataSet
            Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
            ' Wildcards on both sides make this a contains match, unlike the prefix match used by
            ' the organization and venue searches.
            db.AddInParameter(dbCommand, "SearchString", Data.SqlDbType.NVarChar, "%" & SearchString & "%")

            oDTS = db.ExecuteDataSet(dbCommand)
            oDTS.DataSetName = "UserData"

            strXML = oDTS.GetXml

            oXmlDoc.LoadXml(strXML)
            db = Nothing
            oDTS = Nothing
        End If

        Return oXmlDoc

    End Function

End Class
