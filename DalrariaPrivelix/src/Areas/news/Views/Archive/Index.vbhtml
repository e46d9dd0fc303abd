<h1>@ViewBag.Title</h1>
@If Request.IsAuthenticated Then
    @<p><a class="create" href="@ViewBag.CreateUrl">Добавить новость</a></p>
End If
@Html.Partial("_List")
@Html.Partial("_Pager")
