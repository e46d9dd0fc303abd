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
        Dim token = Regex.Match(Text(path), "name=""__RequestVerificationToken"" type=""hidden"" value=""([^""]+)""").Groups(1).Value
        Return Post(path, {"__RequestVerificationToken", token}.Concat(fields).ToArray)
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
