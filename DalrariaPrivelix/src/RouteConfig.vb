' Registers the site routes in order: .axd handlers are skipped, then Default is tried, then a
' catch-all sends anything else to Home.Index.
Imports System.Web.Mvc
Imports System.Web.Routing

Public Module RouteConfig
    Public Sub RegisterRoutes(ByVal routes As RouteCollection)
        routes.IgnoreRoute("{resource}.axd/{*pathInfo}")

        routes.MapRoute(
            name:="Default",
            url:="{controller}/{action}/{id}",
            defaults:=New With {.controller = "Home", .action = "Index", .id = UrlParameter.Optional}
        )

        ' Default accepts any path of up to three segments, so only deeper paths reach this
        ' catch-all.
        routes.MapRoute(
            "Pages",
            "{*path}",
            New With {.controller = "Home", .action = "Index"}
        )
    End Sub
End Module
