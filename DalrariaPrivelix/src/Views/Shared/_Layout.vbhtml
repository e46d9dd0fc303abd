<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>@ViewBag.Title - @ViewBag.SiteTitle</title>
    <link rel="stylesheet" href="@Url.Content("~/Content/site.css")" />
</head>
<body>
    <header class="navbar">
        <a class="brand" href="@Url.Content("~/")">@ViewBag.SiteTitle</a>
        @NavigationHtmlHelper.Navigation(Html, 1, True)
    </header>
    @NavigationHtmlHelper.Breadcrumbs(Html)
    <main>
        @If Request.IsAuthenticated AndAlso ViewBag.EditUrl IsNot Nothing Then
            @<a class="edit" href="@ViewBag.EditUrl">Редактировать</a>
        End If
        @RenderBody()
    </main>
    <footer>@Html.Action("snippet", New With {.name = "footer"})</footer>
</body>
</html>
