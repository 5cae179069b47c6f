Option Compare Text
Option Strict On

Imports System.Web.Services
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsGetCorrespondenceStatus
    Inherits System.Web.Services.WebService

    Private oVelveRexGlobalSettings As New GlobalSettings
    Private strSQL As String
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString

#Region " Component Designer generated code "

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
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

    <WebMethod()> _
    Public Function GetCorrespondenceStatusByTypeID(ByVal CorrespondenceType As Integer) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"
        strSQL = "Select StatusID, Status From tbl_VCRMCorrespondenceStatus Where CorrespondenceTypeID = " & CorrespondenceType.ToString
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        oVelveRexDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = oVelveRexDataSet.GetXml
        End If
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

End Class
