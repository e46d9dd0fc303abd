''' <summary>
''' After the action, gives the view the title of the Page it shows and the link to that page's
''' edit form, which returns to the current address.
''' </summary>
Public Class PageActionAttribute
    Inherits ActionFilterAttribute

    Public Overrides Sub OnActionExecuted(ByVal filterContext As ActionExecutedContext)
        Dim result = TryCast(filterContext.Result, ViewResultBase)
        Dim page = If(result Is Nothing, Nothing, TryCast(result.Model, Page))
        If IsNothing(page) Then Return

        Dim url As New UrlHelper(filterContext.RequestContext)
        filterContext.Controller.ViewBag.Title = page.Title
        filterContext.Controller.ViewBag.EditUrl = url.Action("edit", "admin",
            New With {.id = page.Id, .area = "pages", .returnUrl = filterContext.HttpContext.Request.RawUrl})
    End Sub
End Class
