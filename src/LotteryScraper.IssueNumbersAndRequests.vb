' Computes neighbouring issue-number strings and fetches web pages by GET or POST for the rest of
' the class. 求下期期号 and 求上期期号 step one issue forward or back. They pick a format by whether 彩票名称 is
' in 全部彩票名称 and by its 高频属性 flag, and the N-step functions repeat them. Each fetch stores its
' arguments in get参数 or post参数, then starts a background thread that builds and sends the request.
' It then polls _responseText, which the asynchronous response handler fills, while pumping UI
' messages. Cookies move between requests through _cookieHeader, which a GET response refreshes
' and every later GET or POST sends.
Option Strict Off
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Partial Public Class LotteryScraper
    ''' <summary>
    ''' Issues per period for names not found in 全部彩票名称; 求下期期号 compares the counter after the dash
    ''' against it.
    ''' </summary>
    Public 未知彩票一天或一年期数 As Integer
    ''' <summary>
    ''' Cookie header sent with every GET and POST; it starts empty and is replaced from the
    ''' request's cookie container after each successful GET.
    ''' </summary>
    Private _cookieHeader As String = ""
    ''' <summary>
    ''' Body of the latest response, written by the response callbacks on a thread-pool thread; the
    ''' fetch loops treat "" as not yet arrived, so an empty body looks the same as a timeout.
    ''' </summary>
    Dim _responseText As String
    ' The GET request whose answer FetchPageByGet is waiting for; a late answer to an earlier one is dropped.
    Private _getRequest As HttpWebRequest
    ''' <summary>
    ''' Carries FetchPageByGet's arguments to SendGetRequest through the field get参数, because the
    ''' thread entry point takes no parameters.
    ''' </summary>
    Private Structure GetRequestParameters
        Dim RefPageUri As Uri
        Dim Cookies As String
        Dim GetPageUri As Uri
    End Structure
    Private Structure PostRequestParameters
        Dim RefPageUri As Uri
        Dim Cookies As String
        Dim PostPageUri As Uri
        Dim PostMsg As String
        Dim Proxy As String
    End Structure
    Private get参数 As GetRequestParameters
    Private post参数 As PostRequestParameters
    Public 编码 As Encoding

    ''' <summary>
    ''' The result keeps the input's layout, and the counter rolls over once it would pass the
    ''' per-period count from 一天或年期数 or 未知彩票一天或一年期数.
    ''' </summary>
    Public Function 求下期期号(ByVal 最新期号 As String) As String
        Dim 目标期号 As String
        If Array.IndexOf(全部彩票名称, 彩票名称) >= 0 Then
            If 高频属性(Array.IndexOf(全部彩票名称, 彩票名称)) = False Then
                ' Fixed layout of four leading digits and a three-digit counter: with 150 issues
                ' per period, "0005149" gives "0005150" and "0005150" gives "0006001".
                Dim a() As String = {最新期号.Substring(0, 4), 最新期号.Substring(4, 3)}
                If CLng(a(1)) + 1 <= 一天或年期数(Array.IndexOf(全部彩票名称, 彩票名称)) Then
                    目标期号 = a(0) & Format(CLng(a(1)) + 1, "000")
                Else
                    目标期号 = Format(CLng(a(0)) + 1, "0000") & "001"
                End If
            Else
                If 最新期号.Contains("-") Then
                    Dim a() As String = 最新期号.Split("-")
                    If CLng(a(1)) + 1 <= 一天或年期数(Array.IndexOf(全部彩票名称, 彩票名称)) Then
                        目标期号 = a(0) & "-" & Format(CLng(a(1)) + 1, StrDup(a(1).Length, "0"))
                    Else
                        ' Rollover: the eight-digit day part is formatted as 0000-00-00 so
                        ' Date.Parse can read it, then moved on one day. The counter restarts at 1
                        ' with its width kept, so a counter of "120" with 120 per day becomes
                        ' "001".
                        Dim day As Date = Date.Parse(Format(CLng(a(0)), "0000-00-00"))
                        目标期号 = Format(day.AddDays(+1), "yyyyMMdd") & "-" & StrDup(a(1).Length - 1, "0") & "1"
                    End If
                Else
                    目标期号 = Format(CLng(最新期号) + 1, StrDup(最新期号.Length, "0"))
                End If

            End If
        Else
            If 最新期号.Contains("-") = False Then
                Dim a As Integer = 最新期号.Length
                Return Format(CLng(最新期号) + 1, StrDup(a, "0"))
            End If
            Dim b() As String = 最新期号.Split("-")
            If CLng(b(1)) + 1 <= 未知彩票一天或一年期数 Then
                目标期号 = b(0) & "-" & Format(CLng(b(1)) + 1, StrDup(b(1).Length, "0"))
            Else
                Dim day As Date = Date.Parse(Format(CLng(b(0)), "0000-00-00"))
                目标期号 = Right(Format(day.AddDays(+1), "yyyyMMdd"), b(0).Length) & "-" & StrDup(b(1).Length - 1, "0") & "1"
            End If
        End If
        Return 目标期号
    End Function
    ''' <summary>
    ''' Applies 求下期期号 N times. Zero returns the input unchanged, and any other N takes at least one
    ''' step, so a negative N acts like 1.
    ''' </summary>
    Public Function 求下N期号(ByVal 最新期号 As String, ByVal N As Integer) As String
        Dim new期号 As String
        If N = 0 Then Return 最新期号 Else new期号 = 求下期期号(最新期号)
        For i As Integer = 2 To N
            new期号 = 求下期期号(new期号)
        Next
        Return new期号
    End Function
    ''' <summary>
    ''' Backward counterpart of 求下N期号 with the same handling of zero and negative N.
    ''' </summary>
    Public Function 求上N期号(ByVal 最新期号 As String, ByVal N As Integer) As String
        Dim old期号 As String
        If N = 0 Then Return 最新期号 Else old期号 = 求上期期号(最新期号)
        For i As Integer = 2 To N
            old期号 = 求上期期号(old期号)
        Next
        Return old期号
    End Function
    Public Function 求上期期号(ByVal 最新期号 As String) As String
        Dim old期号 As String
        If Array.IndexOf(全部彩票名称, 彩票名称) >= 0 Then
            If 高频属性(Array.IndexOf(全部彩票名称, 彩票名称)) = False Then
                Dim a() As String = {最新期号.Substring(0, 4), 最新期号.Substring(4, 3)}
                If CInt(a(1)) - 1 > 0 Then
                    old期号 = a(0) & Format(CInt(a(1)) - 1, "000")
                Else
                    ' Example with 150 per period: "0006001" gives "0005150". The count is
                    ' appended without padding, so only a three-digit count keeps the layout.
                    old期号 = Format(CInt(a(0)) - 1, "0000") & 一天或年期数(Array.IndexOf(全部彩票名称, 彩票名称))
                End If
            Else
                If 最新期号.Contains("-") Then
                    Dim a() As String = 最新期号.Split("-")
                    ' Either way this test goes, the counter drops by one and is padded to three
                    ' digits whatever its original width. At 001 the day moves back one and the
                    ' counter becomes the per-day count.
                    If 数字型属性(Array.IndexOf(全部彩票名称, 彩票名称)) = True Then
                        If CInt(a(1)) - 1 > 0 Then
                            old期号 = a(0) & "-" & Format(CInt(a(1)) - 1, "000")
                        Else
                            Dim day As Date = Date.Parse(Format(CInt(a(0)), "0000-00-00"))
                            old期号 = Format(day.AddDays(-1), "yyyyMMdd") & "-" & Format(一天或年期数(Array.IndexOf(全部彩票名称, 彩票名称)), "000")
                        End If
                    Else
                        If CInt(a(1)) - 1 > 0 Then
                            old期号 = a(0) & "-" & Format(CInt(a(1)) - 1, "000")
                        Else
                            Dim day As Date = Date.Parse(Format(CInt(a(0)), "0000-00-00"))
                            old期号 = Format(day.AddDays(-1), "yyyyMMdd") & "-" & Format(一天或年期数(Array.IndexOf(全部彩票名称, 彩票名称)), "000")
                        End If
                    End If
                Else
                    old期号 = Format(CInt(最新期号) - 1, StrDup(最新期号.Length, "0"))
                End If

            End If
        Else
            ' Names outside 全部彩票名称 get "" here, whereas 求下期期号 steps them forward using
            ' 未知彩票一天或一年期数.
            Return ""
        End If
        Return old期号
    End Function

    ''' <summary>
    ''' Keeps each character that IsNumeric accepts, in order; "ab12-3" gives "123".
    ''' </summary>
    Private Function ExtractDigits(ByVal o As String) As String
        Dim newstring As New StringBuilder
        For i As Integer = 0 To o.Length - 1
            If IsNumeric(o.Chars(i)) Then newstring.Append(o.Chars(i))
        Next
        Return newstring.ToString
    End Function
    Private Function FilterNumericItems(ByVal o() As String) As String()
        Dim newlist As New List(Of String)
        For i As Integer = 0 To o.Length - 1
            If IsNumeric(o(i)) Then newlist.Add(o(i))
        Next
        Return newlist.ToArray
    End Function
    Private Function FilterNumericOrDateItems(ByVal o() As String) As String()
        Dim newlist As New List(Of String)
        For i As Integer = 0 To o.Length - 1
            If IsNumeric(o(i)) OrElse IsDate(o(i)) Then newlist.Add(o(i))
        Next
        Return newlist.ToArray
    End Function
    ''' <summary>
    ''' Keeps items whose first and last characters are numeric, so "12:30" passes and "12a" does
    ''' not. Every item must be non-empty because Chars(0) is read.
    ''' </summary>
    Private Function FilterNumericBoundedItems(ByVal o() As String) As String()
        Dim newlist As New List(Of String)
        For i As Integer = 0 To o.Length - 1
            If IsNumeric(o(i).Chars(0)) AndAlso IsNumeric(o(i).Last) Then newlist.Add(o(i))
        Next
        Return newlist.ToArray
    End Function
#Region "收号操作"
    ''' <summary>
    ''' Requests url and returns the cookies the site set for it, as a Cookie header.
    ''' </summary>
    Private Function GetCookieString(ByVal url As String) As String
        ' A fresh container collects only the cookies this one response sets; the response is
        ' closed at once and its body is never read.
        Dim web As HttpWebRequest = HttpWebRequest.Create(url)
        web.CookieContainer = New CookieContainer
        web.GetResponse().Close()
        Return web.CookieContainer.GetCookieHeader(New Uri(url))
    End Function
    Private Function 返回网页源码2(ByVal url As String) As String
        ' Delegates the download to 返回网页源码 with the current 编码.
        Return New 返回网页源码().DownloadString(url, 编码)
    End Function
    ''' <summary>
    ''' Blocks the caller for up to 20 seconds while keeping the UI responsive. It returns the page
    ''' text, or "" on failure, timeout or stopxc. The Cookies argument is stored in get参数, but the
    ''' request itself sends _cookieHeader.
    ''' </summary>
    Friend Function FetchPageByGet(ByVal RefPageUri As Uri, ByRef Cookies As String, ByVal GetPageUri As Uri) As String
        get参数.RefPageUri = RefPageUri
        get参数.Cookies = Cookies
        get参数.GetPageUri = GetPageUri
        ' Raises the per-host connection limit for the whole process, not just this request.
        ServicePointManager.DefaultConnectionLimit = 10000
        ' Cleared before the new request exists, so a callback still pending from an earlier call
        ' cannot match while this one is being set up.
        _getRequest = Nothing
        _responseText = ""
        Dim sendThread As New Threading.Thread(AddressOf SendGetRequest)
        Dim w As New Stopwatch
        sendThread.IsBackground = True
        sendThread.Start()
        w.Restart()
        ' DoEvents lets the form process messages while the callback thread fills _responseText.
        While _responseText = "" And w.ElapsedMilliseconds < 20000
            Application.DoEvents()
            If stopxc Then Exit While
        End While
        w.Stop()
        sendThread.Abort()
        Return _responseText

    End Function
    Private Sub SendGetRequest()
        GC.Collect()
        Dim web As HttpWebRequest = HttpWebRequest.Create(get参数.GetPageUri)
        Try
            web.Method = "GET"
            web.Timeout = 20000
            web.ReadWriteTimeout = web.Timeout

            web.Referer = get参数.RefPageUri.AbsoluteUri
            web.UserAgent = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.31 (KHTML, like Gecko) Chrome/26.0.1410.65 Safari/537.31"
            web.KeepAlive = True
            web.Proxy = Nothing
            web.Accept = "text/html, application/xhtml+xml, image/jxr, */*"
            web.Headers.Set("Accept-Language", "zh-CN")

            web.CookieContainer = New CookieContainer
            ' Replays the header saved from the last GET response; SetCookies parses that
            ' comma-separated header form.
            web.CookieContainer.SetCookies(get参数.GetPageUri, _cookieHeader)

            ' Must be set before BeginGetResponse so the identity check in HandleGetResponse
            ' accepts this request's callback.
            _getRequest = web
            web.BeginGetResponse(AddressOf HandleGetResponse, web)
        Catch ex As Exception
            ' After a setup failure nothing ever fills _responseText, so the caller waits out its
            ' full timeout.
            web.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Same polling scheme as FetchPageByGet, but with a 10-second limit and no stopxc check.
    ''' </summary>
    Private Function FetchPageByPost(ByVal RefPageUri As Uri, ByRef Cookies As String, ByVal PostPageUri As Uri, ByVal PostMsg As String, ByVal Proxy As String) As String
        post参数.RefPageUri = RefPageUri
        post参数.Cookies = Cookies
        post参数.PostPageUri = PostPageUri
        post参数.PostMsg = PostMsg
        post参数.Proxy = Proxy
        ServicePointManager.DefaultConnectionLimit = 10000
        _responseText = ""
        Dim sendThread As New Threading.Thread(AddressOf SendPostRequest)
        Dim w As New Stopwatch
        sendThread.IsBackground = True
        sendThread.Start()
        w.Restart()
        While _responseText = "" And w.ElapsedMilliseconds < 10000
            Application.DoEvents()
        End While
        w.Stop()
        sendThread.Abort()
        Return _responseText
    End Function
    Private Sub SendPostRequest()
        GC.Collect()
        Dim web As Net.HttpWebRequest = HttpWebRequest.Create(post参数.PostPageUri)
        Try
            web.Method = "POST"
            web.Accept = "text/html, application/xhtml+xml, image/jxr, */*"
            web.Headers("Accept-Language") = "zh-CN"
            web.Timeout = 20000
            web.ReadWriteTimeout = web.Timeout
            web.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
            web.Referer = post参数.RefPageUri.AbsoluteUri
            web.ContentType = "application/x-www-form-urlencoded"
            web.UserAgent = "Mozilla/5.0 (Windows NT 6.1; WOW64; Trident/7.0; rv:11.0) like Gecko"
            web.KeepAlive = True
            web.Proxy = Nothing
            web.CookieContainer = New CookieContainer
            web.CookieContainer.SetCookies(post参数.PostPageUri, _cookieHeader)

            ' Proxy stays Nothing, bypassing any system proxy, unless a non-empty proxy address is
            ' given.
            If post参数.Proxy IsNot Nothing AndAlso post参数.Proxy <> "" Then web.Proxy = New WebProxy(post参数.Proxy)
            ' The body is always UTF-8, while 编码 only decodes responses. ContentLength must be set
            ' before GetRequestStream is called.
            Dim PostData As Byte() = Encoding.UTF8.GetBytes(post参数.PostMsg)
            web.ContentLength = PostData.Length

            Dim WriteIt As IO.Stream = web.GetRequestStream
            WriteIt.Write(PostData, 0, PostData.Length)
            WriteIt.Close()
            web.BeginGetResponse(AddressOf HandlePostResponse, web)
        Catch ex As Exception
            web.Abort()
        End Try
    End Sub
    Private Sub HandleGetResponse(ByVal ar As IAsyncResult)
        Dim httpRequest As HttpWebRequest = TryCast(ar.AsyncState, HttpWebRequest)
        If httpRequest IsNot _getRequest Then httpRequest.Abort() : Return
        Dim httpResponse As HttpWebResponse
        Try
            ' EndGetResponse throws on connection failures and, as a WebException, on error status
            ' codes; both leave _responseText empty.
            httpResponse = TryCast(httpRequest.EndGetResponse(ar), HttpWebResponse)
        Catch ex As Exception
            _responseText = ""
            httpRequest.Abort()
            Return
        End Try
        Dim reader As New IO.StreamReader(httpResponse.GetResponseStream, 编码)
        Try
            If ar Is Nothing Then Return
            _responseText = reader.ReadToEnd()
            ' The container now holds the cookies that were sent plus any this response set, so
            ' the next GET or POST carries the updated set.
            _cookieHeader = httpRequest.CookieContainer.GetCookieHeader(get参数.GetPageUri)
            _cookieHeader = _cookieHeader.Replace(",", ",")
            httpRequest.Abort()
            httpResponse.Close()
            reader.Close()

        Catch ex As Exception
            httpRequest.Abort()
            httpResponse.Close()
            reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors HandleGetResponse without the current-request check and without updating
    ''' _cookieHeader, so POST responses never change the stored cookies.
    ''' </summary>
    Private Sub HandlePostResponse(ByVal ar As IAsyncResult)
        Dim httpRequest As HttpWebRequest = TryCast(ar.AsyncState, HttpWebRequest)
        Dim httpResponse As HttpWebResponse
        Try
            httpResponse = TryCast(httpRequest.EndGetResponse(ar), HttpWebResponse)
        Catch ex As Exception
            _responseText = ""
            httpRequest.Abort()
            Return
        End Try
        Dim reader As New IO.StreamReader(httpResponse.GetResponseStream, 编码)
        Try
            If ar Is Nothing Then Return
            _responseText = reader.ReadToEnd()
            httpRequest.Abort()
            httpResponse.Close()
            reader.Close()

        Catch ex As Exception
            httpRequest.Abort()
            httpResponse.Close()
            reader.Close()
        End Try
    End Sub

#End Region

End Class
