@ModelType Date
@* A date input takes its value as yyyy-MM-dd whatever the culture. *@
@Html.TextBox("", Model.ToString("yyyy-MM-dd"), New With {.class = "text-box single-line", .type = "date"})
