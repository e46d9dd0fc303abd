' Stand-in for IIS's case-insensitive file system: on this host MVC finds views by the URL's casing
' (/about -> ~/Views/about/Index.vbhtml). Before each action this global filter (registered by MonoHost) sets the route values
' "controller" and "action" to the names the code declares, so every casing finds the view.
Public Class RouteNameFilter
    Inherits ActionFilterAttribute

    Public Overrides Sub OnActionExecuting(ByVal filterContext As ActionExecutingContext)
        Dim values = filterContext.RouteData.Values
        Dim descriptor = filterContext.ActionDescriptor
        values("controller") = descriptor.ControllerDescriptor.ControllerName
        Dim reflected = TryCast(descriptor, ReflectedActionDescriptor)
        If reflected IsNot Nothing Then
            Dim named = reflected.MethodInfo.GetCustomAttributes(GetType(ActionNameAttribute), True)
            values("action") = If(named.Length > 0, CType(named(0), ActionNameAttribute).Name, reflected.MethodInfo.Name)
        End If
    End Sub
End Class
