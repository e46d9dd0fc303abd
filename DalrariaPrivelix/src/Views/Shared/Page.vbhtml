@ModelType Dalraria.Privelix.Models.Page
<h1>@Model.Title</h1>
@Html.Raw(Model.Text)
