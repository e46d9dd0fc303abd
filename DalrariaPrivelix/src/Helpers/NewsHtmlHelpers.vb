' Renders the news archive years as an HTML ul of links. NewsYearList reads the year being viewed
' from the route's id value and builds one li per year through BuildLi, which wraps the year in an
' anchor from BuildA. The item for the year being viewed gets no link.
Imports System.Web.Mvc
Imports System.Runtime.CompilerServices
Imports System.Web.Routing
Imports System.Web

Namespace Helpers
    Public Module NewsHtmlHelpers

        <Extension()>
        Function NewsYearList(ByVal base As HtmlHelper, ByVal years As IEnumerable(Of Integer),
                               ByVal htmlAttributes As Object) As MvcHtmlString

            ' With no years the result is an empty string, so no empty ul is emitted.
            If years Is Nothing OrElse Not years.Any Then Return MvcHtmlString.Empty

            ' Stays 0 when the route has no id or the id is not numeric, so no item is marked
            ' current.
            Dim currentYear As Integer = 0
            If HttpContext.Current.Request.RequestContext.RouteData.Values.ContainsKey("id") Then _
                Integer.TryParse(HttpContext.Current.Request.RequestContext.RouteData.GetRequiredString("id"), currentYear)

            Dim result As TagBuilder = New TagBuilder("ul")
            With result
                ' Each property of htmlAttributes becomes an attribute on the ul.
                .MergeAttributes(New RouteValueDictionary(htmlAttributes))
                For Each year As Integer In years
                    .InnerHtml += BuildLi(year, currentYear)
                Next
            End With
            Return MvcHtmlString.Create(result.ToString(TagRenderMode.Normal))

        End Function

        Private Function BuildLi(ByVal year As Integer, ByVal currentYear As Integer) As String
            Dim result As TagBuilder = New TagBuilder("li")
            Dim url As String = String.Empty

            With result
                ' On a year archive page the route id equals that year, so its item is disabled
                ' and has no href. Every other item gets a tooltip and an app-absolute link to its
                ' year's archive action.
                If currentYear = year Then
                    .AddCssClass("disabled")
                Else
                    .Attributes.Add("title", String.Format("Архив новостей за {0} год", year))
                    url = VirtualPathUtility.ToAbsolute(String.Format("~/news/archive/year/{0}", year))
                End If

                .InnerHtml = BuildA(url, year)
            End With
            Return result.ToString(TagRenderMode.Normal)
        End Function

        Private Function BuildA(ByVal href As String, ByVal text As String) As String
            Dim result As TagBuilder = New TagBuilder("a")
            With result
                ' Without an href the anchor still shows the year, converted to its string, but it
                ' is not clickable.
                If Not String.IsNullOrEmpty(href) Then .Attributes.Add("href", href)
                .InnerHtml = text
            End With
            Return result.ToString(TagRenderMode.Normal)
        End Function

    End Module
End Namespace
