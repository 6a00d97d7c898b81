' SOAP client for FENSAREXWebService with three operations, GetMenu, UploadTrace and Login, each
' offered as a blocking call, a Begin/End pair and an event-based Async call. Every form passes an
' operation name and an argument array to the base protocol's Invoke, BeginInvoke or InvokeAsync,
' and for GetMenu and Login the first returned object is cast to String. Async completions go
' through a lazily created callback that raises the matching event, and for GetMenu and Login the
' event args' Result rethrows any failure. The constructor picks the endpoint. The Url and
' UseDefaultCredentials properties share one flag, so credentials that were turned on
' automatically for a localhost service are dropped when the endpoint moves away.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.sydarasoftware.www
    
    ''' <summary>
    ''' The base SoapHttpClientProtocol does the serialization, transport and async bookkeeping; the
    ''' binding attribute ties this class to the service's SOAP binding.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FENSAREXWebServiceSoap", [Namespace]:="http://www.vendor.example")>  _
    Public Class FENSAREXWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per operation, created on the first Async call and reused
        ''' after that.
        ''' </summary>
        Private GetMenuOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UploadTraceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LoginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while UseDefaultCredentials was set automatically for a localhost endpoint;
        ''' the Url setter uses it to tell that case apart from a caller's own choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = "http://www.vendor.example/webservices/webservice.asmx"
            ' The application's configuration may point the service elsewhere.
            Dim ConfiguredUrl As String = System.Configuration.ConfigurationManager.AppSettings("FENSAREXWebService")
            If Not String.IsNullOrEmpty(ConfiguredUrl) Then Me.Url = ConfiguredUrl
            ' Example: a configured address on host localhost, port 8080 (8080 is at least 1024),
            ' turns default credentials on, and the flag is then reset to False because the
            ' UseDefaultCredentials setter has just set it True.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the flag is set as if the caller had chosen, so later Url
                ' changes never touch the credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Turns default credentials off only when moving from a localhost service to a
                ' non-local one and the caller never set them. For example, localhost port 8080
                ' followed by a remote host drops them, while a change from one remote host to
                ' another changes nothing.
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
                ' Any outside assignment counts as explicit, which stops the Url setter from
                ' overriding it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from the On...Completed handlers, and only when a handler is attached.
        ''' </summary>
        Public Event GetMenuCompleted As GetMenuCompletedEventHandler
        
        Public Event UploadTraceCompleted As UploadTraceCompletedEventHandler
        
        Public Event LoginCompleted As LoginCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call with no arguments (New Object(-1) is an empty array); the service's string
        ''' reply is the first result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/GetMenu", RequestNamespace:="http://www.vendor.example", ResponseNamespace:="http://www.vendor.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMenu() As String
            Dim results() As Object = Me.Invoke("GetMenu", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetMenu(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetMenu", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke blocks until the call started by BeginGetMenu finishes and throws that call's
        ''' failure.
        ''' </summary>
        Public Function EndGetMenu(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetMenuAsync()
            Me.GetMenuAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts a non-blocking call; userState comes back in the event args and is the key
        ''' CancelAsync uses to cancel this call.
        ''' </summary>
        Public Overloads Sub GetMenuAsync(ByVal userState As Object)
            If (Me.GetMenuOperationCompleted Is Nothing) Then
                Me.GetMenuOperationCompleted = AddressOf Me.OnGetMenuOperationCompleted
            End If
            Me.InvokeAsync("GetMenu", New Object(-1) {}, Me.GetMenuOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync passes InvokeCompletedEventArgs, whose results, error, cancel flag and state
        ''' are handed on in GetMenuCompletedEventArgs.
        ''' </summary>
        Private Sub OnGetMenuOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is dropped silently, including any error.
            If (Not (Me.GetMenuCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMenuCompleted(Me, New GetMenuCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends Content as the only parameter and expects no reply value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/UploadTrace", RequestNamespace:="http://www.vendor.example", ResponseNamespace:="http://www.vendor.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UploadTrace(ByVal Content As String)
            Me.Invoke("UploadTrace", New Object() {Content})
        End Sub
        
        Public Function BeginUploadTrace(ByVal Content As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UploadTrace", New Object() {Content}, callback, asyncState)
        End Function
        
        Public Sub EndUploadTrace(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub UploadTraceAsync(ByVal Content As String)
            Me.UploadTraceAsync(Content, Nothing)
        End Sub
        
        Public Overloads Sub UploadTraceAsync(ByVal Content As String, ByVal userState As Object)
            If (Me.UploadTraceOperationCompleted Is Nothing) Then
                Me.UploadTraceOperationCompleted = AddressOf Me.OnUploadTraceOperationCompleted
            End If
            Me.InvokeAsync("UploadTrace", New Object() {Content}, Me.UploadTraceOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadTraceOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadTraceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' UploadTrace returns nothing, so plain AsyncCompletedEventArgs carries only the
                ' error, the cancel flag and the state.
                RaiseEvent UploadTraceCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' UserName and Password are sent in that order as the operation's two parameters; the
        ''' returned string is passed back unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/Login", RequestNamespace:="http://www.vendor.example", ResponseNamespace:="http://www.vendor.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal UserName As String, ByVal Password As String) As String
            Dim results() As Object = Me.Invoke("Login", New Object() {UserName, Password})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginLogin(ByVal UserName As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Login", New Object() {UserName, Password}, callback, asyncState)
        End Function
        
        Public Function EndLogin(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub LoginAsync(ByVal UserName As String, ByVal Password As String)
            Me.LoginAsync(UserName, Password, Nothing)
        End Sub
        
        Public Overloads Sub LoginAsync(ByVal UserName As String, ByVal Password As String, ByVal userState As Object)
            If (Me.LoginOperationCompleted Is Nothing) Then
                Me.LoginOperationCompleted = AddressOf Me.OnLoginOperationCompleted
            End If
            Me.InvokeAsync("Login", New Object() {UserName, Password}, Me.LoginOperationCompleted, userState)
        End Sub
        
        Private Sub OnLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.LoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LoginCompleted(Me, New LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes straight through to the base class, which cancels the pending Async call started
        ''' with this userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' True only for a non-empty absolute URL whose host is localhost, in any case, on port
        ''' 1024 or higher; port 80 on localhost gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Completion data for GetMenuAsync, holding the raw results array from the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMenuCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws the call's error wrapped in TargetInvocationException, or
                ' InvalidOperationException if the call was cancelled, so Result can be read only
                ' after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as GetMenuCompletedEventArgs, for LoginAsync.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result after a failed or cancelled login throws instead of returning
                ' Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
