' Serves the files page to signed-in users only, with no model.
Imports System.Web.Mvc

Public Class FilesController
    Inherits BaseController

    <Authorize>
    Function Index() As ActionResult
        Return View()
    End Function

End Class
