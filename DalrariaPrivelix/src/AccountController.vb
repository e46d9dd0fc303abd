Imports System.Web.Security

''' <summary>
''' Stand-in for the site's sign-in service: checks the users listed in Web.config's forms
''' credentials and sets the forms authentication cookie.
''' </summary>
Public Class AccountController
    Inherits BaseController

    '
    ' GET: /account/login

    <AllowAnonymous>
    Function Login(ByVal returnUrl As String) As ActionResult
        Return View()
    End Function

    '
    ' POST: /account/login

    <HttpPost, AllowAnonymous, ValidateAntiForgeryToken>
    Function Login(ByVal userName As String, ByVal password As String, ByVal returnUrl As String) As ActionResult
        If FormsAuthentication.Authenticate(userName, password) Then
            FormsAuthentication.SetAuthCookie(userName, False)
            Return RedirectToLocal(returnUrl)
        End If
        ModelState.AddModelError("", "Неверное имя пользователя или пароль.")
        Return View()
    End Function

    Protected Friend Overrides Function RedirectToLocal(returnUrl As String) As ActionResult
        ' This controller has no index: without a local address, sign-in leads home.
        Return If(Url.IsLocalUrl(returnUrl), MyBase.RedirectToLocal(returnUrl), Redirect("~/"))
    End Function

End Class
