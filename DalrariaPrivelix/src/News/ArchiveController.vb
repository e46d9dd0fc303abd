' Serves the public news listing: a paged index, a single item and a per-year archive. The index
' and the year archive skip drafts. Both also get the distinct publication years of non-draft
' news, newest first, for the year list helper.
Imports System.Data.Entity
Imports System.Web.Mvc
Imports Dalraria.Privelix.Models

Namespace News
    Public Class ArchiveController
        Inherits BaseController

        '
        ' GET: /news/archive/

        Function Index(Optional pageIndex As Integer = 0) As ActionResult
            ' Held as a Double so the page count division below is not integer division. For
            ' example, 25 news with page size 10 give Ceiling(2.5) = 3 pages.
            Dim pageSize As Double = My.Settings.PageSize
            Dim totalNews As Double = Db.News.Count(Function(m) Not m.Draft)
            ViewBag.Title = "Новости"
            ViewBag.PageIndex = pageIndex
            ViewBag.PageCount = CInt(Math.Ceiling(totalNews / pageSize))
            ViewBag.CreateUrl = Url.Action("create", "admin", New With {.controller = "news"})
            ViewBag.YearList = Db.News.Where(Function(m) Not m.Draft) _
                                      .GroupBy(Function(m) m.PublishDate.Year) _
                                      .OrderByDescending(Function(g) g.Key) _
                                      .Select(Function(g) g.Key).ToList
            ViewBag.Message = "Извините, новостей нет."
            ' pageIndex skips pageIndex * size items. With size 10, page 2 takes items 21 to 30,
            ' newest first.
            Return View((From m In Db.News Where Not m.Draft _
                        Order By m.PublishDate Descending _
                        Skip pageIndex * CInt(pageSize) Take CInt(pageSize)).ToList)
        End Function

        '
        ' GET: /news/{id}/{slug}/

        Function Details(Optional id As System.Guid = Nothing) As ActionResult
            ' A missing id binds as an empty Guid. Any id without a matching item returns 404.
            Dim item As NewsItem = Db.News.Find(id)
            If IsNothing(item) Then Return HttpNotFound()
            ViewBag.Title = item.Title
            ' The edit link carries a returnUrl back to this details page.
            ViewBag.EditUrl = Url.Action("edit", "admin", _
                                         New With {.id = item.Id, .area = "news", .returnUrl = Url.Action("details", New With {.id = item.Id})})
            ViewBag.ParentUrl = "/news"
            Return View(item)
        End Function

        '
        ' GET: /news/archive/year/{id}/

        Function Year(id As Integer) As ActionResult
            ViewBag.Title = String.Format("Архив новостей за {0} год", id)
            ViewBag.ParentUrl = "/news"
            ViewBag.YearList = Db.News.Where(Function(m) Not m.Draft) _
                                      .GroupBy(Function(m) m.PublishDate.Year) _
                                      .OrderByDescending(Function(g) g.Key) _
                                      .Select(Function(g) g.Key).ToList
            ViewBag.Message = String.Format("К сожалению, архив не содержит новостей за {0} год.", id)
            ' Unlike the index, a year's archive is not paged and returns all of that year's
            ' non-draft items.
            Return View((From m In Db.News _
                        Where Not m.Draft AndAlso m.PublishDate.Year = id _
                        Order By m.PublishDate Descending).ToList)
        End Function

    End Class
End Namespace
