' Stands in for Windows sign-in (Windows authentication in IIS), which Mono does not have: the
' browser's Basic credentials name the account. No password is checked; it is a plain stand-in
' for a sign-in service.
Imports System.Security.Principal
Imports System.Text
Imports System.Web

Public Class BasicAuthenticationModule
    Implements IHttpModule

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.AuthenticateRequest, AddressOf Authenticate
    End Sub

    Private Sub Authenticate(sender As Object, e As EventArgs)
        Dim application = DirectCast(sender, HttpApplication)
        Dim header = application.Request.Headers("Authorization")
        If header IsNot Nothing AndAlso header.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then
            Dim name = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6).Trim())).Split(":"c)(0)
            If name <> "" Then
                application.Context.User = New GenericPrincipal(New GenericIdentity(name, "Basic"), New String() {})
                Return
            End If
        End If
        application.Response.StatusCode = 401
        application.Response.AddHeader("WWW-Authenticate", "Basic realm=""Windows""")
        application.CompleteRequest()
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
