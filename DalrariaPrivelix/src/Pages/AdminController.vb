' Lets signed-in users list pages by title, one page at a time, and edit a single page through a
' form. A valid post writes the bound page back over the stored row.
Imports System.Data.Entity
Imports System.Web.Mvc
Imports System.Web.Security
Imports DotNetOpenAuth.AspNet
Imports Microsoft.Web.WebPages.OAuth
Imports WebMatrix.WebData
Imports System.Web
Imports Dalraria.Privelix.Models

Namespace Pages
    <Authorize>
    Public Class AdminController
        Inherits BaseController

        '
        ' GET: /pages/admin/

        Function Index(Optional pageIndex As Integer = 0) As ActionResult
            Dim pageSize As Double = My.Settings.PageSize
            ' Counts every page, matching the unfiltered list below.
            Dim totalPages As Double = Db.Pages.Count
            ViewBag.PageIndex = pageIndex
            ViewBag.PageCount = CInt(Math.Ceiling(totalPages / pageSize))
            ViewBag.Title = "Список страниц"
            Return View("admin", (From m In Db.Pages Order By m.Title Skip pageIndex * CInt(pageSize) Take CInt(pageSize)).ToList)
        End Function

        '
        ' GET: /pages/admin/id

        Function Edit(ByVal id As Guid) As ActionResult
            ViewBag.Title = "Редактирование страницы"
            Return View(Db.Pages.Find(id))
        End Function

        '
        ' POST: /Pages/Admin/Edit/id

        <HttpPost()>
        <ValidateAntiForgeryToken()>
        Function Edit(ByVal model As Page, ByVal returnUrl As String) As ActionResult
            If ModelState.IsValid Then
                ' Marking the bound model Modified updates every mapped column from the posted
                ' values. Fields absent from the form are therefore saved with their bound
                ' defaults.
                Db.Entry(model).State = EntityState.Modified
                Db.SaveChanges()
                Return RedirectToLocal(returnUrl)
            Else
                ' ViewBag does not survive the post, so the title is set again for the redisplayed
                ' form.
                ViewBag.Title = "Редактирование страницы"
                Return View(model)
            End If
        End Function

    End Class
End Namespace
