@ModelType Dalraria.Privelix.Models.NewsItem
<h1>@ViewBag.Title</h1>
@Using Html.BeginForm("create", "admin", FormMethod.Post, New With {.enctype = "multipart/form-data"})
    @Html.AntiForgeryToken()
    @Html.ValidationSummary()
    @Html.EditorForModel()
    @<p><label for="imageFile">Изображение</label> <input type="file" id="imageFile" name="imageFile" /></p>
    @<p><input type="submit" value="Сохранить" /></p>
End Using
