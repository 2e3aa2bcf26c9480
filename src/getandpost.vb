Imports System.IO
Imports System.Net
Imports System.Text
''' <summary>
''' A small HTTP client: each call builds a new Request from the fields below, sends the given
''' cookies as the Cookie header and returns the page as text. A failure throws.
''' </summary>
Public Class getandpost
    Public cookies As String
    Public useragent As String
    Public KeepAlive As Boolean
    Public AllowAutoRedirect As Boolean
    Public Request As HttpWebRequest

    Public Function GetHtml(RefPageUri As Uri, Cookies As String, GetPageUri As Uri) As String
        Prepare(RefPageUri, Cookies, GetPageUri)
        Return ReadResponse()
    End Function

    Public Function GetPage(RefPageUri As Uri, Cookies As String, GetPageUri As Uri) As String
        Return GetHtml(RefPageUri, Cookies, GetPageUri)
    End Function

    ''' <summary>
    ''' Sends PostMsg as a form-urlencoded UTF-8 body; a non-empty Proxy is used for this request.
    ''' </summary>
    Public Function PostHtml(RefPageUri As Uri, Cookies As String, PostPageUri As Uri, PostMsg As String, Proxy As String) As String
        Prepare(RefPageUri, Cookies, PostPageUri)
        Request.Method = "POST"
        Request.ContentType = "application/x-www-form-urlencoded"
        If Not String.IsNullOrEmpty(Proxy) Then Request.Proxy = New WebProxy(Proxy)
        Dim body As Byte() = Encoding.UTF8.GetBytes(PostMsg)
        Request.ContentLength = body.Length
        Using stream As Stream = Request.GetRequestStream()
            stream.Write(body, 0, body.Length)
        End Using
        Return ReadResponse()
    End Function

    Private Sub Prepare(RefPageUri As Uri, Cookies As String, PageUri As Uri)
        Request = CType(WebRequest.Create(PageUri), HttpWebRequest)
        Request.Referer = RefPageUri.AbsoluteUri
        Request.UserAgent = useragent
        Request.KeepAlive = KeepAlive
        Request.AllowAutoRedirect = AllowAutoRedirect
        If Not String.IsNullOrEmpty(Cookies) Then Request.Headers(HttpRequestHeader.Cookie) = Cookies
    End Sub

    Private Function ReadResponse() As String
        Using response As WebResponse = Request.GetResponse(), reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function
End Class
