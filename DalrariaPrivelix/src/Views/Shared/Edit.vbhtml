@ModelType Dalraria.Privelix.Models.Entity
<h1>@ViewBag.Title</h1>
@Using Html.BeginForm()
    @Html.AntiForgeryToken()
    @Html.ValidationSummary()
    @Html.Hidden("returnUrl", Request("returnUrl"))
    @Html.EditorForModel()
    @<p><input type="submit" value="Сохранить" /></p>
End Using
