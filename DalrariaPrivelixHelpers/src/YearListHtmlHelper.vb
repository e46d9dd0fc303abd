' Renders a ul of year links to the news archive, one li per year in the given order. The year
' found in the current route's id value is shown disabled and without a link. YearList reads that
' year once, BuildLi builds each item, and BuildA builds its anchor.
Imports System.Web
Imports System.Web.Mvc
Imports System.Web.Routing

Public Module YearListHtmlHelper

    Public Function YearList(ByVal base As HtmlHelper,
                             ByVal years As IEnumerable(Of Integer),
                             ByVal htmlAttributes As Object) As MvcHtmlString

        ' Nothing or an empty sequence renders nothing, not an empty ul.
        If years Is Nothing OrElse Not years.Any Then Return MvcHtmlString.Empty

        ' Stays 0 when the route has no id or the id is not an integer, since a failed TryParse
        ' also sets 0; then no year is disabled unless the list contains 0.
        Dim thisYear As Integer = 0

        If System.Web.HttpContext.Current.Request.RequestContext.RouteData.Values.ContainsKey("id") Then

            Integer.TryParse(System.Web.HttpContext.Current.Request.RequestContext.RouteData.GetRequiredString("id"),
                             thisYear)

        End If

        Dim ul As TagBuilder = New TagBuilder("ul")

        With ul

            .MergeAttributes(New RouteValueDictionary(htmlAttributes))

            For Each year As Integer In years

                .InnerHtml &= BuildLi(year, thisYear)

            Next

        End With

        Return MvcHtmlString.Create(ul.ToString(TagRenderMode.Normal))

    End Function

    Private Function BuildLi(ByVal year As Integer,
                             ByVal currentYear As Integer) As String

        Dim li As New TagBuilder("li")

        Dim href As String = String.Empty

        With li

            ' The current year gets no title and keeps href empty, so BuildA renders an anchor
            ' without href.
            If currentYear = year Then

                .AddCssClass("disabled")

            Else

                .Attributes.Add("title",
                                String.Format("Архив новостей за {0} год", year))

                ' Every other year links to the application-relative archive path
                ' ~/news/archive/year/{year}, resolved against the application's virtual
                ' directory.
                href = VirtualPathUtility.ToAbsolute(String.Format("~/news/archive/year/{0}", year))

            End If

            .InnerHtml = BuildA(href, CStr(year))

        End With

        Return li.ToString(TagRenderMode.Normal)

    End Function

    Private Function BuildA(ByVal href As String,
                            ByVal text As String) As String

        Dim a As New TagBuilder("a")

        With a

            If Not String.IsNullOrEmpty(href) Then

                .Attributes.Add("href", href)

            End If

            .InnerHtml = text

        End With

        Return a.ToString(TagRenderMode.Normal)

    End Function

End Module
