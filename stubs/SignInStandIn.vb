' Stand-in for the larger program's sign-in, which is not rebuilt here: it puts the HoCode and
' UserCode named in Web.config's appSettings into the session when they are missing.
Public Class SignInStandIn
    Implements IHttpModule

    Public Sub Init(ByVal application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.PostAcquireRequestState, AddressOf SignIn
    End Sub

    Private Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)
        Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
        If session Is Nothing Then Return
        If session("HoCode") Is Nothing Then session("HoCode") = ConfigurationManager.AppSettings("HoCode")
        If session("UserCode") Is Nothing Then session("UserCode") = ConfigurationManager.AppSettings("UserCode")
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
