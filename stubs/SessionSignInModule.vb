' Stand-in for the application's sign-in, which is not in these files. On a request whose query string
' carries UserID, FirstName and Surname, it sets those three session values. It grants no role.

Public Class SessionSignInModule
    Implements IHttpModule

    Public Sub Init(ByVal application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.PostAcquireRequestState, AddressOf SignIn
    End Sub

    Private Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)

        Dim context As HttpContext = DirectCast(sender, HttpApplication).Context
        Dim query As Collections.Specialized.NameValueCollection = context.Request.QueryString

        If context.Session IsNot Nothing AndAlso query("UserID") IsNot Nothing AndAlso query("FirstName") IsNot Nothing AndAlso query("Surname") IsNot Nothing Then
            context.Session("UserID") = query("UserID")
            context.Session("FirstName") = query("FirstName")
            context.Session("Surname") = query("Surname")
        End If

    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
