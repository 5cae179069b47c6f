Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Form instances in the forms database (its connection string is the FCTDSN setting).
''' </summary>
Public Class FormDetails
    Private _strConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' The instance number a new copy of form intFormID takes: one more than the highest in
    ''' tbl_RecordForms, or 1 for the form's first copy.
    ''' </summary>
    Public Function GetNextInstanceID(ByVal intFormID As Integer) As Integer
        Dim db As New SqlDatabase(_strConnectionString)
        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT MAX(InstanceID) FROM tbl_RecordForms WHERE FormID = @FormID")
        db.AddInParameter(cmd, "@FormID", DbType.Int32, intFormID)
        Dim objMax As Object = db.ExecuteDataSet(cmd).Tables(0).Rows(0)(0)

        If IsDBNull(objMax) Then Return 1
        Return CInt(objMax) + 1
    End Function
End Class
