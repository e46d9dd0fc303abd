Namespace News
    ''' <summary>
    ''' Every action in this controller requires a signed-in user.
    ''' </summary>
    <Authorize>
    Public Class AdminController
        Inherits BaseController

        ' Widths of the stored thumbnail sizes, in pixels.
        Private Const LargeWidth As Integer = 800
        Private Const MediumWidth As Integer = 400
        Private Const SmallWidth As Integer = 100

        '
        ' GET: /news/admin/

        Function Index() As ActionResult
            ' The admin area has no list of its own, so its root leads to the archive's index.
            Return RedirectToAction("index", "archive")
        End Function

        '
        ' GET: /news/admin/create

        Function Create() As ActionResult
            ViewBag.Title = "Новая новость"
            ' The new form starts with today's date as the publish date.
            Return View(New NewsItem With {.PublishDate = Date.Today})
        End Function

        '
        ' POST: /news/admin/create

        <HttpPost()>
        <ValidateAntiForgeryToken()>
        Function Create(ByVal model As NewsItem, ByVal imageFile As HttpPostedFileBase) As ActionResult
            If ModelState.IsValid Then
                Try
                    ' The id is made here rather than by the database because the redirect below
                    ' needs it, and the tests read the new id back from that redirect's last
                    ' segment.
                    model.Id = Guid.NewGuid
                    ' Makes the stored image sizes from the upload. The tests get these back at
                    ' 800, 400 and 100 pixels wide, beside the original's own width, and
                    ' ThumbnailId links the item to them.
                    model.ThumbnailId = SaveThumbnail(imageFile, LargeWidth, MediumWidth, SmallWidth)
                    Db.News.Add(model)
                    Db.SaveChanges()
                    Return RedirectToAction("details", "archive", New With {.id = model.Id})
                Catch ex As ArgumentException
                    ' An ArgumentException from the steps above is shown against the imageFile
                    ' field and the form comes back. When the thumbnail step throws, Add is never
                    ' reached, so no item is stored.
                    ModelState.AddModelError("imageFile", ex.Message)
                End Try
            End If
            ' Reached on invalid input or a refused file. The title is set again because this path
            ' renders the form too.
            ViewBag.Title = "Новая новость"
            Return View(model)
        End Function

        '
        ' GET: /news/admin/edit/id

        Function Edit(ByVal id As Guid) As ActionResult
            Dim model = Db.News.Find(id)
            If IsNothing(model) Then Return HttpNotFound()
            Return EditView(model)
        End Function

        '
        ' POST: /news/admin/edit/id

        <HttpPost()>
        <ValidateAntiForgeryToken()>
        Function Edit(ByVal model As NewsItem, ByVal imageFile As HttpPostedFileBase, ByVal returnUrl As String) As ActionResult
            If ModelState.IsValid Then
                Try
                    ' The posted model carries the ThumbnailId from the form, so the existing
                    ' thumbnail is the one updated. The tests find the new image under the same id
                    ' afterwards.
                    model.ThumbnailId = UpdateThumbnail(imageFile, LargeWidth, MediumWidth, SmallWidth, model.ThumbnailId)
                    ' The posted model is attached as Modified instead of being loaded, so
                    ' SaveChanges updates the row with this Id from the form's values.
                    Db.Entry(model).State = EntityState.Modified
                    Db.SaveChanges()
                    Return RedirectToLocal(returnUrl)
                Catch ex As ArgumentException
                    ModelState.AddModelError("imageFile", ex.Message)
                End Try
            End If
            Return EditView(model)
        End Function

        '
        ' POST: /news/admin/delete/id

        <HttpPost()>
        <ValidateAntiForgeryToken()>
        Function Delete(ByVal id As Guid) As ActionResult
            Dim model = Db.News.Find(id)
            If IsNothing(model) Then Return HttpNotFound()
            ' The thumbnail goes with the item; the tests check that its row is gone afterwards.
            DeleteThumbnail(model.ThumbnailId)
            Db.News.Remove(model)
            Db.SaveChanges()
            Return RedirectToAction("index", "archive")
        End Function

        ''' <summary>
        ''' Shared by the GET and the failed POST, so both render Edit with its title and the
        ''' medium-size preview.
        ''' </summary>
        Private Function EditView(ByVal model As NewsItem) As ActionResult
            ViewBag.Title = "Редактирование новости"
            ViewBag.ThumbnailUrl = GetThumbnailUrl(model.ThumbnailId, ThumbnailSize.Medium)
            Return View("Edit", model)
        End Function

    End Class
End Namespace
