Imports System.Configuration
Imports System.Net
Imports System.Text.RegularExpressions

' The tests share one site and database.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A visitor of the site that ./run.sh test started: keeps its cookies and follows no redirects.
''' </summary>
Public Class Site
    Implements IDisposable

    Private ReadOnly client As HttpClient

    Shared Sub New()
        ' Once for the test run: lets a test send 16 requests at the same time (two a host, and a
        ' thread a core, otherwise).
        ServicePointManager.DefaultConnectionLimit = 16
        Threading.ThreadPool.SetMinThreads(16, 16)
    End Sub

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri(ConfigurationManager.AppSettings("SiteUrl")),
            .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function [Get](ByVal path As String) As HttpResponseMessage
        Return client.GetAsync(path).Result
    End Function

    Public Function Text(ByVal path As String) As String
        Dim response = [Get](path)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync.Result
    End Function

    ''' <summary>
    ''' Opens the form at path and posts it back there with its anti-forgery token and the fields
    ''' given as name, value, name, value...
    ''' </summary>
    Public Function Submit(ByVal path As String, ByVal ParamArray fields As String()) As HttpResponseMessage
        Return Post(path, {"__RequestVerificationToken", Token(path)}.Concat(fields).ToArray)
    End Function

    ''' <summary>
    ''' Like Submit, as multipart/form-data with a file in the field imageFile.
    ''' </summary>
    Public Function Upload(ByVal path As String, ByVal file As Byte(), ByVal contentType As String,
                           ByVal ParamArray fields As String()) As HttpResponseMessage
        Dim content As New MultipartFormDataContent From {{New StringContent(Token(path)), "__RequestVerificationToken"}}
        For i = 0 To fields.Length - 1 Step 2
            content.Add(New StringContent(fields(i + 1)), fields(i))
        Next
        Dim image As New ByteArrayContent(file)
        image.Headers.ContentType = New Headers.MediaTypeHeaderValue(contentType)
        content.Add(image, "imageFile", "upload")
        Return client.PostAsync(path, content).Result
    End Function

    ''' <summary>
    ''' The anti-forgery token of the form at path.
    ''' </summary>
    Public Function Token(ByVal path As String) As String
        Return Regex.Match(Text(path), "name=""__RequestVerificationToken"" type=""hidden"" value=""([^""]+)""").Groups(1).Value
    End Function

    Public Function Post(ByVal path As String, ByVal ParamArray fields As String()) As HttpResponseMessage
        Dim pairs = Enumerable.Range(0, fields.Length \ 2).Select(Function(i) New KeyValuePair(Of String, String)(fields(2 * i), fields(2 * i + 1)))
        Return client.PostAsync(path, New FormUrlEncodedContent(pairs)).Result
    End Function

    Public Function SignIn(Optional ByVal password As String = "privelix", Optional ByVal returnUrl As String = "/") As HttpResponseMessage
        Return Submit("/account/login?ReturnUrl=" & Uri.EscapeDataString(returnUrl), "userName", "admin", "password", password)
    End Function

    ''' <summary>
    ''' Where a redirect leads, as a path and query on this site.
    ''' </summary>
    Public Function Target(ByVal response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.Redirect, response.StatusCode)
        Return New Uri(client.BaseAddress, response.Headers.Location).PathAndQuery
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Dispose()
    End Sub
End Class
