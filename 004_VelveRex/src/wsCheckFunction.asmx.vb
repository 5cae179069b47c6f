Option Compare Text
Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsCheckFunction
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Must stay declared first, because the initializers below read the region, page size and
    ''' connection string from it.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private intSearchSize As Integer = oVelveRexGlobalSettings.SearchPageSize
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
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

#End Region

    ''' <summary>
    ''' Returns functions whose name starts with the given text and whose date is today or later, as
    ''' DataSet XML with FunctionID, VenueID and FunctionName in each Table, or NotFound when none
    ''' match.
    ''' </summary>
    <WebMethod()> _
    Function GetFunctionByName(ByVal FunctionName As String) As XmlDocument
        Dim dsFunction As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"
        ' Assigning DateTime.Now to a String uses the current culture's format; DateFormatTools,
        ' set to the configured region, then reformats it for the literal in the SQL.
        Dim strCurrentDate As String = System.DateTime.Now
        Dim oCurrentDate As New AlreRen.velveRex.Library.DateFormatTools()
        oCurrentDate.Region = intRegion

        ' DateDiff counts days from FunctionDate to today. A function today gives 0 and is kept,
        ' one tomorrow gives -1 and is kept, and one yesterday gives 1 and is dropped.
        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " & _
                 " WHERE DateDiff(d, FunctionDate, '" & oCurrentDate.CorrectFormat(strCurrentDate) & "') <= 0 " & _
                 " AND FunctionName LIKE @FunctionName + '%'"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdFunction As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' A null name becomes "", so the pattern '%' returns every current function.
        db.AddInParameter(cmdFunction, "FunctionName", SqlDbType.NVarChar, If(FunctionName, ""))
        dsFunction = db.ExecuteDataSet(cmdFunction)

        If dsFunction.Tables(0).Rows.Count > 0 Then
            strXML = dsFunction.GetXml
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Applies the same date filter as GetFunctionByName, but the name must match exactly rather
    ''' than by prefix.
    ''' </summary>
    <WebMethod()> _
    Function GetExactFunctionByName(ByVal FunctionName As String) As XmlDocument
        Dim dsFunction As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim strCurrentDate As String = System.DateTime.Now
        Dim oCurrentDate As New AlreRen.velveRex.Library.DateFormatTools()
        oCurrentDate.Region = intRegion

        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " & _
                 " WHERE DateDiff(d, FunctionDate, '" & oCurrentDate.CorrectFormat(strCurrentDate) & "') <= 0 " & _
                  " AND FunctionName = @FunctionName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdFunction As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdFunction, "FunctionName", SqlDbType.NVarChar, If(FunctionName, ""))
        dsFunction = db.ExecuteDataSet(cmdFunction)

        If dsFunction.Tables(0).Rows.Count > 0 Then
            strXML = dsFunction.GetXml
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Looks up one function by id; a function whose date has passed returns NotFound even though
    ''' the id exists.
    ''' </summary>
    <WebMethod()> _
    Function GetFunctionNameByID(ByVal FunctionID As String) As XmlDocument
        Dim dsFunction As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim strCurrentDate As String = System.DateTime.Now
        Dim oCurrentDate As New AlreRen.velveRex.Library.DateFormatTools()
        oCurrentDate.Region = intRegion

        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " & _
                 " WHERE DateDiff(d, FunctionDate, '" & oCurrentDate.CorrectFormat(strCurrentDate) & "') <= 0 " & _
                 " AND FunctionID = @FunctionID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdFunction As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' The id is bound as nvarchar, and SQL Server converts it when comparing it with
        ' FunctionID.
        db.AddInParameter(cmdFunction, "FunctionID", SqlDbType.NVarChar, FunctionID)
        dsFunction = db.ExecuteDataSet(cmdFunction)

        If dsFunction.Tables(0).Rows.Count > 0 Then
            strXML = dsFunction.GetXml
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

End Class
