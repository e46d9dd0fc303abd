Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own signed-in Site, which
''' Dispose closes.
''' </summary>
Public Class NewsTests
    Implements IDisposable

    Private ReadOnly site As New Site

    Public Sub New()
        site.SignIn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Dispose()
    End Sub

    Private Shared Function Png(ByVal width As Integer, ByVal height As Integer) As Byte()
        ' A blank bitmap of the given size, encoded as PNG. The default upload is 1000 by 500, so
        ' its original is 1000 pixels wide.
        Using bitmap As New Bitmap(width, height), stream As New MemoryStream
            bitmap.Save(stream, ImageFormat.Png)
            Return stream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Creates a news item through the admin form and returns its id.
    ''' </summary>
    Private Function Create(ByVal title As String, ByVal publishDate As String, Optional ByVal draft As Boolean = False,
                            Optional ByVal image As Byte() = Nothing) As Guid
        ' Draft is sent as "true" or "false" in lower case, and Upload fetches the form's
        ' anti-forgery token itself.
        Dim response = site.Upload("/news/admin/create", If(image, Png(1000, 500)), "image/png", "Title", title,
                                   "Text", "<p>" & title & "</p>", "PublishDate", publishDate, "Draft", draft.ToString.ToLower)
        ' Create redirects to the item's details, and the last path segment of that address is the
        ' new id.
        Return Guid.Parse(site.Target(response).Split("/"c).Last)
    End Function

    Private Shared Function ThumbnailOf(ByVal id As Guid) As Guid
        ' A fresh context for each call, so the value comes from the database.
        Using db As New PrivelixContext
            Return db.News.Find(id).ThumbnailId
        End Using
    End Function

    <Fact>
    Sub ArchiveListsPublishedNewsNewestFirstAndPagesThem()
        ' Dates years ahead sort these items before the other news. Each sits in its own year, so
        ' the year links can be checked.
        Create("Archive older", "2061-02-01")
        Create("Archive newer", "2062-02-01")
        Create("Archive draft", "2063-02-01", draft:=True)
        ' Fillers bring the published news to whole pages (two or more), so a counted draft would add a page.
        Dim pageCount As Integer
        Using db As New PrivelixContext
            ' Mod binds tighter than minus, so the loop adds 20 minus the remainder of the
            ' published count by 10. With 3 published, 17 fillers make 20, two pages of 10.
            ' Fillers are dated 2060, older than the items above, so they fill the later pages.
            For i = 1 To 20 - db.News.Count(Function(m) Not m.Draft) Mod 10
                db.News.Add(New NewsItem With {.Id = Guid.NewGuid, .Title = "Archive filler", .PublishDate = New Date(2060, 1, i)})
            Next
            db.SaveChanges()
            ' The published total is now a multiple of 10, so this division is exact: 20 published
            ' gives 2.
            pageCount = db.News.Count(Function(m) Not m.Draft) \ 10
        End Using

        Dim first = site.Text("/news")
        Assert.DoesNotContain("Archive draft", first)
        ' InRange checks both that "Archive newer" appears and that it comes before "Archive
        ' older".
        Assert.InRange(first.IndexOf("Archive newer"), 0, first.IndexOf("Archive older"))
        Assert.Contains("href=""/news/archive/year/2062""", first)
        ' 2063 holds only the draft, so it gets no year link.
        Assert.DoesNotContain("/news/archive/year/2063", first)
        ' Page indexes start at 0. With 2 pages the last link is ?pageIndex=1, and ?pageIndex=2
        ' must be absent, since a counted draft would add it. The closing quote keeps ?pageIndex=1
        ' from matching ?pageIndex=10.
        Assert.Contains("?pageIndex=" & pageCount - 1 & """", first)
        Assert.DoesNotContain("?pageIndex=" & pageCount & """", first)
        Assert.Contains("class=""create"" href=""/news/admin/create""", first)
        ' The fillers are the oldest items, so they reach the second page.
        Assert.Contains("Archive filler", site.Text("/news?pageIndex=1"))
    End Sub

    <Fact>
    Sub YearListsOnlyItsYearAndTellsWhenItIsEmpty()
        Create("Year 2041", "2041-06-01")
        Create("Year 2042", "2042-06-01")

        Dim year = site.Text("/news/archive/year/2041")
        Assert.Contains("Year 2041", year)
        Assert.DoesNotContain("Year 2042", year)
        ' The year shows as a disabled breadcrumb item while the news menu entry is marked active.
        Assert.Contains("<li class=""disabled""><a>2041</a></li>", year)
        Assert.Contains("<li class=""active""><a href=""/news"">Новости</a></li>", year)
        ' A year with no news still answers 200, with a message naming that year.
        Assert.Contains("не содержит новостей за 1999 год", site.Text("/news/archive/year/1999"))
    End Sub

    <Fact>
    Sub DetailsShowTheItemAndAnswer404ForAnUnknownId()
        Dim id = Create("Details item", "2031-01-01")

        Dim details = site.Text("/news/archive/details/" & id.ToString)
        Assert.Contains("<h1>Details item</h1>", details)
        Assert.Contains("<p>Details item</p>", details)
        Assert.Contains("/mediumimage/", details)
        ' An unknown id gives 404 rather than an empty page.
        Assert.Equal(HttpStatusCode.NotFound, site.Get("/news/archive/details/" & Guid.NewGuid.ToString).StatusCode)
    End Sub

    <Fact>
    Sub EachImageSizeIsServedAtItsWidth()
        Dim thumbnailId = ThumbnailOf(Create("Images", "2032-01-01"))

        ' Each route's image is checked for its PNG type and its width; the original keeps the
        ' 1000 pixels of the upload.
        For Each size In {("smallimage", 100), ("mediumimage", 400), ("largeimage", 800), ("originalimage", 1000)}
            Dim response = site.Get("/news/archive/" & size.Item1 & "/" & thumbnailId.ToString)
            Assert.Equal("image/png", response.Content.Headers.ContentType.MediaType)
            Using picture = Image.FromStream(response.Content.ReadAsStreamAsync.Result)
                Assert.Equal(size.Item2, picture.Width)
            End Using
        Next
        Assert.Equal(HttpStatusCode.NotFound, site.Get("/news/archive/smallimage/" & Guid.NewGuid.ToString).StatusCode)
    End Sub

    <Fact>
    Sub UploadThatIsNotAnImageIsRefused()
        ' Two bytes that are not an image, sent as text/plain.
        Dim response = site.Upload("/news/admin/create", {65, 66}, "text/plain", "Title", "Not an image",
                                   "PublishDate", "2033-01-01", "Draft", "false")
        ' The refusal re-renders the form with 200 and the message, and the database gets no item
        ' with this title.
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("Загружаемый файл должен быть изображением.", response.Content.ReadAsStringAsync.Result)
        Using db As New PrivelixContext
            Assert.False(db.News.Any(Function(m) m.Title = "Not an image"))
        End Using
    End Sub

    <Fact>
    Sub EditingReplacesTheImageAndReturnsToReturnUrl()
        Dim id = Create("Before edit", "2034-01-01")
        Dim thumbnailId = ThumbnailOf(id)

        ' ThumbnailId is posted back so the existing thumbnail is replaced in place. A 600-by-600
        ' image makes the change visible.
        Dim saved = site.Upload("/news/admin/edit/" & id.ToString & "?returnUrl=%2Fnews", Png(600, 600), "image/png",
                                "Id", id.ToString, "ThumbnailId", thumbnailId.ToString, "Title", "After edit",
                                "Text", "<p>After</p>", "PublishDate", "2034-01-01", "Draft", "false", "returnUrl", "/news")
        Assert.Equal("/news", site.Target(saved))
        Assert.Contains("<h1>After edit</h1>", site.Text("/news/archive/details/" & id.ToString))
        ' The original under the old thumbnail id now has the new image's height, 600 instead of
        ' 500.
        Using picture = Image.FromStream(site.Get("/news/archive/originalimage/" & thumbnailId.ToString).Content.ReadAsStreamAsync.Result)
            Assert.Equal(600, picture.Height)
        End Using
    End Sub

    <Fact>
    Sub DeleteRemovesTheItemAndItsThumbnail()
        Dim id = Create("To delete", "2035-01-01")
        Dim thumbnailId = ThumbnailOf(id)

        ' The delete form is on the edit page.
        Dim deleted = site.Post("/news/admin/delete/" & id.ToString, "__RequestVerificationToken", site.Token("/news/admin/edit/" & id.ToString))
        ' RedirectToAction to the archive's index resolves to /news/archive.
        Assert.Equal("/news/archive", site.Target(deleted))
        Assert.Equal(HttpStatusCode.NotFound, site.Get("/news/archive/details/" & id.ToString).StatusCode)
        Using db As New PrivelixContext
            ' The thumbnail is looked up by the id read before the delete, since the item itself
            ' is gone.
            Assert.Null(db.Thumbnails.Find(thumbnailId))
        End Using
    End Sub

End Class
