@ModelType IEnumerable(Of Dalraria.Privelix.Models.NewsItem)
@Html.NewsYearList(ViewBag.YearList, New With {.class = "years"})
@If Not Model.Any Then
    @<p>@ViewBag.Message</p>
End If
<ul class="news">
    @For Each item As Dalraria.Privelix.Models.NewsItem In Model
        @<li>
            @If item.ThumbnailId <> Guid.Empty Then
                @<img src="@Url.Action("smallimage", New With {.id = item.ThumbnailId})" alt="" />
            End If
            <span class="date">@item.PublishDate.ToShortDateString()</span>
            <a href="@Url.Action("details", New With {.id = item.Id})">@item.Title</a>
        </li>
    Next
</ul>
