' Base for the site's MVC controllers: it stores uploaded images in four encoded sizes and serves
' them back, and it loads per-page and named snippet records, creating each on first request. All
' of this shares the one Db context that each controller instance holds. SaveThumbnail,
' UpdateThumbnail and DeleteThumbnail only stage changes in that context, so the calling action
' must save Db afterwards. GetThumbnailUrl builds links to the four image actions on whichever
' controller is handling the request, so every subclass serves its own image URLs.
Imports System.Web.Mvc
Imports Dalraria.Privelix.Models
Imports System.Web
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Public MustInherit Class BaseController
    Inherits Controller

    ''' <summary>
    ''' Sets the title for every view rendered by a derived controller, taken from application
    ''' settings.
    ''' </summary>
    Sub New()
        ViewBag.SiteTitle = My.Settings.SiteTitle
    End Sub

    ''' <summary>
    ''' Created once per controller instance and shared by every method here, so entities staged by
    ''' one helper are saved together by a later SaveChanges.
    ''' </summary>
    Public ReadOnly Property Db As PrivelixContext = New PrivelixContext

    ''' <summary>
    ''' Callable only from a view as a child action. An unknown name returns an empty string because
    ''' GetSnippetContent creates the record.
    ''' </summary>
    <ChildActionOnly, AllowAnonymous>
    Public Function Snippet(ByVal name As String) As ActionResult
        Return Content(GetSnippetContent(name))
    End Function

    Public Function OriginalImage(ByVal id As Guid) As ActionResult
        Return GetThumbnailFile(id, ThumbnailSize.Original)
    End Function

    Public Function LargeImage(ByVal id As Guid) As ActionResult
        Return GetThumbnailFile(id, ThumbnailSize.Large)
    End Function

    Public Function MediumImage(ByVal id As Guid) As ActionResult
        Return GetThumbnailFile(id, ThumbnailSize.Medium)
    End Function

    Public Function SmallImage(ByVal id As Guid) As ActionResult
        Return GetThumbnailFile(id, ThumbnailSize.Small)
    End Function

    ''' <summary>
    ''' Each read runs the lookup again and may insert a row, so read it once per action.
    ''' </summary>
    Public ReadOnly Property PageModel As Page
        Get
            Return GetPageModel()
        End Get
    End Property

    Private Function GetPageModel() As Page
        Dim actionName As String = Request.RequestContext.RouteData.Values("action")
        Dim controllerName As String = Request.RequestContext.RouteData.Values("controller")
        ' Matches the current route's action and controller names against stored Page rows;
        ' SingleOrDefault throws if more than one row matches.
        Dim model = Db.Pages.SingleOrDefault(Function(m) m.ActionName.Equals(actionName) And m.ControllerName.Equals(controllerName))

        ' First visit to a page with no row: one is created with the action name as its title and
        ' saved at once, so the returned model is always non-null.
        If IsNothing(model) Then
            model = Db.Pages.Add(New Page With {
                                 .Id = Guid.NewGuid,
                                 .Title = actionName,
                                 .ActionName = actionName.ToLower,
                                 .ControllerName = controllerName.ToLower})
            Db.SaveChanges()
        End If

        Return model
    End Function

    Protected Friend Overridable Function RedirectToLocal(returnUrl As String) As ActionResult
        ' Only local URLs are followed; any other value, including Nothing, falls back to this
        ' controller's index action.
        If Url.IsLocalUrl(returnUrl) Then
            Return Redirect(returnUrl)
        Else
            Return RedirectToAction("index")
        End If
    End Function

    Protected Friend Overridable Function GetThumbnailFile(ByVal id As Guid, ByVal size As ThumbnailSize) As ActionResult
        Dim bytes As Byte() = Nothing

        ' ThumbnailSize.Original, and any value not listed, reads the Original column.
        Select Case size
            Case ThumbnailSize.Large
                bytes = (From m In Db.Thumbnails Where m.Id.Equals(id) Select m.Large).SingleOrDefault
            Case ThumbnailSize.Medium
                bytes = (From m In Db.Thumbnails Where m.Id.Equals(id) Select m.Medium).SingleOrDefault
            Case ThumbnailSize.Small
                bytes = (From m In Db.Thumbnails Where m.Id.Equals(id) Select m.Small).SingleOrDefault
            Case Else
                bytes = (From m In Db.Thumbnails Where m.Id.Equals(id) Select m.Original).SingleOrDefault
        End Select

        ' Covers both a missing thumbnail row and a null column.
        If IsNothing(bytes) Then Return HttpNotFound()

        Dim contentType As String
        ' The stored bytes are decoded only to read their real format; for example, a PNG saved
        ' from an upload is served as image/png.
        Using memoryStream = New MemoryStream(bytes), image = System.Drawing.Image.FromStream(memoryStream, True, True)
            Dim format = image.RawFormat

            If format.Equals(ImageFormat.Png) Then
                contentType = "image/png"
            ElseIf format.Equals(ImageFormat.Gif) Then
                contentType = "image/gif"
            ElseIf format.Equals(ImageFormat.Bmp) Then
                contentType = "image/bmp"
            Else
                ' Any format other than PNG, GIF or BMP is served as JPEG.
                contentType = "image/jpeg"
            End If
        End Using

        Return File(bytes, contentType)
    End Function

    Private Function GetSnippetContent(ByVal name As String) As String
        ' Names are stored lowercased, so lookups ignore the caller's casing.
        Dim model = Db.Snippets.SingleOrDefault(Function(m) m.Name = name.ToLower)

        If IsNothing(model) Then
            model = Db.Snippets.Add(New Snippet With {
                                    .Id = Guid.NewGuid,
                                    .Title = name,
                                    .Text = String.Empty,
                                    .Name = name.ToLower})
            Db.SaveChanges()
        End If

        Return model.Text
    End Function

    Protected Friend Overridable Function GetThumbnailUrl(ByVal thumbnailId As Guid, ByVal size As ThumbnailSize) As String
        ' An empty id means there is no image, so the configured placeholder URL is returned
        ' instead of an action link.
        If thumbnailId.Equals(Guid.Empty) Then Return Url.Content(My.Settings.BlankThumbnailUrl)
        Dim controllerName As String = Request.RequestContext.RouteData.Values("controller")
        ' Defaults to the original size; the Select below replaces it for the three smaller sizes.
        Dim result = Url.Action("originalimage", controllerName, New With {.id = thumbnailId})

        Select Case size
            Case ThumbnailSize.Large
                result = Url.Action("largeimage", controllerName, New With {.id = thumbnailId})
            Case ThumbnailSize.Medium
                result = Url.Action("mediumimage", controllerName, New With {.id = thumbnailId})
            Case ThumbnailSize.Small
                result = Url.Action("smallimage", controllerName, New With {.id = thumbnailId})
        End Select

        Return result
    End Function

    'Returns id of new thumbnail
    Protected Friend Function SaveThumbnail(ByVal imageFile As HttpPostedFileBase, ByVal largeWidth As Integer, ByVal mediumWidth As Integer, ByVal smallWidth As Integer) As Guid
        ' No upload gives Guid.Empty, which GetThumbnailUrl maps to the placeholder image.
        If IsNothing(imageFile) Then Return Guid.Empty

        If Not imageFile.ContentType.Contains("image") Then Throw New ArgumentException("Загружаемый файл должен быть изображением.")

        ' The encoding format follows the declared content type, with JPEG for any other image
        ' type.
        Dim format = ImageFormat.Jpeg
        Select Case imageFile.ContentType
            Case "image/png"
                format = ImageFormat.Png
            Case "image/gif"
                format = ImageFormat.Gif
            Case "image/bmp"
                format = ImageFormat.Bmp
        End Select

        Using image = System.Drawing.Image.FromStream(imageFile.InputStream, True, True)
            ' Only adds the entity to the context; nothing is stored until the caller saves Db.
            Dim result = Db.Thumbnails.Add(FillThumbnail(New Thumbnail With {.Id = Guid.NewGuid},
                                          image,
                                          format, largeWidth, mediumWidth, smallWidth))

            Return result.Id
        End Using
    End Function

    'Returns existing thumbnail's id even if updated
    Protected Friend Function UpdateThumbnail(ByVal imageFile As HttpPostedFileBase, ByVal largeWidth As Integer, ByVal mediumWidth As Integer, ByVal smallWidth As Integer, ByVal thumbnailId As Guid) As Guid
        ' No new upload keeps the current thumbnail id unchanged.
        If IsNothing(imageFile) Then Return thumbnailId

        If Not imageFile.ContentType.Contains("image") Then Throw New ArgumentException("Загружаемый файл должен быть изображением.")

        Dim format = ImageFormat.Jpeg
        Select Case imageFile.ContentType
            Case "image/png"
                format = ImageFormat.Png
            Case "image/gif"
                format = ImageFormat.Gif
            Case "image/bmp"
                format = ImageFormat.Bmp
        End Select

        Using image = System.Drawing.Image.FromStream(imageFile.InputStream, True, True)
            ' With no existing thumbnail, this behaves like SaveThumbnail and returns a new id.
            If thumbnailId.Equals(Guid.Empty) Then
                Dim result = Db.Thumbnails.Add(FillThumbnail(New Thumbnail With {.Id = Guid.NewGuid},
                                              image,
                                              format, largeWidth, mediumWidth, smallWidth))
                Return result.Id
            Else
                ' Attaches a fresh entity with the existing id as Modified, so all four image
                ' columns are overwritten on save without loading the old row.
                Db.Entry(FillThumbnail(New Thumbnail With {.Id = thumbnailId},
                         image,
                         format, largeWidth, mediumWidth, smallWidth)).State = EntityState.Modified
                Return thumbnailId
            End If
        End Using
    End Function

    Protected Friend Sub DeleteThumbnail(ByVal id As Guid)
        ' A missing id is ignored; removal is staged until the caller saves Db.
        Dim model = Db.Thumbnails.Find(id)
        If Not IsNothing(model) Then
            Db.Thumbnails.Remove(model)
        End If
    End Sub

    Private Function FillThumbnail(ByVal thumbnail As Thumbnail, ByVal image As System.Drawing.Image, ByVal format As ImageFormat, ByVal largeWidth As Integer, ByVal mediumWidth As Integer, ByVal smallWidth As Integer) As Thumbnail
        Dim largeHeight As Integer
        Dim mediumHeight As Integer
        Dim smallHeight As Integer
        Dim currentWidth = image.Width
        Dim currentHeight = image.Height

        ' Height keeps the aspect ratio: for a 1000x500 image and largeWidth 800, 1000/800 = 1.25
        ' and 500/1.25 = 400; the floating-point result is rounded into the Integer.
        largeHeight = currentHeight / (currentWidth / largeWidth)
        mediumHeight = currentHeight / (currentWidth / mediumWidth)
        smallHeight = currentHeight / (currentWidth / smallWidth)

        Using stream As New MemoryStream()
            ' The original is re-encoded in the chosen format at full size, with no quality
            ' setting.
            image.Save(stream, format)
            thumbnail.Original = stream.ToArray
        End Using

        Using stream As New MemoryStream()
            ' The Bitmap constructor scales the image to the target size; each size is encoded at
            ' quality 95.
            Using bitmap As New Bitmap(image, largeWidth, largeHeight)
                Using params As New EncoderParameters(1)
                    params.Param(0) = New EncoderParameter(Encoder.Quality, 95)
                    bitmap.Save(stream, GetEncoder(format), params)
                End Using
            End Using
            thumbnail.Large = stream.ToArray
        End Using

        Using stream As New MemoryStream()
            Using bitmap As New Bitmap(image, mediumWidth, mediumHeight)
                Using params As New EncoderParameters(1)
                    params.Param(0) = New EncoderParameter(Encoder.Quality, 95)
                    bitmap.Save(stream, GetEncoder(format), params)
                End Using
            End Using
            thumbnail.Medium = stream.ToArray
        End Using

        Using stream As New MemoryStream()
            Using bitmap As New Bitmap(image, smallWidth, smallHeight)
                Using params As New EncoderParameters(1)
                    params.Param(0) = New EncoderParameter(Encoder.Quality, 95)
                    bitmap.Save(stream, GetEncoder(format), params)
                End Using
            End Using
            thumbnail.Small = stream.ToArray
        End Using

        Return thumbnail
    End Function

    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
        ' Matches the codec whose format id equals the requested format; Nothing is returned if
        ' none matches.
        For Each codec As ImageCodecInfo In ImageCodecInfo.GetImageDecoders()
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Original is the default value and also the fallback branch in GetThumbnailFile.
    ''' </summary>
    Enum ThumbnailSize
        Original
        Large
        Medium
        Small
    End Enum

End Class
