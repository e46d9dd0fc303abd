Imports System.Net
Imports System.Text.RegularExpressions

Public Class PageTests

    <Theory>
    <InlineData("/", "home", "index")>
    <InlineData("/about", "about", "index")>
    <InlineData("/about/contacts", "about", "contacts")>
    Sub EachPageShowsItsOwnRecordAndReusesIt(ByVal path As String, ByVal controllerName As String, ByVal actionName As String)
        Using site As New Site, db As New PrivelixContext
            ' The first request comes before the lookup. The record is found by controller and
            ' action names, and Single insists on exactly one.
            site.Text(path)
            Dim title = "Page " & Guid.NewGuid.ToString
            Dim record = db.Pages.Single(Function(m) m.ControllerName = controllerName And m.ActionName = actionName)
            ' A fresh GUID title shows the page is rendered from this record and not from an
            ' earlier run.
            record.Title = title
            db.SaveChanges()

            Dim page = site.Text(path)
            ' The record's title goes into both the document title, with the site name after a
            ' dash, and the heading.
            Assert.Contains("<title>" & title & " - Dalraria Privelix</title>", page)
            Assert.Contains("<h1>" & title & "</h1>", page)
            ' The second visit reuses the record instead of adding another.
            Assert.Equal(1, db.Pages.Count(Function(m) m.ControllerName = controllerName And m.ActionName = actionName))
        End Using
    End Sub

    <Fact>
    Sub MenuAndBreadcrumbsFollowTheSiteMap()
        Using site As New Site
            Dim contacts = site.Text("/about/contacts")
            ' On /about/contacts the parent menu item is a dropdown, and its child list is
            ' expanded with Контакты marked active.
            Assert.Contains("<li class=""dropdown""><a class=""dropdown-toggle"" data-toggle=""dropdown"" href=""#"">О нас", contacts)
            Assert.Contains("<ul class=""expanded dropdown-menu""><li class=""active""><a href=""/about/contacts"">Контакты</a></li></ul>", contacts)
            ' Breadcrumbs run from the home page through the parent to the current page, which
            ' alone is unlinked.
            Assert.Contains("<ul class=""breadcrumb""><li><a href=""/"">Главная</a><span class=""divider"">►</span></li>" &
                            "<li><a href=""/about"">О нас</a><span class=""divider"">►</span></li><li class=""active"">Контакты</li></ul>", contacts)

            Dim home = site.Text("/")
            Assert.Contains("<li class=""active""><a href=""/"">Главная</a></li>", home)
            ' The home page sits at the root, so it has no breadcrumb.
            Assert.DoesNotContain("breadcrumb", home)

            ' Pages rendered at the same time each mark their own parent: /news for a year of the archive only.
            ' Each visitor has a session of its own, since the requests of one session take turns.
            Dim pages = Enumerable.Range(0, 200).AsParallel.WithDegreeOfParallelism(16).Select(
                Function(i)
                    Using visitor As New Site
                        Return visitor.Text(If(i Mod 2 = 0, "/", "/news/archive/year/2020"))
                    End Using
                End Function).ToList
            ' For each page, the /news menu entry is active exactly when the page is the 2020
            ' archive, so no request picks up another's active item.
            Assert.All(pages, Sub(page) Assert.Equal(page.Contains("Архив новостей за 2020 год"),
                                                     page.Contains("<li class=""active""><a href=""/news"">")))
        End Using
    End Sub

    <Fact>
    Sub SnippetEditedInTheAdminShowsInTheLayout()
        Using site As New Site, db As New PrivelixContext
            site.Text("/")
            ' The footer snippet is looked up by name after the home page has been rendered, and
            ' Single requires exactly one.
            Dim footer = db.Snippets.Single(Function(m) m.Name = "footer")
            site.SignIn()
            site.Submit("/snippets/admin/edit/" & footer.Id.ToString, "Id", footer.Id.ToString, "Name", "footer",
                        "Title", "footer", "Text", "<em>Footer text</em>")
            ' The edited snippet shows on another page, inside the layout's footer element, with
            ' its HTML unescaped.
            Assert.Contains("<footer><em>Footer text</em></footer>", site.Text("/about"))
        End Using
    End Sub

    <Fact>
    Sub EditLinkLeadsSignedInUsersToThePageForm()
        Using site As New Site, db As New PrivelixContext
            ' Anonymous visitors get no edit link.
            Assert.DoesNotContain("class=""edit""", site.Text("/about/contacts"))
            Dim id = db.Pages.Single(Function(m) m.ControllerName = "about" And m.ActionName = "contacts").Id
            site.SignIn()
            ' The link is taken from the page's own markup, where PageActionAttribute puts it with
            ' the current address as returnUrl.
            Dim link = Regex.Match(site.Text("/about/contacts"), "<a class=""edit"" href=""([^""]+)""").Groups(1).Value
            ' ignoreCase, since the GUID and the escapes may differ in letter case.
            Assert.Equal("/pages/admin/edit/" & id.ToString & "?returnUrl=%2Fabout%2Fcontacts", link, ignoreCase:=True)
            ' The href is HTML-encoded in the markup, so it is decoded before the request. The
            ' form then carries returnUrl in a hidden field.
            Assert.Contains("name=""returnUrl"" type=""hidden"" value=""/about/contacts""", site.Text(WebUtility.HtmlDecode(link)))
        End Using
    End Sub

    <Fact>
    Sub RepositoryInsertsFindsListsUpdatesAndDeletesAPage()
        Dim id As Guid
        Using repository As New PageRepository
            Dim page As New Page With {.Title = "Repository", .Text = "<p>text</p>"}
            ' The page starts with no Id, and after Save it has a non-empty one, so InsertOrUpdate
            ' is expected to insert when Id is empty.
            repository.InsertOrUpdate(page)
            repository.Save()
            id = page.Id
            Assert.NotEqual(Guid.Empty, id)
        End Using
        ' Each step uses a new repository, so reads come from the database and not from the
        ' previous repository's tracked objects.
        Using repository As New PageRepository
            Assert.Contains(repository.All, Function(m) m.Id = id)
            Assert.Equal("<p>text</p>", repository.Find(id).Text)
        End Using
        Using repository As New PageRepository
            ' A page carrying an existing Id is updated, here with a new title.
            repository.InsertOrUpdate(New Page With {.Id = id, .Title = "Renamed"})
            repository.Save()
        End Using
        Using repository As New PageRepository
            Assert.Equal("Renamed", repository.Find(id).Title)
            repository.Delete(id)
            repository.Save()
            ' Once the page is deleted and saved, Find returns Nothing.
            Assert.Null(repository.Find(id))
        End Using
    End Sub

End Class
