Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports Updater

''' <summary>The network jobs, run against the stand-in sites that tests/run starts.</summary>
Public Class NetworkTests
    ''' <summary>
    ''' Gives the network jobs a status label to write to and UTF-8 as the page encoding.
    ''' </summary>
    Private Shared Function Scraper(game As String) As LotteryScraper
        Return New LotteryScraper With {.彩票名称 = game, .StatusLabel = New ToolStripStatusLabel, .编码 = Encoding.UTF8}
    End Function

    ''' <summary>What the stand-in serves at url, as lines of tab-separated fields.</summary>
    Private Shared Function Served(url As String) As String()()
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            ' Splits on CRLF or LF and drops empty lines, then splits each line on tabs.
            Return client.DownloadString(url).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(vbTab(0))).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub LowFrequencyRoutesReadEachSitesRows()
        Dim page = Served("http://www.caipig.com/pk101/pk10ad/")
        Dim rows = Scraper("PK10").返回低频彩票数据(0)
        ' Route 0 yields one row fewer than the page has lines with more than two fields.
        Assert.Equal(page.Count(Function(l) l.Length > 2) - 1, rows.Count)
        ' Each row is the issue field plus fields 2 to 8 joined without separators.
        Assert.Equal({page(1)(0), String.Concat(page(1).Skip(2).Take(7))}, rows(0))
        page = Served("http://www.caipig.com/3d/cqsxd3/")
        Assert.Equal(page.Count(Function(l) l.Length > 2) - 1, Scraper("CQ3D").返回低频彩票数据(0).Count)

        ' Route 1 reads this feed. Its first line is skipped, and the row-expect text is removed
        ' from each issue.
        Dim records = Served("http://kaijiang.500wan.com/static/info/kaijiang/xml/cqssc/2147483647").Skip(1).ToArray()
        rows = Scraper("CQSSC").返回低频彩票数据(1)
        Assert.Equal(records.Length, rows.Count)
        Assert.Equal({records.Last()(0).Replace("row expect", ""), records.Last()(1)}, rows.Last())

        records = Served("http://kaijiang.500wan.com/static/info/kaijiang/xml/3d/2147483647").Skip(1).ToArray()
        ' Only the number column is compared for this game.
        Assert.Equal(records.Select(Function(r) r(1)), Scraper("BJ3D").返回低频彩票数据(1).Select(Function(r) r(1)))

        records = Served("http://daquan.trade.500wan.com/data/qihao/3d/").Skip(1).ToArray()
        rows = Scraper("BJ3D").返回低频彩票数据(2)
        Assert.Equal(records.Length, rows.Count)
        ' Route 2 keeps just the first three characters of the page's second field as the number.
        Assert.Equal(records(0)(1).Substring(0, 3), rows(0)(1))
    End Sub

    Private Shared Sub AssertConsecutive(s As LotteryScraper, rows As List(Of String()))
        ' Starts at the second row, so each row is checked against the one before it: the issue
        ' must be the next one, the number five digits, and the third field all digits.
        For i = 1 To rows.Count - 1
            Assert.Equal(s.返回腾讯分分彩下期期号(rows(i - 1)(0)), rows(i)(0))
            Assert.Matches("^\d{5}$", rows(i)(1))
            Assert.Matches("^\d+$", rows(i)(2))
        Next
    End Sub

    <Fact>
    Public Sub TencentDrawsStopAtTheKnownIssueOrTheCount()
        Dim s = Scraper("")
        ' Asks for everything after the issue ten minutes ago. The result may be 10 or 11 rows,
        ' allowing for a minute boundary passing while the test runs.
        Dim known = s.根据时间返回腾讯分分彩期号(Format(Now.AddMinutes(-10), "yyyy-MM-dd HH:mm:00"))
        Dim rows = s.返回腾讯分分彩缺少的数据(known, 0, 0)
        Assert.InRange(rows.Count, 10, 11)
        Assert.Equal(s.返回腾讯分分彩下期期号(known), rows(0)(0))
        AssertConsecutive(s, rows)

        Dim newest = s.根据时间返回腾讯分分彩期号(Format(Now, "yyyy-MM-dd HH:mm:00"))
        ' With no known issue and a count of 30, exactly 30 rows come back. They end at the
        ' current minute's issue or the one after it.
        rows = s.返回腾讯分分彩缺少的数据("", 0, 30)
        Assert.Equal(30, rows.Count)
        Assert.Contains(rows.Last()(0), {newest, s.返回腾讯分分彩下期期号(newest)})
        AssertConsecutive(s, rows)

        ' A count of 40 must raise an exception.
        Assert.ThrowsAny(Of Exception)(Function() s.返回腾讯分分彩缺少的数据("", 0, 40))
    End Sub

    Private Shared Function Issues(rows As IEnumerable(Of String())) As String()
        Return rows.Select(Function(r) r(0)).ToArray()
    End Function

    <Fact>
    Public Sub MissingDrawsFromASinglePageLine()
        Dim game = StringTable.StringPool.GetString(686)
        Dim page = Served("http://127.0.0.1:18765/line/26/" & Uri.EscapeDataString(game) & "/1")
        Dim s = Scraper(game)
        s.线路 = 26
        ' Given the issue six lines from the page's end, the job returns the five lines after it,
        ' in page order.
        Assert.Equal(Issues(page.Skip(page.Length - 5)), Issues(s.获取缺少数据(page(page.Length - 6)(0), 0, False)))
        Assert.Equal(Issues(page.Skip(page.Length - 3)), Issues(s.获取缺少数据("", 3, False)))
        ' The manual download returns the page's last line with all of its fields intact. The line
        ' number is left as set.
        Assert.Equal(page.Last(), s.手动下载数据("", 4, 0).Last())
        Assert.Equal(26, s.线路)
    End Sub

    <Fact>
    Public Sub MissingDrawsFromADayPagedLine()
        Dim game = StringTable.StringPool.GetString(686)
        Dim yesterday = Served("http://127.0.0.1:18765/line/2/" & Uri.EscapeDataString(game) & "/2")
        Dim both = yesterday.Concat(Served("http://127.0.0.1:18765/line/2/" & Uri.EscapeDataString(game) & "/1")).ToArray()
        Dim s = Scraper(game)
        s.线路 = 2
        Dim known = yesterday(yesterday.Length - 3)(0)
        ' The expected rows are those whose issue sorts after the known one as a string.
        Assert.Equal(Issues(both.Where(Function(r) r(0) > known)), Issues(s.获取缺少数据(known, 0, False)))
        Assert.Equal(Issues(both.Skip(both.Length - 4)), Issues(s.手动下载数据("", 4, 0)))
    End Sub

    <Fact>
    Public Sub StoppedDownloadEndsAndItsLatePageIsNotTakenForTheNext()
        Dim s = Scraper(StringTable.StringPool.GetString(470))
        s.线路 = 2
        ' Runs the job on another thread and sets stopxc after 300 ms. The job must end within ten
        ' seconds and return no rows.
        Dim stopped = Threading.Tasks.Task.Run(Function() s.获取缺少数据("20230501-001", 0, False))
        Threading.Thread.Sleep(300)
        s.stopxc = True
        Assert.True(stopped.Wait(10000))
        Assert.Empty(stopped.Result)

        Dim game = StringTable.StringPool.GetString(686)
        s.彩票名称 = game
        s.stopxc = False
        ' After switching game and clearing stopxc, the single newest row must match this game's
        ' own page. This shows a page fetched late for the stopped job is not returned here.
        Dim newest = s.获取缺少数据("", 1, False).Single()
        Assert.Equal(Served("http://127.0.0.1:18765/line/2/" & Uri.EscapeDataString(game) & "/1").Single(Function(r) r(0) = newest(0)), newest)
    End Sub

    <Fact>
    Public Sub FastestLineSearchKeepsTheLineWhenNoneCarriesTheGame()
        Dim s = Scraper(StringTable.StringPool.GetString(686))
        s.线路 = 26
        s.获取最快线路()
        Assert.Equal(26, s.线路)
        Assert.Equal("", s.StatusLabel.Text)

        s.彩票名称 = "福彩网 not in the table"
        s.获取最快线路()
        Assert.Equal(26, s.线路)
        Assert.Equal("搜索最快线路完毕，最终定位到-1线路", s.StatusLabel.Text)
    End Sub

    <Fact>
    Public Sub NetworkTimeIsTheSitesClock()
        Dim before = Now.AddSeconds(-1)
        ' The time comes from the site's clock, so it must fall between one second before the call
        ' and the moment after it.
        Dim t = New LotteryScraper().返回时间(False)
        Assert.InRange(t, before, Now)
    End Sub

    <Fact>
    Public Sub VersionCheckWithTheSameVersionDoesNothing()
        Dim s = New LotteryScraper
        Dim waited = Stopwatch.StartNew()
        ' The constructor fills 版本号 without blocking, so the test polls for up to ten seconds. A
        ' matching version means no update step runs.
        While s.版本号 Is Nothing AndAlso waited.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(50)
        End While
        Assert.Equal(FileVersionInfo.GetVersionInfo(Path.Combine(Application.StartupPath, "bin", "updt.exe")).FileVersion, s.版本号)
    End Sub

    <Fact>
    Public Sub UncompressExtractsTheGamesArchive()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "draws.txt"), "20230501-001")
        ' Builds game.7z from draws.txt with the 7z tool, then deletes the source so only
        ' extraction can bring it back.
        Process.Start(New ProcessStartInfo("7z", "a game.7z draws.txt") With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}).WaitForExit()
        File.Delete(Path.Combine(folder, "draws.txt"))
        Dim current = Environment.CurrentDirectory
        ' uncompress works relative to the current directory. The Finally block restores it even
        ' if extraction throws, so later tests are not affected.
        Environment.CurrentDirectory = folder
        Try
            Scraper("game").uncompress()
        Finally
            Environment.CurrentDirectory = current
        End Try
        Assert.Equal("20230501-001", File.ReadAllText(Path.Combine(folder, "draws.txt")))
    End Sub
End Class
