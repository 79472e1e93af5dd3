Namespace ASP
    ''' <summary>
    ''' This is the web application's class, which the page's ApplicationInstance is typed as.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
