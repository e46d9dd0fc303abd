@ModelType Dalraria.Privelix.Models.NewsItem
<h1>@ViewBag.Title</h1>
@Using Html.BeginForm(Nothing, Nothing, FormMethod.Post, New With {.enctype = "multipart/form-data"})
    @Html.AntiForgeryToken()
    @Html.ValidationSummary()
    @Html.Hidden("returnUrl", Request("returnUrl"))
    @Html.EditorForModel()
    @<p><img src="@ViewBag.ThumbnailUrl" alt="" /></p>
    @<p><label for="imageFile">Новое изображение</label> <input type="file" id="imageFile" name="imageFile" /></p>
    @<p><input type="submit" value="Сохранить" /></p>
End Using
@Using Html.BeginForm("delete", "admin", New With {.id = Model.Id})
    @Html.AntiForgeryToken()
    @<p><input type="submit" value="Удалить" /></p>
End Using
