@Html.Partial("Page")
