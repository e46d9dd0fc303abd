@Code
    ViewBag.Title = "Файлы"
End Code
<h1>@ViewBag.Title</h1>
