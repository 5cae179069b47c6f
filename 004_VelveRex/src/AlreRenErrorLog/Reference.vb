' A SOAP client proxy for a remote error-log service with one operation, which sends a report
' string and returns an untyped result. The operation can be called synchronously, through the
' Begin/End pair, or through the event-based async overloads. The event-based path completes by
' raising ComposeErrorReportCompleted with a ComposeErrorReportCompletedEventArgs that wraps the
' reply. The constructor and the shadowed Url and UseDefaultCredentials properties share a flag.
' Through that flag, default credentials switched on for a localhost endpoint are switched off
' again when the address moves elsewhere, unless the caller set them directly.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AlreRenErrorLog
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsErrorLogSoap", [Namespace]:="http://tempuri.org/EventsWebServices/Service1")>  _
    Partial Public Class wsErrorLog
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback, created on the first event-based call and reused by later ones.
        ''' </summary>
        Private ComposeErrorReportOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set credentials or the endpoint was not local at construction;
        ''' while false, moving Url away from a local address clears default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url setter runs its credential check before the flag
            ' below has been set.
            Me.Url = My.MySettings.Default.VelveRex_AlreRenErrorLog_wsErrorLog
            ' Example: a localhost address on port 8080 passes the check, so default credentials
            ' are turned on but marked as not chosen by the caller.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the current
                ' address is local, the caller never set credentials, and the new address is not
                ' local. The check reads the old address, so it must run before the assignment
                ' below.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of the current value, stops later Url changes from
                ' resetting credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event ComposeErrorReportCompleted As ComposeErrorReportCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EventsWebServices/Service1/ComposeErrorReport", RequestNamespace:="http://tempuri.org/EventsWebServices/Service1", ResponseNamespace:="http://tempuri.org/EventsWebServices/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ComposeErrorReport(ByVal ReportDetails As String) As <System.Xml.Serialization.XmlElementAttribute("ComposeErrorReportResult", IsNullable:=true)> Object
            ' Invoke returns the reply's values as an array, and the single result sits at index
            ' 0.
            Dim results() As Object = Me.Invoke("ComposeErrorReport", New Object() {ReportDetails})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Function BeginComposeErrorReport(ByVal ReportDetails As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ComposeErrorReport", New Object() {ReportDetails}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndComposeErrorReport(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ComposeErrorReportAsync(ByVal ReportDetails As String)
            Me.ComposeErrorReportAsync(ReportDetails, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ComposeErrorReportAsync(ByVal ReportDetails As String, ByVal userState As Object)
            ' The delegate is created once, so every later call passes the same instance.
            If (Me.ComposeErrorReportOperationCompleted Is Nothing) Then
                Me.ComposeErrorReportOperationCompleted = AddressOf Me.OnComposeErrorReportOperationCompleted
            End If
            Me.InvokeAsync("ComposeErrorReport", New Object() {ReportDetails}, Me.ComposeErrorReportOperationCompleted, userState)
        End Sub
        
        Private Sub OnComposeErrorReportOperationCompleted(ByVal arg As Object)
            ' With no subscribers the completion is dropped, including any error or cancellation
            ' it carries.
            If (Not (Me.ComposeErrorReportCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ComposeErrorReportCompleted(Me, New ComposeErrorReportCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A null or empty address counts as not local; any other string is parsed as a Uri, which
        ''' throws if it is not a valid absolute address.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ComposeErrorReportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The reply array is kept as passed and is read only through Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws the stored error, or an exception for a cancelled call, before the result
                ' is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434")>  _
    Public Delegate Sub ComposeErrorReportCompletedEventHandler(ByVal sender As Object, ByVal e As ComposeErrorReportCompletedEventArgs)
End Namespace
