' Wraps four SOAP RPC operations of a session service (login, logout, ping and reset_password) in
' a client class that calls each one over HTTP, either blocking or asynchronously. Each blocking
' method passes its arguments as an object array to the base Invoke and casts the first returned
' element. Each Async overload hands the same array to InvokeAsync with a cached completion
' callback, which turns the raw InvokeCompletedEventArgs into a typed event. The typed event-args
' classes hold back any error or cancellation until Result is read. login returns a LoginResponse
' carrying a session_id string, the same kind of value that ping and logout take as their only
' argument.
Option Strict On
Option Explicit On


Namespace Session_Retail
    
    ''' <summary>
    ''' The binding attribute gives the SOAP binding name and namespace used for requests. Beside
    ''' the inherited state, the class keeps one completion-callback field per operation and a flag
    ''' that decides whether a change of Url may turn default credentials off.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SessionRetailBinding", [Namespace]:="http://portaone.com/soap")>  _
    Public Class SessionRetailService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each callback field starts as Nothing and is filled on the first Async call of its
        ''' operation. Later calls reuse the same delegate instead of creating a new one.
        ''' </summary>
        Private reset_passwordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private pingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logoutOperationCompleted As System.Threading.SendOrPostCallback
        
        Private loginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once UseDefaultCredentials is assigned through the shadowed setter, or in
        ''' the constructor when the starting URL is not local. While it is False, moving Url from a
        ''' local address to a non-local one clears the credentials automatically.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below, before the constructor
            ' sets any credential flag.
            Me.Url = "https://billing.telco.example:8444/soap/"
            ' Default credentials are switched on only when the starting address passes the
            ' localhost-and-port test in IsLocalFileSystemWebService.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' This must come after the previous line. The shadowed UseDefaultCredentials
                ' setter has just set the flag to True, and putting it back to False lets a later
                ' change of Url to a non-local address switch the credentials off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Nothing else sets the flag to False, so for an instance built this way the Url
                ' setter never changes UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current address is local, the credentials
                ' were not set by a caller, and the new address is not local. For example, moving
                ' from localhost port 8080 to a remote host clears UseDefaultCredentials, while
                ' moving to localhost port 9000 keeps it.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, bypassing the shadowed setter, so the
                    ' explicit flag stays False.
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
                ' Any assignment, even of the current value, marks the choice as explicit, so
                ' later Url changes leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event reset_passwordCompleted As reset_passwordCompletedEventHandler
        
        '''<remarks/>
        Public Event pingCompleted As pingCompletedEventHandler
        
        '''<remarks/>
        Public Event logoutCompleted As logoutCompletedEventHandler
        
        '''<remarks/>
        Public Event loginCompleted As loginCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.telco.example/Porta/SOAP/Session#reset_password", RequestNamespace:="http://billing.telco.example/Porta/SOAP/Session", OneWay:=true)>  _
        Public Sub reset_password(ByVal ResetPasswordRequest As ResetPasswordRequest)
            ' The operation is declared one-way, so no response values are read and the method
            ' returns nothing to the caller.
            Me.Invoke("reset_password", New Object() {ResetPasswordRequest})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub reset_passwordAsync(ByVal ResetPasswordRequest As ResetPasswordRequest)
            Me.reset_passwordAsync(ResetPasswordRequest, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub reset_passwordAsync(ByVal ResetPasswordRequest As ResetPasswordRequest, ByVal userState As Object)
            ' Creates the callback on first use; after that, every reset_password Async call
            ' shares it.
            If (Me.reset_passwordOperationCompleted Is Nothing) Then
                Me.reset_passwordOperationCompleted = AddressOf Me.Onreset_passwordOperationCompleted
            End If
            ' The order of the argument array must match the operation's parameter order.
            ' userState is carried through to the completed event so callers can tell concurrent
            ' calls apart.
            Me.InvokeAsync("reset_password", New Object() {ResetPasswordRequest}, Me.reset_passwordOperationCompleted, userState)
        End Sub
        
        Private Sub Onreset_passwordOperationCompleted(ByVal arg As Object)
            ' Tests the event's hidden backing delegate, so nothing is converted or raised when no
            ' handler is attached. reset_password yields no result, so plain
            ' AsyncCompletedEventArgs carry only the error, the cancel flag and the state.
            If (Not (Me.reset_passwordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent reset_passwordCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.telco.example/Porta/SOAP/Session#ping", RequestNamespace:="http://billing.telco.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.telco.example/Porta/SOAP/Session")>  _
        Public Function ping(ByVal session_id As String) As <System.Xml.Serialization.SoapElementAttribute("user_id")> Integer
            ' Invoke sends session_id as the only parameter and returns the decoded response
            ' parts. Element 0 is the integer read from the user_id element.
            Dim results() As Object = Me.Invoke("ping", New Object() {session_id})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub pingAsync(ByVal session_id As String)
            Me.pingAsync(session_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub pingAsync(ByVal session_id As String, ByVal userState As Object)
            If (Me.pingOperationCompleted Is Nothing) Then
                Me.pingOperationCompleted = AddressOf Me.OnpingOperationCompleted
            End If
            Me.InvokeAsync("ping", New Object() {session_id}, Me.pingOperationCompleted, userState)
        End Sub
        
        Private Sub OnpingOperationCompleted(ByVal arg As Object)
            If (Not (Me.pingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the whole results array along; pingCompletedEventArgs reads element 0
                ' only when Result is accessed.
                RaiseEvent pingCompleted(Me, New pingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.telco.example/Porta/SOAP/Session#logout", RequestNamespace:="http://billing.telco.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.telco.example/Porta/SOAP/Session")>  _
        Public Function logout(ByVal session_id As String) As <System.Xml.Serialization.SoapElementAttribute("success")> Integer
            ' Element 0 is the integer returned in the success element; this method passes it
            ' through unchanged.
            Dim results() As Object = Me.Invoke("logout", New Object() {session_id})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logoutAsync(ByVal session_id As String)
            Me.logoutAsync(session_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logoutAsync(ByVal session_id As String, ByVal userState As Object)
            If (Me.logoutOperationCompleted Is Nothing) Then
                Me.logoutOperationCompleted = AddressOf Me.OnlogoutOperationCompleted
            End If
            Me.InvokeAsync("logout", New Object() {session_id}, Me.logoutOperationCompleted, userState)
        End Sub
        
        Private Sub OnlogoutOperationCompleted(ByVal arg As Object)
            If (Not (Me.logoutCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Same as ping: the raw results travel inside the event args, and conversion waits
                ' until Result is read.
                RaiseEvent logoutCompleted(Me, New logoutCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.telco.example/Porta/SOAP/Session#login", RequestNamespace:="http://billing.telco.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.telco.example/Porta/SOAP/Session")>  _
        Public Function login(ByVal LoginRequest As LoginRequest) As <System.Xml.Serialization.SoapElementAttribute("LoginResponse")> LoginResponse
            ' The single response part comes back already deserialized as a LoginResponse. The
            ' cast only narrows its type from Object.
            Dim results() As Object = Me.Invoke("login", New Object() {LoginRequest})
            Return CType(results(0),LoginResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub loginAsync(ByVal LoginRequest As LoginRequest)
            Me.loginAsync(LoginRequest, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub loginAsync(ByVal LoginRequest As LoginRequest, ByVal userState As Object)
            If (Me.loginOperationCompleted Is Nothing) Then
                Me.loginOperationCompleted = AddressOf Me.OnloginOperationCompleted
            End If
            Me.InvokeAsync("login", New Object() {LoginRequest}, Me.loginOperationCompleted, userState)
        End Sub
        
        Private Sub OnloginOperationCompleted(ByVal arg As Object)
            If (Not (Me.loginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Login results are wrapped the same way, so an error or cancellation surfaces
                ' only when the handler reads Result.
                RaiseEvent loginCompleted(Me, New loginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class. To cancel a pending call, pass the same userState object
            ' that was given to its Async method.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for an absolute URI whose host is localhost, in any letter case, and
        ''' whose port is 1024 or more. Nothing or an empty string returns False, and a string that
        ''' is not a valid absolute URI makes the Uri constructor throw. For example, localhost on
        ''' port 8444 gives True, while localhost on the default https port 443 gives False.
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
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub loginCompletedEventHandler(ByVal sender As Object, ByVal e As loginCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub logoutCompletedEventHandler(ByVal sender As Object, ByVal e As logoutCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub pingCompletedEventHandler(ByVal sender As Object, ByVal e As pingCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub reset_passwordCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class pingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response parts from InvokeCompletedEventArgs, unconverted until Result is
        ''' read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws a TargetInvocationException wrapping the error if the call failed, or an
                ' InvalidOperationException if it was cancelled. This way, results is read only
                ' after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logoutCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' The same guard as for ping applies, so a failed or cancelled logout throws here
                ' instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class loginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As LoginResponse
            Get
                ' This guard also keeps a failed login from returning a Nothing response. The
                ' error is rethrown wrapped, so handlers should read Result inside exception
                ' handling or check Error first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),LoginResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.telco.example/Porta/SOAP/Session")>  _
    Partial Public Class LoginRequest
        
        '''<remarks/>
        Public login As String
        
        '''<remarks/>
        Public password As String
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.telco.example/Porta/SOAP/Session")>  _
    Partial Public Class LoginResponse
        
        '''<remarks/>
        Public session_id As String
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.telco.example/Porta/SOAP/Session")>  _
    Partial Public Class ResetPasswordRequest
        
        '''<remarks/>
        Public login As String
        
    End Class

End Namespace
