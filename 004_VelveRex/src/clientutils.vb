Option Strict Off
Option Explicit On 
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI
''' <summary>
''' Helpers that write inline script blocks into a page's response and ignore any error raised while
''' writing.
''' </summary>
Public Class ClientUtils

    Public Sub New()
        MyBase.new
    End Sub

    Public Sub CloseThisWindow(ByVal tmpPage As Page)

        Try
            ' top.window targets the outermost frame, so the whole frameset closes, not just the
            ' frame.
            tmpPage.Response.Write("<script>top.window.close();</script>")
        Catch
        End Try

    End Sub

    Public Sub AlertMessage(ByVal tmpPage As Page, ByVal message As String)

        Try
            ' Encoding keeps quotes and line breaks in the message from ending the alert string
            ' early.
            tmpPage.Response.Write("<script>top.window.alert('" & HttpUtility.JavaScriptStringEncode(message) & "');</script>")
        Catch
        End Try

    End Sub

End Class
