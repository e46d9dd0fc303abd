Imports System.Configuration
Imports System.Net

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

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Dispose()
    End Sub
End Class
