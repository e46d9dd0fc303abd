' Registers the news area routes. A bare /news does not match News_default, which needs a
' controller segment, so it falls to News_archive and reaches ArchiveController.Index. Deeper
' paths such as news/archive/year/{id} use News_default.
Imports System.Web.Mvc

Namespace News
    Public Class NewsAreaRegistration
        Inherits AreaRegistration

        Public Overrides ReadOnly Property AreaName() As String
            Get
                Return "news"
            End Get
        End Property

        Public Overrides Sub RegisterArea(ByVal context As AreaRegistrationContext)
            context.MapRoute(
                "News_default",
                "news/{controller}/{action}/{id}", New With {
                    .action = "index",
                    .id = UrlParameter.Optional
                }
            )

            context.MapRoute(
                "News_archive",
                "news", New With {
                    .action = "index",
                    .controller = "archive"
                }
            )
        End Sub
    End Class
End Namespace
