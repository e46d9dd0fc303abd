' Lets signed-in users list snippets by title, one page at a time, and edit a single snippet. A
' valid post overwrites the stored row and returns to the list.
Imports System.Data.Entity
Imports System.Web.Mvc
Imports System.Web.Security
Imports DotNetOpenAuth.AspNet
Imports Microsoft.Web.WebPages.OAuth
Imports WebMatrix.WebData
Imports System.Web
Imports Dalraria.Privelix.Models

Namespace Snippets
    <Authorize>
    Public Class AdminController
        Inherits BaseController

        '
        ' GET: /Snippets/admin

        Function Index(Optional pageIndex As Integer = 0) As ActionResult
            Dim pageSize As Double = My.Settings.PageSize
            Dim totalPages As Double = Db.Snippets.Count
            ViewBag.PageIndex = pageIndex
            ' The Double page size keeps the division fractional. For example, 21 snippets with
            ' size 10 give Ceiling(2.1) = 3 pages.
            ViewBag.PageCount = CInt(Math.Ceiling(totalPages / pageSize))
            ViewBag.Title = "Список сниппетов"
            ' Page 0 shows the first size items, and page n skips n * size.
            Return View("admin", (From m In Db.Snippets Order By m.Title Skip pageIndex * CInt(pageSize) Take CInt(pageSize)).ToList)
        End Function

        '
        ' GET: /Snippets/admin/id

        Function Edit(ByVal id As Guid) As ActionResult
            ViewBag.Title = "Редактирование сниппета"
            Return View(Db.Snippets.Find(id))
        End Function

        '
        ' POST: /Snippets/admin/id

        <HttpPost()>
        <ValidateAntiForgeryToken()>
        Function Edit(ByVal model As Snippet) As ActionResult
            If ModelState.IsValid Then
                Db.Entry(model).State = EntityState.Modified
                Db.SaveChanges()
                ' After saving, goes back to the list rather than to a caller-supplied URL.
                Return RedirectToAction("index")
            Else
                ViewBag.Title = "Редактирование сниппета"
                Return View(model)
            End If
        End Function

    End Class
End Namespace
