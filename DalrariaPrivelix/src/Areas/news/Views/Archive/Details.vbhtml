@ModelType Dalraria.Privelix.Models.NewsItem
<h1>@Model.Title</h1>
<p class="date">@Model.PublishDate.ToShortDateString()</p>
@If Model.ThumbnailId <> Guid.Empty Then
    @<img src="@Url.Action("mediumimage", New With {.id = Model.ThumbnailId})" alt="" />
End If
@Html.Raw(Model.Text)
