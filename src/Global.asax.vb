Namespace ASP
    ''' <summary>
    ''' The application class that the designer's ApplicationInstance property names. There is no
    ''' Global.asax file, so ASP.NET generates no class of this name itself.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
