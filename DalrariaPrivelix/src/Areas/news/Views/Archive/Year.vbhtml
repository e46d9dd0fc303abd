<h1>@ViewBag.Title</h1>
@Html.Partial("_List")
