@ModelType IEnumerable(Of Dalraria.Privelix.Models.Entity)
<h1>@ViewBag.Title</h1>
<ul>
    @For Each item As Dalraria.Privelix.Models.Entity In Model
        @<li><a href="@Url.Action("edit", New With {.id = item.Id})">@item.Title</a></li>
    Next
</ul>
@Html.Partial("_Pager")
