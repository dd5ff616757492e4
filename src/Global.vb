' The application class that ASP.NET generates from a Global.asax at run time; the page's designer file names it.
Namespace ASP
    Public Class global_asax
        Inherits HttpApplication
    End Class
End Namespace
