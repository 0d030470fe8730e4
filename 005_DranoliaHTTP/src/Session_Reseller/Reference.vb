' SOAP client for a session service with four operations: login exchanges a LoginRequest for a
' LoginResponse carrying a session_id, ping and logout each take a session_id and return an
' Integer, and reset_password is one-way. Each operation has a blocking method built on the base
' Invoke and a pair of Async overloads built on InvokeAsync. Those overloads create a completion
' callback once, and the callback wraps the base InvokeCompletedEventArgs into typed event args
' before raising the matching event. The typed args hold the raw results array and rethrow any
' stored error when Result is read. Url and UseDefaultCredentials are shadowed so the class can
' track whether credentials were chosen by the caller.
Option Strict On
Option Explicit On


Namespace Session_Reseller
    
    ''' <summary>
    ''' Every call goes through the base class, which builds the SOAP envelope from the
    ''' SoapRpcMethod attribute on the calling method and the binding named here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SessionResellerBinding", [Namespace]:="http://portaone.com/soap")>  _
    Public Class SessionResellerService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these four callback fields stays Nothing until the first Async call of its
        ''' operation, and later calls reuse it.
        ''' </summary>
        Private reset_passwordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private pingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private logoutOperationCompleted As System.Threading.SendOrPostCallback
        
        Private loginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credentials count as chosen by the caller; while it is False, the Url setter
        ''' may switch default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint host set here is not localhost, so IsLocalFileSystemWebService returns
        ''' False. The Else branch marks credentials as explicit and leaves UseDefaultCredentials at
        ''' the base default.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "https://billing.example:8442/soap/"
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter, which sets the flag to True, so the next
                ' line must run after it to mark the choice as automatic.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that moving away from a local endpoint can undo credentials that
        ''' were turned on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The check runs before MyBase.Url is replaced, because it must test the old
                ' address. Default credentials are cleared only when the old URL is local, the new
                ' one is not, and the caller never set them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment through this property, even to False, marks the choice as explicit, and
        ''' the Url setter will then leave it alone.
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
        
        ''' <summary>
        ''' Each event is raised on completion of the matching Async call. No args are built when
        ''' nothing is attached.
        ''' </summary>
        Public Event reset_passwordCompleted As reset_passwordCompletedEventHandler
        
        Public Event pingCompleted As pingCompletedEventHandler
        
        Public Event logoutCompleted As logoutCompletedEventHandler
        
        Public Event loginCompleted As loginCompletedEventHandler
        
        ''' <summary>
        ''' The attribute marks the call one-way, so the Sub returns no value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.example/Porta/SOAP/Session#reset_password", RequestNamespace:="http://billing.example/Porta/SOAP/Session", OneWay:=true)>  _
        Public Sub reset_password(ByVal ResetPasswordRequest As ResetPasswordRequest)
            Me.Invoke("reset_password", New Object() {ResetPasswordRequest})
        End Sub
        
        Public Overloads Sub reset_passwordAsync(ByVal ResetPasswordRequest As ResetPasswordRequest)
            Me.reset_passwordAsync(ResetPasswordRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels with the call and comes back in the event args; the same object is
        ''' what CancelAsync needs to cancel this call.
        ''' </summary>
        Public Overloads Sub reset_passwordAsync(ByVal ResetPasswordRequest As ResetPasswordRequest, ByVal userState As Object)
            If (Me.reset_passwordOperationCompleted Is Nothing) Then
                Me.reset_passwordOperationCompleted = AddressOf Me.Onreset_passwordOperationCompleted
            End If
            Me.InvokeAsync("reset_password", New Object() {ResetPasswordRequest}, Me.reset_passwordOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' reset_passwordCompletedEvent is the delegate field behind the event. Testing it first
        ''' skips the cast and allocation when no handler is attached. Plain AsyncCompletedEventArgs
        ''' is enough because there is no result.
        ''' </summary>
        Private Sub Onreset_passwordOperationCompleted(ByVal arg As Object)
            If (Not (Me.reset_passwordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent reset_passwordCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the session id and maps the response element user_id to an Integer. Element 0 of
        ''' the returned array is the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.example/Porta/SOAP/Session#ping", RequestNamespace:="http://billing.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.example/Porta/SOAP/Session")>  _
        Public Function ping(ByVal session_id As String) As <System.Xml.Serialization.SoapElementAttribute("user_id")> Integer
            Dim results() As Object = Me.Invoke("ping", New Object() {session_id})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub pingAsync(ByVal session_id As String)
            Me.pingAsync(session_id, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern as reset_passwordAsync, but the completion event also carries
        ''' the Results array.
        ''' </summary>
        Public Overloads Sub pingAsync(ByVal session_id As String, ByVal userState As Object)
            If (Me.pingOperationCompleted Is Nothing) Then
                Me.pingOperationCompleted = AddressOf Me.OnpingOperationCompleted
            End If
            Me.InvokeAsync("ping", New Object() {session_id}, Me.pingOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes invokeArgs.Results on uncast; the Integer is only extracted when a handler reads
        ''' Result.
        ''' </summary>
        Private Sub OnpingOperationCompleted(ByVal arg As Object)
            If (Not (Me.pingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent pingCompleted(Me, New pingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the Integer found in the response element named success. The code applies no
        ''' check to its value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.example/Porta/SOAP/Session#logout", RequestNamespace:="http://billing.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.example/Porta/SOAP/Session")>  _
        Public Function logout(ByVal session_id As String) As <System.Xml.Serialization.SoapElementAttribute("success")> Integer
            Dim results() As Object = Me.Invoke("logout", New Object() {session_id})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub logoutAsync(ByVal session_id As String)
            Me.logoutAsync(session_id, Nothing)
        End Sub
        
        ''' <summary>
        ''' Keyed by userState like the other Async overloads, so two logouts in flight need
        ''' distinct state objects to be told apart.
        ''' </summary>
        Public Overloads Sub logoutAsync(ByVal session_id As String, ByVal userState As Object)
            If (Me.logoutOperationCompleted Is Nothing) Then
                Me.logoutOperationCompleted = AddressOf Me.OnlogoutOperationCompleted
            End If
            Me.InvokeAsync("logout", New Object() {session_id}, Me.logoutOperationCompleted, userState)
        End Sub
        
        Private Sub OnlogoutOperationCompleted(ByVal arg As Object)
            If (Not (Me.logoutCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent logoutCompleted(Me, New logoutCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends login and password as a LoginRequest. The returned LoginResponse holds session_id,
        ''' the same kind of string that ping and logout take as their parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://billing.example/Porta/SOAP/Session#login", RequestNamespace:="http://billing.example/Porta/SOAP/Session", ResponseNamespace:="http://billing.example/Porta/SOAP/Session")>  _
        Public Function login(ByVal LoginRequest As LoginRequest) As <System.Xml.Serialization.SoapElementAttribute("LoginResponse")> LoginResponse
            Dim results() As Object = Me.Invoke("login", New Object() {LoginRequest})
            Return CType(results(0),LoginResponse)
        End Function
        
        Public Overloads Sub loginAsync(ByVal LoginRequest As LoginRequest)
            Me.loginAsync(LoginRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' The completion event gives the LoginResponse through loginCompletedEventArgs.Result.
        ''' </summary>
        Public Overloads Sub loginAsync(ByVal LoginRequest As LoginRequest, ByVal userState As Object)
            If (Me.loginOperationCompleted Is Nothing) Then
                Me.loginOperationCompleted = AddressOf Me.OnloginOperationCompleted
            End If
            Me.InvokeAsync("login", New Object() {LoginRequest}, Me.loginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Same pattern as the other completion handlers, with loginCompletedEventArgs so Result is
        ''' typed as LoginResponse.
        ''' </summary>
        Private Sub OnloginOperationCompleted(ByVal arg As Object)
            If (Not (Me.loginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent loginCompleted(Me, New loginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending call started with this same
        ''' userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' True only when the host is localhost (compared case-insensitively) and the port is 1024
        ''' or higher. Localhost on port 8080 gives True, localhost on port 80 gives False, and
        ''' Nothing gives False. A relative or malformed string makes New Uri throw.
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
    
    ''' <summary>
    ''' Typed result for pingCompleted. Result first calls RaiseExceptionIfNecessary, so reading it
    ''' after a failed or cancelled call throws instead of returning a number.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class pingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The results array from the completed invoke, with the return value at index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly creates these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Each read unboxes results(0) again; nothing is cached.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result for logoutCompleted, following the same throw-before-read rule as
    ''' pingCompletedEventArgs.
    ''' </summary>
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
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws the stored error, or signals cancellation, before the array is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result for loginCompleted, returning the LoginResponse from index 0.
    ''' </summary>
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
        
        Public ReadOnly Property Result() As LoginResponse
            Get
                Me.RaiseExceptionIfNecessary
                ' Reached only when the call succeeded and was not cancelled, because the
                ' preceding line throws otherwise.
                Return CType(Me.results(0),LoginResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.example/Porta/SOAP/Session")>  _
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
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.example/Porta/SOAP/Session")>  _
    Partial Public Class LoginResponse
        
        '''<remarks/>
        Public session_id As String
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://billing.example/Porta/SOAP/Session")>  _
    Partial Public Class ResetPasswordRequest
        
        '''<remarks/>
        Public login As String
        
    End Class

End Namespace
