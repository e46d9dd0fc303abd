' Maps the pages area. The controller segment is required, the action defaults to index and the id
' is optional, so /pages/admin reaches AdminController.Index.
Imports System.Web.Mvc

Namespace Pages
    Public Class PagesAreaRegistration
        Inherits AreaRegistration

        Public Overrides ReadOnly Property AreaName() As String
            Get
                Return "pages"
            End Get
        End Property

        Public Overrides Sub RegisterArea(ByVal context As AreaRegistrationContext)
            context.MapRoute(
                "Pages_default",
                "pages/{controller}/{action}/{id}", New With {
                    .action = "index",
                    .id = UrlParameter.Optional
                }
            )
        End Sub
    End Class
End Namespace
