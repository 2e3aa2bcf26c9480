' Stand-in for every web site that LotteryScraper reads. It listens on 127.0.0.1 (port 18765, or the
' second argument) and answers two ways: as the HTTP proxy for the hosts the code names (the request
' line then carries the whole URL), and directly for the line pages of My.Settings.线路页地址.
' Draws are made from the clock and the issue by a seeded generator. The first argument is the
' version that the update check is told. HTTPS (CONNECT) is not served, nor www.time.pw: 返回时间xc's case 2
' reads hour, minute and second from the month's field, so that site gets the 404 and is skipped.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Sites
    Private Version As String

    Sub Main(args As String())
        Version = If(args.Length > 0, args(0), "1.0")
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 18765))
        listener.Start()
        Console.WriteLine("stand-in sites on " & listener.LocalEndpoint.ToString())
        Do
            ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.AcceptTcpClient())
        Loop
    End Sub

    Private Sub Serve(state As Object)
        Using client As TcpClient = CType(state, TcpClient), stream As NetworkStream = client.GetStream()
            Try
                Dim lines As String() = ReadHead(stream).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                If lines.Length = 0 Then Return
                Dim request As String() = lines(0).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line In lines.Skip(1)
                    headers(line.Split(":"c)(0).Trim()) = line.Substring(line.IndexOf(":"c) + 1).Trim()
                Next
                Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
                Dim read As Integer = 0
                While read < body.Length
                    read += stream.Read(body, read, body.Length - read)
                End While
                Dim target As String = If(request(1).StartsWith("http://"), request(1), "http://" & headers("Host") & request(1))
                Dim extra As String = ""
                Dim page As String = Answer(request(0), New Uri(target), Encoding.UTF8.GetString(body), extra)
                Dim content As Byte() = Encoding.UTF8.GetBytes(If(page, "no such page"))
                Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & If(page Is Nothing, "404 Not Found", "200 OK") & vbCrLf &
                    "Content-Type: text/html; charset=utf-8" & vbCrLf & "Content-Length: " & content.Length & vbCrLf &
                    "Connection: close" & vbCrLf & extra & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(content, 0, content.Length)
            Catch ex As Exception
                Console.Error.WriteLine("stand-in sites: " & ex.Message)
            End Try
        End Using
    End Sub

    Private Function ReadHead(stream As Stream) As String
        Dim head As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Exit Do
            head.Append(ChrW(b))
        Loop Until head.Length >= 4 AndAlso head.ToString(head.Length - 4, 4) = vbCrLf & vbCrLf
        Return head.ToString()
    End Function

    ''' <summary>The page at uri, or Nothing where no site of the code has one.</summary>
    Private Function Answer(method As String, uri As Uri, body As String, ByRef extra As String) As String
        Dim now As Date = Date.Now
        Dim part As String() = uri.AbsolutePath.Split("/"c)
        If (uri.Host = "127.0.0.1" OrElse uri.Host = "localhost") AndAlso part.Length = 5 AndAlso part(1) = "line" Then
            Return LinePage(CInt(part(2)), Uri.UnescapeDataString(part(3)), CInt(part(4)))
        End If
        Select Case uri.Host & uri.AbsolutePath
            Case "www.hao123.com/cp/cqssc/kaijiang/" : Return TabPage("CQSSC", FrequentIssues(now), 5, 0, 9)
            Case "www.caipig.com/3d/bj3dad/" : Return TabPage("BJ3D", DailyIssues(now), 3, 0, 9)
            Case "www.caipig.com/p3/p3ad/" : Return TabPage("PL3", DailyIssues(now), 3, 0, 9)
            Case "www.caipig.com/3d/cqsxd3/" : Return TabPage("CQ3D", DailyIssues(now), 3, 0, 9)
            Case "www.caipig.com/pk101/pk10ad/" : Return TabPage("PK10", DailyIssues(now), 10, 1, 10)
            Case "www.caipig.com/ssq/ssqad/" : Return TabPage("SSQ", DailyIssues(now), 7, 1, 33)
            Case "kaijiang.500wan.com/static/info/kaijiang/xml/cqssc/2147483647", "daquan.trade.500wan.com/data/qihao/cqssc/"
                Return RecordPage("cqssc", FrequentIssues(now), 5)
            Case "kaijiang.500wan.com/static/info/kaijiang/xml/pks/2147483647" : Return RecordPage("pks", DailyIssues(now), 5)
            Case "kaijiang.500wan.com/static/info/kaijiang/xml/3d/2147483647", "daquan.trade.500wan.com/data/qihao/3d/"
                Return RecordPage("3d", DailyIssues(now), 3)
            Case "daquan.trade.500wan.com/data/qihao/pl3/" : Return RecordPage("pl3", DailyIssues(now), 3)
            Case "app.cp.360.cn/ssc/info_t20.html", "kaijiang.zhcw.com/zhcw/html/ssc/list_1.html"
                If method = "GET" Then extra = "Set-Cookie: tdata=" & Format(now, "HHmmss") & "; path=/" & vbCrLf
                Return TencentPage(now, If(method = "POST", CInt(body.Split("/"c)(0).Replace("lotteryDraw_", "")), 1))
            Case "www.time.ac.cn/timeform.ashx", "time.cloud-time.org/"
                Return "<script>var NowDate = new Date(""" & Format(now, "yyyy,M,d,H,m,s") & """);</script>"
            Case "ws.mmxc.com/time/index.php" : Return CLng(Fix((now - #1/1/1970#).TotalSeconds)).ToString()
            Case "www.ntsc.ac.cn/" : Return Format(now, "yyyy-MM-dd HH:mm:ss")
            Case "www.mirror-a.example/yy/yyxy.php" : Return Version
        End Select
        Return Nothing
    End Function

    ''' <summary>count numbers from low to high, the same for the same game and issue.</summary>
    Private Function Draw(game As String, issue As String, count As Integer, low As Integer, high As Integer) As Integer()
        Dim seed As Long = 17
        For Each c As Char In game & issue
            seed = (seed * 31 + AscW(c)) Mod 2147483647
        Next
        Dim random As New Random(CInt(seed))
        Return Enumerable.Range(0, count).Select(Function(i) random.Next(low, high + 1)).ToArray()
    End Function

    ''' <summary>Frequent draws: one every 20 minutes from midnight, issue yyyyMMdd-NNN, up to now.</summary>
    Private Function FrequentIssues(days As IEnumerable(Of Date), now As Date) As String()
        Return days.SelectMany(Function(d) Enumerable.Range(0, 72).Select(Function(n) d.Date.AddMinutes(20 * n))).
            Where(Function(t) t <= now).Select(Function(t) Format(t, "yyyyMMdd-") & Format(t.Hour * 3 + t.Minute \ 20 + 1, "000")).ToArray()
    End Function

    ''' <summary>The newest 30 frequent draws.</summary>
    Private Function FrequentIssues(now As Date) As String()
        Dim issues As String() = FrequentIssues({now.AddDays(-1), now}, now)
        Return issues.Skip(issues.Length - 30).ToArray()
    End Function

    ''' <summary>Daily draws of the last 30 days, issue yyyyDDD.</summary>
    Private Function DailyIssues(now As Date) As String()
        Return Enumerable.Range(0, 30).Select(Function(n) now.AddDays(n - 29)).Select(Function(d) d.Year & Format(d.DayOfYear, "000")).ToArray()
    End Function

    ''' <summary>Page of a line: rows "issue TAB numbers", oldest first. Line 2 is slow: it answers after 2 s.</summary>
    Private Function LinePage(line As Integer, game As String, page As Integer) As String
        Dim now As Date = Date.Now
        Dim issues As String()
        Select Case line
            Case 8 ' page N: the last N days
                issues = FrequentIssues(Enumerable.Range(1 - page, page).Select(Function(n) now.AddDays(n)), now)
            Case 1, 9, 31, 32 ' page 1: the newest draws
                issues = FrequentIssues(now)
            Case 26, 34, 35 ' all the draws kept, on one page
                issues = FrequentIssues({now.AddDays(-2), now.AddDays(-1), now}, now)
            Case Else ' page i: the day i - 1 days back
                issues = FrequentIssues({now.AddDays(1 - page)}, now)
        End Select
        If line = 2 Then Thread.Sleep(2000)
        Return String.Concat(issues.Select(Function(i) i & vbTab & Join(Draw(game, i, 5, 0, 9).Select(Function(n) n.ToString()).ToArray(), ",") & vbCrLf))
    End Function

    ''' <summary>
    ''' Low-frequency route 0: a header line, then "issue TAB date TAB number TAB ...". The 16th draw
    ''' was not held: its line has no numbers.
    ''' </summary>
    Private Function TabPage(game As String, issues As String(), count As Integer, low As Integer, high As Integer) As String
        Return "期号" & vbTab & "开奖日期" & vbTab & "开奖号码" & vbCrLf & String.Concat(issues.Select(Function(i, row) i & vbTab & Format(Date.Today, "yyyy-MM-dd") &
            If(row = 15, "", vbTab & Join(Draw(game, i, count, low, high).Select(Function(n) n.ToString()).ToArray(), vbTab)) & vbCrLf))
    End Function

    ''' <summary>Low-frequency routes 1 and 2: records "row expect" issue TAB digits.</summary>
    Private Function RecordPage(game As String, issues As String(), count As Integer) As String
        Return "<xml>" & vbLf & String.Concat(issues.Select(Function(i) "row expect" & i & vbTab & String.Concat(Draw(game, i, count, 0, 9)) & vbLf))
    End Function

    ''' <summary>
    ''' Online counts, one row a minute, newest first, 20 rows a page; the row 35 minutes back lacks
    ''' its last three columns. Past the last row only the header and footer lines remain.
    ''' </summary>
    Private Function TencentPage(now As Date, page As Integer) As String
        Dim newest As Date = now.Date.AddMinutes(Math.Floor((now - now.Date).TotalMinutes))
        Dim total As Integer = CInt((newest - now.Date.AddDays(-1)).TotalMinutes)
        Dim rows As New StringBuilder
        For r As Integer = (page - 1) * 20 To Math.Min(page * 20, total) - 1
            Dim t As Date = newest.AddMinutes(-r)
            Dim count As Integer = Draw("tencent", Format(t, "yyyyMMddHHmm"), 1, 100000000, 999999999)(0)
            rows.Append("<tr><td>" & r + 1 & "</td><td>" & Format(t, "yyyy-MM-dd HH:mm:ss") & "</td><td>QQ</td><td>" & count &
                If(r = 35, "", "</td><td>0</td><td>和值 " & count.ToString().Sum(Function(c) Val(c)) & "</td><td>-") & "</td></tr>" & vbCrLf)
        Next
        Return "<p>共" & total & "条记录</p><table><tbody id=""tdata"">" & vbCrLf & "<tr><th>序号</th><th>时间</th><th>在线</th></tr>" & vbCrLf &
            rows.ToString() & "<tr><td>第" & page & "页</td></tr>" & vbCrLf & "</tbody></table>"
    End Function
End Module
