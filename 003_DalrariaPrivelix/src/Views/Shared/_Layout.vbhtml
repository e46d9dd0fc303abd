<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>@ViewBag.Title - @ViewBag.SiteTitle</title>
</head>
<body>
    <header><a href="@Url.Content("~/")">@ViewBag.SiteTitle</a></header>
    <main>
        @RenderBody()
    </main>
</body>
</html>
