' Calls a remote SOAP web service that has three parameterless operations, each returning an
' Integer. Each operation can be called in three ways: as a blocking call, as a Begin/End pair
' built on IAsyncResult, or as an event-based Async call that raises a matching Completed event
' carrying a typed event-args object. The Url and UseDefaultCredentials properties are shadowed so
' the proxy can track whether credentials were chosen explicitly. An endpoint on localhost above
' port 1023 gets default credentials automatically, and they are switched off again when the URL
' later moves to a non-local address.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SysService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SystemServiceSoap", [Namespace]:="http://alreren.com/webservices/")>  _
    Public Class SystemService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for the event-based call, created on the first Get_NewCallAsync and
        ''' reused after that; the two fields below work the same way for the other operations.
        ''' </summary>
        Private Get_NewCallOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Get_NewActionCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Get_NewCallActionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credentials count as deliberately chosen, either by assigning
        ''' UseDefaultCredentials or because the starting URL was not local. While it is false, the
        ''' Url setter may turn default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings through the shadowed Url setter. At that
        ''' point the setter's reset branch cannot fire unless the base URL is already local.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ObnoTia_SysService_SystemService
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
                ' Default credentials are cleared only when all three hold: the old URL was local,
                ' credentials were never set explicitly, and the new URL is not local. Moving from
                ' localhost:8080 to a remote host clears them; moving between two local ports
                ' leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, including False, marks the choice as explicit, so later Url changes no
        ''' longer touch it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event Get_NewCallCompleted As Get_NewCallCompletedEventHandler
        
        Public Event Get_NewActionCountCompleted As Get_NewActionCountCompletedEventHandler
        
        Public Event Get_NewCallActionCompleted As Get_NewCallActionCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call with a zero-length argument array; results(0) holds the operation's return
        ''' value. SOAP faults and transport errors come out of Invoke as exceptions.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewCall", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewCall() As Integer
            Dim results() As Object = Me.Invoke("Get_NewCall", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Starts the same call without blocking. The IAsyncResult it returns must be passed to
        ''' EndGet_NewCall to get the value.
        ''' </summary>
        Public Function BeginGet_NewCall(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewCall", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call started by BeginGet_NewCall finishes, then returns its Integer or
        ''' rethrows its failure.
        ''' </summary>
        Public Function EndGet_NewCall(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewCallAsync()
            Me.Get_NewCallAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies this call both in the Completed event and in CancelAsync. The
        ''' callback delegate is built only once, on first use.
        ''' </summary>
        Public Overloads Sub Get_NewCallAsync(ByVal userState As Object)
            If (Me.Get_NewCallOperationCompleted Is Nothing) Then
                Me.Get_NewCallOperationCompleted = AddressOf Me.OnGet_NewCallOperationCompleted
            End If
            Me.InvokeAsync("Get_NewCall", New Object(-1) {}, Me.Get_NewCallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives InvokeCompletedEventArgs on completion. If no handler is attached to
        ''' Get_NewCallCompleted, the result and any error are silently dropped.
        ''' </summary>
        Private Sub OnGet_NewCallOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_NewCallCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewCallCompleted(Me, New Get_NewCallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same blocking pattern as Get_NewCall; the Integer comes from results(0).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewActionCount", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewActionCount() As Integer
            Dim results() As Object = Me.Invoke("Get_NewActionCount", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGet_NewActionCount(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewActionCount", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pairs with BeginGet_NewActionCount. Any error from the call comes out here.
        ''' </summary>
        Public Function EndGet_NewActionCount(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewActionCountAsync()
            Me.Get_NewActionCountAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback setup as Get_NewCallAsync, for this operation.
        ''' </summary>
        Public Overloads Sub Get_NewActionCountAsync(ByVal userState As Object)
            If (Me.Get_NewActionCountOperationCompleted Is Nothing) Then
                Me.Get_NewActionCountOperationCompleted = AddressOf Me.OnGet_NewActionCountOperationCompleted
            End If
            Me.InvokeAsync("Get_NewActionCount", New Object(-1) {}, Me.Get_NewActionCountOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises the event only when a handler is subscribed, copying results, error, cancel flag
        ''' and user state into the typed args.
        ''' </summary>
        Private Sub OnGet_NewActionCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_NewActionCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewActionCountCompleted(Me, New Get_NewActionCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call for the third operation; the return value is read the same way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewCallAction", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewCallAction() As Integer
            Dim results() As Object = Me.Invoke("Get_NewCallAction", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGet_NewCallAction(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewCallAction", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGet_NewCallAction(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewCallActionAsync()
            Me.Get_NewCallActionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the third operation without blocking. Completion arrives through
        ''' OnGet_NewCallActionOperationCompleted.
        ''' </summary>
        Public Overloads Sub Get_NewCallActionAsync(ByVal userState As Object)
            If (Me.Get_NewCallActionOperationCompleted Is Nothing) Then
                Me.Get_NewCallActionOperationCompleted = AddressOf Me.OnGet_NewCallActionOperationCompleted
            End If
            Me.InvokeAsync("Get_NewCallAction", New Object(-1) {}, Me.Get_NewCallActionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards completion to Get_NewCallActionCompleted handlers, if any are attached.
        ''' </summary>
        Private Sub OnGet_NewCallActionOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_NewCallActionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewCallActionCompleted(Me, New Get_NewCallActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending event-based call started with this same userState object. That
        ''' call's Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, so the property setters
            ' and the constructor can throw on bad input.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both conditions are needed: localhost:1024 is local, while localhost:443 and
            ' otherhost:8080 are not.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Carries the outcome of Get_NewCallAsync to event handlers, along with the error, cancel flag
    ''' and user state held by the base class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewCallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code inside this assembly, such as the proxy's completion callback, can
        ''' create one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result rethrows the call's error, or throws if the call was cancelled, so
        ''' handlers should check Error or Cancelled before reading it.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as the Get_NewCall args, for the Get_NewActionCount outcome.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewActionCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws for a failed or cancelled call; otherwise it unboxes results(0) as Integer.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event args for Get_NewCallActionCompleted, built only by the proxy's completion callback.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewCallActionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same guard-then-unbox pattern; a successful call always supplies results(0).
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for Get_NewCallCompleted. Sender is the proxy instance that made the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434")>  _
    Public Delegate Sub Get_NewCallCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewCallCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for Get_NewActionCountCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434")>  _
    Public Delegate Sub Get_NewActionCountCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewActionCountCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for Get_NewCallActionCompleted; e.Result throws unless the call succeeded.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1434")>  _
    Public Delegate Sub Get_NewCallActionCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewCallActionCompletedEventArgs)
    
End Namespace
