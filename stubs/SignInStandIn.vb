' Stand-in for the hospital's sign-in, which is not rebuilt here: an HTTP module (registered in
' src/web.config) that signs a session with no user in as the user code that web.config's "UserCode" names.
Public Class SignInStandIn
    Implements IHttpModule

    Public Sub Init(ByVal objApplication As HttpApplication) Implements IHttpModule.Init
        AddHandler objApplication.PostAcquireRequestState,
            Sub()
                Dim objSession As SessionState.HttpSessionState = objApplication.Context.Session
                If objSession IsNot Nothing AndAlso objSession("UserCode") Is Nothing Then objSession("UserCode") = ConfigurationManager.AppSettings("UserCode")
            End Sub
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
