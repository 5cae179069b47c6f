' Stand-in for the maker's error-log SOAP service (wsErrorLog, namespace http://tempuri.org/EventsWebServices/Service1)
' that the CRM's ApplicationError.aspx sends error reports to. It answers ComposeErrorReport on http://127.0.0.1:PORT/
' (any path) and keeps each ReportDetails it receives as report-N.html in the data folder.
' Usage: ErrorLog --port 8089 --data FOLDER
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module ErrorLog
    Private Const strNamespace As String = "http://tempuri.org/EventsWebServices/Service1"

    Sub Main(ByVal args As String())
        Dim intPort As Integer = 8089
        Dim strDataFolder As String = "errorlog"
        For intArg As Integer = 0 To args.Length - 2
            Select Case args(intArg).ToLowerInvariant()
                Case "--port" : intPort = CInt(args(intArg + 1))
                Case "--data" : strDataFolder = args(intArg + 1)
            End Select
        Next
        strDataFolder = Path.GetFullPath(strDataFolder)
        Directory.CreateDirectory(strDataFolder)
        Dim objListener As New HttpListener()
        objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
        objListener.Start()
        Console.WriteLine("ErrorLog: on http://127.0.0.1:" & intPort & "/, reports in " & strDataFolder)
        Do
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Dim intStatus As Integer = 200
            Dim strAnswer As String
            Try
                Dim objRequest As New XmlDocument()
                objRequest.Load(objContext.Request.InputStream)
                Dim objNames As New XmlNamespaceManager(objRequest.NameTable)
                objNames.AddNamespace("e", strNamespace)
                Dim objDetails As XmlNode = objRequest.SelectSingleNode("//e:ComposeErrorReport/e:ReportDetails", objNames)
                If objDetails Is Nothing Then Throw New InvalidDataException("no ComposeErrorReport/ReportDetails in the request")
                SyncLock objListener
                    Dim intReport As Integer = Directory.GetFiles(strDataFolder, "report-*.html").Length + 1
                    File.WriteAllText(Path.Combine(strDataFolder, "report-" & intReport & ".html"), objDetails.InnerText)
                End SyncLock
                strAnswer = "<ComposeErrorReportResponse xmlns=""" & strNamespace & """ />"
            Catch ex As Exception
                intStatus = 500
                strAnswer = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
            End Try
            Dim bytAnswer As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & strAnswer & "</soap:Body></soap:Envelope>")
            objContext.Response.StatusCode = intStatus
            objContext.Response.ContentType = "text/xml; charset=utf-8"
            objContext.Response.OutputStream.Write(bytAnswer, 0, bytAnswer.Length)
            objContext.Response.Close()
        Loop
    End Sub
End Module
