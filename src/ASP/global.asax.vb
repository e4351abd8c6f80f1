Namespace ASP
    ''' <summary>The application class; the page reaches it through Context.ApplicationInstance.</summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
