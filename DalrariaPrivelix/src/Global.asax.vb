Imports System.Web.Http

Public Class MvcApplication
    Inherits HttpApplication

    Protected Sub Application_Start()
        ' Areas and the Web API routes go in before the MVC routes, so the route table tries them
        ' first.
        AreaRegistration.RegisterAllAreas()
        GlobalConfiguration.Configure(AddressOf WebApiConfig.Register)
        RouteConfig.RegisterRoutes(RouteTable.Routes)
    End Sub
End Class
