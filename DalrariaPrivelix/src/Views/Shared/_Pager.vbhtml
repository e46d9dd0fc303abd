@If ViewBag.PageCount > 1 Then
    @<ul class="pagination">
        @For i As Integer = 0 To ViewBag.PageCount - 1
            @<li class="@(If(i = ViewBag.PageIndex, "active", ""))"><a href="?pageIndex=@i">@(i + 1)</a></li>
        Next
    </ul>
End If
