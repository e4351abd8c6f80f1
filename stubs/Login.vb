' Stand-in for the larger application's sign-in, which is not part of this project. It asks
' for nothing but a hospital code, a user code and a user name, puts them into the session and
' goes on to the Visit Closing page. It checks no password.
Imports System.Web

Public Class Login
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim form As Collections.Specialized.NameValueCollection = context.Request.Form
        If context.Request.HttpMethod = "POST" AndAlso form("HoCode") <> "" AndAlso form("UserCode") <> "" Then
            context.Session("HoCode") = form("HoCode")
            context.Session("UserCode") = form("UserCode")
            context.Session("UserName") = form("UserName")
            context.Response.Redirect("~/OP/VisitClosing.aspx", False)
            Return
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post"">" &
            "<p>Hospital code <input name=""HoCode"" value=""H1"" /></p><p>User code <input name=""UserCode"" value=""ADMIN"" /></p>" &
            "<p>User name <input name=""UserName"" value=""Administrator"" /></p><button type=""submit"">Sign in</button></form></body></html>")
    End Sub
End Class
