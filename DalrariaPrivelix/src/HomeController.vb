' Serves the home page, rendering the Page record matched to this route.
Imports System.Web.Mvc
Imports Dalraria.Privelix.Models

Public Class HomeController
    Inherits BaseController

    <PageAction>
    Function Index() As ActionResult
        Return View(PageModel)
    End Function

End Class
