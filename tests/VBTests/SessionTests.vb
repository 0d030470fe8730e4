Imports DranoliaHTTP

''' <summary>005's session proxies against stubs/soap_session_server.py on 127.0.0.1.</summary>
Public Class SessionTests
    ''' <summary>
    ''' Every proxy in this class is pointed at this address, and its port must match the port
    ''' passed as the first argument to the server script in each test.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:18445/soap/"

    <Fact>
    Public Sub RetailLoginPingLogout()
        ' The server script takes the port, the valid login and its password. StubProcess returns
        ' once the script prints "listening", or after 10 s. Disposing it at the end of the block
        ' kills the script, so the next test can bind the same port.
        Using server As New StubProcess("stubs/soap_session_server.py", "18445 demo demopass")
            Dim service As New Session_Retail.SessionRetailService With {.Url = Url}
            ' The session_id returned here is the only link between login, ping and logout. The
            ' server must treat it as live until logout.
            Dim session = service.login(New Session_Retail.LoginRequest With {.login = "demo", .password = "demopass"})
            Assert.False(String.IsNullOrEmpty(session.session_id))
            Assert.Equal(1, service.ping(session.session_id))
            Assert.Equal(1, service.logout(session.session_id))
            ' This checks that logout really ends the session: the same id that pinged fine before
            ' must now come back as a SOAP fault.
            Assert.ThrowsAny(Of Web.Services.Protocols.SoapException)(Function() service.ping(session.session_id))
        End Using
    End Sub

    <Fact>
    Public Sub ResellerWrongPasswordAndUnknownLoginAreFaultsAndAsyncLoginRaisesCompleted()
        Using server As New StubProcess("stubs/soap_session_server.py", "18445 demo demopass")
            Dim service As New Session_Reseller.SessionResellerService With {.Url = Url}
            ' ThrowsAny also accepts types derived from SoapException, and it returns the caught
            ' fault, so its message can be checked.
            Dim fault = Assert.ThrowsAny(Of Web.Services.Protocols.SoapException)(Function() service.login(New Session_Reseller.LoginRequest With {.login = "demo", .password = "wrong"}))
            Assert.Contains("Invalid login or password", fault.Message)
            ' A known login must reset without a fault; only the unknown login on the next call
            ' may fault.
            service.reset_password(New Session_Reseller.ResetPasswordRequest With {.login = "demo"})
            fault = Assert.ThrowsAny(Of Web.Services.Protocols.SoapException)(Sub() service.reset_password(New Session_Reseller.ResetPasswordRequest With {.login = "nobody"}))
            Assert.Contains("Unknown login", fault.Message)
            ' The completed handler can run on another thread, so the test blocks on this event
            ' instead of reading result right after loginAsync.
            Dim done As New Threading.ManualResetEventSlim()
            Dim result As Session_Reseller.LoginResponse = Nothing
            AddHandler service.loginCompleted, Sub(s, e)
                                                   result = e.Result
                                                   done.Set()
                                               End Sub
            service.loginAsync(New Session_Reseller.LoginRequest With {.login = "demo", .password = "demopass"})
            ' Wait gives False after 20 s if loginCompleted never fires, so the test fails rather
            ' than hangs.
            Assert.True(done.Wait(20000))
            Assert.False(String.IsNullOrEmpty(result.session_id))
        End Using
    End Sub

    <Fact>
    Public Sub UrlDropsDefaultCredentialsOnlyOnLeavingLocalhostWhenNotSetExplicitly()
        ' Typing each proxy As Object makes the property accesses below late-bound, so one loop
        ' body serves both proxy classes.
        For Each service As Object In {New Session_Retail.SessionRetailService(), New Session_Reseller.SessionResellerService()}
            ' Setting the property directly marks it as set explicitly, so leaving localhost on
            ' port 8080 must keep it True.
            service.UseDefaultCredentials = True
            service.Url = "http://localhost:8080/soap/"
            service.Url = Url
            Assert.True(service.UseDefaultCredentials)
            ' As New leaves it for a localhost address: only one on port 1024 or above counts.
            SetField(service, "useDefaultCredentialsSetExplicitly", False)
            service.Url = "http://localhost/soap/"
            service.Url = Url
            Assert.True(service.UseDefaultCredentials)
            service.Url = "http://localhost:8080/soap/"
            service.Url = Url
            Assert.False(service.UseDefaultCredentials)
        Next
    End Sub
End Class
