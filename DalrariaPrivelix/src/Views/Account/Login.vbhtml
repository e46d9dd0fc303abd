@Code
    ViewBag.Title = "Вход"
End Code
<h1>@ViewBag.Title</h1>
@Using Html.BeginForm()
    @Html.AntiForgeryToken()
    @Html.ValidationSummary()
    @Html.Hidden("returnUrl", Request("returnUrl"))
    @<p><label for="userName">Имя пользователя</label> @Html.TextBox("userName")</p>
    @<p><label for="password">Пароль</label> @Html.Password("password")</p>
    @<p><input type="submit" value="Войти" /></p>
End Using
