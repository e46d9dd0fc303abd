' Serves the about and contacts pages. Both render the PageModel from the base controller, and
' contacts reuses the generic Page view.
Imports System.Web.Mvc
Imports Dalraria.Privelix.Models

Public Class AboutController
    Inherits BaseController

    '
    ' GET: /about

    <PageAction()>
    Function Index() As ActionResult
        Return View(PageModel)
    End Function

    '
    ' GET: /contacts

    <PageAction()>
    Function Contacts() As ActionResult
        Return View("Page", PageModel)
    End Function

End Class
