Imports System.Text
Imports Microsoft.Win32
Partial Public Class LotteryScraper
    Public 线路 As Integer
    '多线提速
    Dim Urls() As String
    ''' <summary>
    ''' One slot per entry of Urls, written by the fetch thread of that index. A value of 1970-01-01
    ''' 00:00:00 in a slot means no time yet or a failed fetch.
    ''' </summary>
    Private ResultTimes() As Date

    Sub 返回时间xc(ByVal 线路 As Object)
        Dim 临时返回 As Date
        ' The start argument is both the index into Urls and the parsing case, so the order of
        ' Urls must match the Case numbers below.
        Dim 序号 As Integer = CInt(线路)
        Dim s = New 返回网页源码
        Try
            ' Each thread reads its own page.
            Dim PageContent As String = ""
            Select Case 序号
                Case 0
                    PageContent = FetchPageByGet(New Uri(Urls(序号)), GetCookieString(Urls(序号)), New Uri(Urls(序号)))
                    ' The reply's text after the first space and before "}" is taken as seconds
                    ' since 1970, then shifted by 8 hours. For example, "60" gives 08:01:00 on
                    ' 1970-01-01.
                    PageContent = Split(Split(PageContent, " ")(1), "}")(0)
                    临时返回 = DateTime.Parse("1970-01-01 00:00:00")
                    临时返回 = 临时返回.AddSeconds(PageContent)
                    临时返回 = 临时返回.AddHours(8)
                Case 1
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    PageContent = Split(PageContent, "NowDate = new Date(")(1)
                    PageContent = Split(PageContent, ");")(0)
                    ' The quoted "y,M,d,H,m,s" inside new Date(...) is rebuilt as "y-M-d H:m:s" so
                    ' DateTime.Parse can read it.
                    Dim x() As String = {Split(Split(PageContent, """")(1), ",")(0), "-", Split(Split(PageContent, """")(1), ",")(1), "-", Split(Split(PageContent, """")(1), ",")(2), " ", Split(Split(PageContent, """")(1), ",")(3), ":", Split(Split(PageContent, """")(1), ",")(4), ":", Split(Split(PageContent, """")(1), ",")(5)}
                    临时返回 = DateTime.Parse(String.Concat(x))
                Case 2
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    PageContent = Split(Split(PageContent, "var initialTime = new Date(")(1), ");")(0)
                    Dim x() As String = {Split(Split(PageContent, ")")(0), "和").Last(), "-", Split(Split(PageContent, ",")(0), ")")(1), "-", Split(Split(PageContent, "和")(0), ",")(1), " ", Split(Split(PageContent, ")")(1), ",")(0), ":", Split(Split(PageContent, ")")(1), ",")(0), ":", Split(Split(PageContent, ")")(1), ",")(0)}
                    临时返回 = DateTime.Parse(String.Concat(x))
                Case 3
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    PageContent = Split(PageContent, """timestamp"": """)(1)
                    PageContent = Split(PageContent, """")(0)
                    临时返回 = DateTime.Parse("1970-01-01 00:00:00")
                    临时返回 = 临时返回.AddSeconds(PageContent)
                    临时返回 = 临时返回.AddHours(8)
                Case 4
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    PageContent = Split(PageContent, "NowDate = new Date(")(1)
                    PageContent = Split(PageContent, ");")(0)
                    Dim x() As String = {Split(Split(PageContent, """")(1), ",")(0), "-", Split(Split(PageContent, """")(1), ",")(1), "-", Split(Split(PageContent, """")(1), ",")(2), " ", Split(Split(PageContent, """")(1), ",")(3), ":", Split(Split(PageContent, """")(1), ",")(4), ":", Split(Split(PageContent, """")(1), ",")(5)}
                    临时返回 = DateTime.Parse(String.Concat(x))
                Case 5
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    临时返回 = DateTime.Parse("1970-1-1  0:0:0").AddSeconds(CInt(PageContent))
                Case 6
                    PageContent = s.DownloadString(Urls(序号), Encoding.UTF8)
                    临时返回 = DateTime.Parse(PageContent)
            End Select
        Catch ex As Exception
            临时返回 = DateTime.Parse("1970-01-01 00:00:00")
        End Try
        ' Any exception above leaves the 1970 value, so the waiting loop in 返回时间 treats a failed
        ' site the same as one that has not answered yet.
        ResultTimes(线路) = 临时返回
    End Sub

    Function 返回时间(ByVal 校准 As Boolean) As Date
        ' The position of each URL picks its parsing case in 返回时间xc.
        Urls = {"http://www.timeapi.org/utc/now?format=yyyy-MM-dd%20HH:mm:ss.fff", "http://www.time.ac.cn/timeform.ashx", "http://www.time.pw/", "https://www.365rili.com/time/", "http://time.cloud-time.org/", "http://ws.mmxc.com/time/index.php?m=time", "http://www.ntsc.ac.cn/"}
        Dim t As Date = DateTime.Parse("1970-01-01 00:00:00")

        '多线提速
        ReDim ResultTimes(Urls.Length - 1)
        ' The slots are reset before any thread starts, so the waiting loop cannot pick up a time
        ' left from an earlier call.
        For i = 0 To ResultTimes.Length - 1
            ResultTimes(i) = DateTime.Parse("1970-01-01 00:00:00")
        Next
        Dim threads = New List(Of System.Threading.Thread)()
        For i = 0 To Urls.Length - 1
            threads.Add(New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf 返回时间xc)))
        Next
        For i As Integer = 0 To threads.Count - 1
            ' Each thread gets its index as the Object argument of 返回时间xc.
            threads(i).Start(i)
        Next
        Dim sw As Stopwatch = New Stopwatch()
        sw.Restart()
        ' 10 秒超时运行
        While sw.ElapsedMilliseconds < 10000
            For i As Integer = 0 To threads.Count - 1
                If ResultTimes(i) = DateTime.Parse("1970-01-01 00:00:00") Then
                    ' DoEvents keeps the form responsive while this busy-waits on the calling
                    ' thread.
                    System.Windows.Forms.Application.DoEvents()
                Else
                    t = ResultTimes(i)
                    Exit While
                End If
            Next
        End While
        sw.Stop()

        For i As Integer = 0 To threads.Count - 1
            ' This stops any thread still fetching once a result has arrived or the timeout has
            ' passed.
            threads(i).Abort()
        Next

        If 校准 = True Then
            If t <> DateTime.Parse("1970-01-01 00:00:00") Then
                ' Nothing compares as 0 here, so a time of exactly 00:00:00 is not applied. Any
                ' other time sets the system date and time to t.
                If t.Hour <> Nothing OrElse t.Minute <> Nothing OrElse t.Second <> Nothing Then
                    Today = t.Date : TimeOfDay = t
                End If
            End If
        End If
        ' Callers get 1970-01-01 00:00:00 when no site answered in time.
        Return t
    End Function

End Class
