Imports System.Web.Mvc

Namespace Snippets
    Public Class SnippetsAreaRegistration
        Inherits AreaRegistration

        ''' <summary>
        ''' The returned name becomes the area value on each route mapped through this registration,
        ''' so links to these controllers must name this area.
        ''' </summary>
        Public Overrides ReadOnly Property AreaName() As String
            Get
                Return "snippets"
            End Get
        End Property

        ''' <summary>
        ''' Only paths that start with the literal snippets prefix reach this area. The controller
        ''' segment has no default, so a bare snippets path does not match.
        ''' </summary>
        Public Overrides Sub RegisterArea(ByVal context As AreaRegistrationContext)
            ' Actions default to index and id is optional, e.g. snippets/admin/edit/{id}.
            context.MapRoute(
                "Snippets_default",
                "snippets/{controller}/{action}/{id}", New With {
                    .action = "index",
                    .id = UrlParameter.Optional
                }
            )
        End Sub
    End Class
End Namespace
