Public Class PageTests

    <Fact>
    Sub HomePageShowsItsOwnRecordAndReusesIt()
        Using site As New Site, db As New PrivelixContext
            site.Text("/")
            Dim title = "Home " & Guid.NewGuid.ToString
            Dim record = db.Pages.Single(Function(m) m.ControllerName = "home" And m.ActionName = "index")
            record.Title = title
            db.SaveChanges()

            Assert.Contains(title, site.Text("/"))
            Assert.Equal(1, db.Pages.Count(Function(m) m.ControllerName = "home" And m.ActionName = "index"))
        End Using
    End Sub

    <Fact>
    Sub RepositoryInsertsFindsListsUpdatesAndDeletesAPage()
        Dim id As Guid
        Using repository As New PageRepository
            Dim page As New Page With {.Title = "Repository", .Text = "<p>text</p>"}
            repository.InsertOrUpdate(page)
            repository.Save()
            id = page.Id
            Assert.NotEqual(Guid.Empty, id)
        End Using
        Using repository As New PageRepository
            Assert.Contains(repository.All, Function(m) m.Id = id)
            Assert.Equal("<p>text</p>", repository.Find(id).Text)
        End Using
        Using repository As New PageRepository
            repository.InsertOrUpdate(New Page With {.Id = id, .Title = "Renamed"})
            repository.Save()
        End Using
        Using repository As New PageRepository
            Assert.Equal("Renamed", repository.Find(id).Title)
            repository.Delete(id)
            repository.Save()
            Assert.Null(repository.Find(id))
        End Using
    End Sub

End Class
