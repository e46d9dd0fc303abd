Imports System.Net

Public Class AdminTests

    <Fact>
    Sub SignInRefusesAWrongPasswordAndLeadsBackToThePageAskedFor()
        Using site As New Site
            ' A wrong password renders the login form again with status 200 and the error message,
            ' not a redirect.
            Dim refused = site.SignIn("wrong", "/files")
            Assert.Equal(HttpStatusCode.OK, refused.StatusCode)
            Assert.Contains("Неверное имя пользователя или пароль.", refused.Content.ReadAsStringAsync.Result)

            ' The right password, SignIn's default for the admin user, redirects to returnUrl. The
            ' cookie this Site keeps then opens the protected /files.
            Dim accepted = site.SignIn(returnUrl:="/files")
            Assert.Equal("/files", site.Target(accepted))
            Assert.Contains("Файлы", site.Text("/files"))
        End Using
    End Sub

    <Theory>
    <InlineData("/files")>
    <InlineData("/pages/admin")>
    <InlineData("/snippets/admin")>
    Sub AnonymousVisitorsAreSentToSignIn(ByVal path As String)
        Using site As New Site
            ' StartsWith is used because the sign-in address is followed by a query that carries
            ' the page asked for.
            Assert.StartsWith("/account/login", site.Target(site.Get(path)))
        End Using
    End Sub

    <Fact>
    Sub PagesListIsSortedByTitleAcrossPagesOfTheList()
        Using site As New Site, db As New PrivelixContext
            ' Titles that sort before every other page's.
            For i = 1 To 11
                ' Two-digit numbers keep text order equal to number order, so 11 sorts last. The
                ' test expects it on the second list page, pageIndex=1, with a link to that page
                ' on the first.
                db.Pages.Add(New Page With {.Id = Guid.NewGuid, .Title = "0 List " & i.ToString("00")})
            Next
            db.SaveChanges()
            site.SignIn()

            Dim first = site.Text("/pages/admin")
            Assert.Contains("?pageIndex=1", first)
            Assert.Contains(">0 List 01<", first)
            Assert.DoesNotContain(">0 List 11<", first)
            Assert.Contains(">0 List 11<", site.Text("/pages/admin?pageIndex=1"))
        End Using
    End Sub

    <Fact>
    Sub EditingAPageSavesItAndReturnsToIt()
        Using site As New Site, db As New PrivelixContext
            ' /about is requested before its record is looked up, as PageTests also does before
            ' finding a page's record.
            site.Text("/about")
            Dim id = db.Pages.Single(Function(m) m.ControllerName = "about" And m.ActionName = "index").Id
            site.SignIn()

            ' returnUrl goes in the form address's query as %2Fabout and again as a posted field
            ' below.
            Dim edit = "/pages/admin/edit/" & id.ToString & "?returnUrl=%2Fabout"
            Dim saved = site.Submit(edit, "Id", id.ToString, "ControllerName", "about", "ActionName", "index",
                                    "Title", "Edited about", "Text", "<p>Edited <b>text</b></p>", "returnUrl", "/about")
            Assert.Equal("/about", site.Target(saved))
            Dim page = site.Text("/about")
            Assert.Contains("Edited about", page)
            Assert.Contains("<p>Edited <b>text</b></p>", page)

            ' A 256-character ControllerName breaks the 255 limit, so the form comes back with 200
            ' and the validation message instead of saving.
            Dim invalid = site.Submit(edit, "Id", id.ToString, "ControllerName", New String("a"c, 256), "ActionName", "index",
                                      "Title", "Too long", "returnUrl", "/about")
            Assert.Equal(HttpStatusCode.OK, invalid.StatusCode)
            Assert.Contains("maximum length of 255", invalid.Content.ReadAsStringAsync.Result)

            ' Post, unlike Submit, sends no anti-forgery token. The request must therefore not
            ' redirect, and the page must keep its edited title.
            Dim forged = site.Post(edit, "Id", id.ToString, "ControllerName", "about", "ActionName", "index", "Title", "Forged")
            Assert.NotEqual(HttpStatusCode.Redirect, forged.StatusCode)
            Assert.Contains("Edited about", site.Text("/about"))
        End Using
    End Sub

    <Fact>
    Sub EditingASnippetSavesItAndReturnsToTheList()
        Using site As New Site, db As New PrivelixContext
            ' DbSet.Add returns the entity it added, so its Id is at hand for the address.
            Dim snippet = db.Snippets.Add(New Snippet With {.Id = Guid.NewGuid, .Name = "edited", .Title = "edited", .Text = ""})
            db.SaveChanges()
            site.SignIn()

            Dim saved = site.Submit("/snippets/admin/edit/" & snippet.Id.ToString, "Id", snippet.Id.ToString, "Name", "edited",
                                    "Title", "Edited snippet", "Text", "<i>snippet</i>")
            ' ignoreCase, since the casing of the redirect's list address may differ.
            Assert.Equal("/snippets/admin", site.Target(saved), ignoreCase:=True)
            Assert.Contains("Edited snippet", site.Text("/snippets/admin"))
            ' A new context reads the database. db still tracks the snippet it added, so its Find
            ' would return that copy with the empty Text.
            Using check As New PrivelixContext
                Assert.Equal("<i>snippet</i>", check.Snippets.Find(snippet.Id).Text)
            End Using
        End Using
    End Sub

End Class
