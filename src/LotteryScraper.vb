Imports System.Threading
Imports System.Text
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Security.Cryptography.MD5
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Partial Public Class LotteryScraper
    ''' <summary>
    ''' Builds the game table, gives every line all the games, registers the certificate check and
    ''' starts the version check. The host then hands in StatusLabel and 编码.
    ''' </summary>
    Public Sub New()
        BuildLotteryTable()
        LineCodes = {1, 2, 8, 9, 26, 31, 32, 34, 35}
        ' Every line code starts out mapped to the full game list 全部彩票名称, so each line is a
        ' candidate for every game when 获取最快线路 filters by LineLotteries(i).Contains.
        LineLotteries = LineCodes.Select(Function(code) 全部彩票名称).ToArray()
        非官方彩票 = New String() {}
        CandidateLines = New List(Of Integer)
        ProbeResults = New List(Of String)
        ProbeTimes = New List(Of Date)
        ProbeDelays = New List(Of Integer)
        ' The callback is set on ServicePointManager, so it applies to every HTTPS request in the
        ' process and accepts a server certificate only when there are no SSL policy errors.
        Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateHasNoErrors
        CheckThread = New Thread(AddressOf CheckVersion)
        CheckThread.Start()
    End Sub
    Private Function CertificateHasNoErrors(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal errors As SslPolicyErrors) As Boolean
        Return errors = SslPolicyErrors.None
    End Function
    Public 版本号 As String
    Public 彩票名称 As String
    Public 更新时间点 As Date
    Private CheckThread As Thread
    Private Sub CheckVersion()
        版本号 = FetchPage("yyxy.php?WQP=")
        ' The update check is skipped when FetchPage returned its failure text or the reply is not
        ' numeric.
        If Not (版本号 = "网络异常" Or IsNumeric(版本号) = False) Then
            If 版本号 <> FileVersionInfo.GetVersionInfo(Application.StartupPath & "\bin\updt.exe").FileVersion Then
                MsgBox("检测到新版本！确定后开始自动下载。", , )
                System.Diagnostics.Process.Start("http://go.downloads.example/run.php")
                Environment.Exit(0)
            End If
        End If
        CheckThread.Abort()
    End Sub
    ''' <summary>
    ''' All exceptions are turned into the string "网络异常", so callers test for that value instead of
    ''' catching.
    ''' </summary>
    Private Function FetchPage(query As String) As String
        Try
            Dim c As New 返回网页源码
            Return c.DownloadString("http://www.mirror-a.example/yy/" + query, Encoding.UTF8)
        Catch ex As Exception
            Return "网络异常"
        End Try
    End Function
    Public Sub uncompress()
        Using p1 As New Process
            p1.StartInfo.FileName = Application.StartupPath & "\bin\7z.exe"
            ' The 7z "e" command extracts the archive named after the current game into the
            ' working directory without folder paths, and -y answers every prompt with yes.
            p1.StartInfo.Arguments = "e " & 彩票名称 & ".7z -y"
            p1.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p1.Start()
            ' The wait is capped at 3 seconds and the exit code is not checked.
            p1.WaitForExit(3000)
        End Using
    End Sub
    Private LineCodes() As Integer
    Private LineLotteries As String()()
    Public StatusLabel As ToolStripStatusLabel

    ''' <summary>
    ''' The flag is Shared, so it blocks re-entry from any instance, including calls made while
    ''' DoEvents pumps messages.
    ''' </summary>
    Private Shared Switching As Boolean
    Public 禁止换线路 As Boolean
    Public Sub 获取最快线路()
        If Switching = True Then Exit Sub
        If 禁止换线路 = True Then Exit Sub
        If 彩票名称.Contains("益彩网") = False And 彩票名称.Contains("体彩网") = False And 彩票名称.Contains("福彩网") = False And 彩票名称.Contains("竞彩网") = False And 彩票名称.Contains("bbbcn") = False Then Exit Sub
        Switching = True
        Dim finished As Integer, probes As New List(Of Thread)
        Dim hostLabel As ToolStripStatusLabel
        Dim sw As New Stopwatch
        ' The visible label is swapped for a detached one so probe instances, which receive
        ' StatusLabel, write there; the original is restored at the end.
        hostLabel = StatusLabel
        StatusLabel.Text = "正在搜索最快线路"
        Application.DoEvents()
        StatusLabel = New ToolStripStatusLabel

        CandidateLines.Clear()
        ProbeResults.Clear()
        ProbeTimes.Clear()
        ProbeDelays.Clear()
        ' CandidateLines, ProbeResults, ProbeTimes, ProbeDelays and probes are kept parallel, and
        ' the thread's start argument is its index into them.
        For i = 0 To LineCodes.Length() - 1
            If LineLotteries(i).Contains(彩票名称) Then
                CandidateLines.Add(LineCodes(i))
                ProbeResults.Add("")
                ProbeTimes.Add("1970-01-01")
                ProbeDelays.Add(0)
                probes.Add(New Thread(AddressOf ProbeLine))
            End If
        Next
        For i = 0 To probes.Count - 1
            probes(i).IsBackground = True
            probes(i).Start(i)
        Next
        sw.Restart()
        ' Polls until every probe thread has ended or 10 seconds pass, pumping the UI between
        ' checks.
        While finished <> probes.Count AndAlso sw.ElapsedMilliseconds < 10000
            finished = 0
            For i = 0 To probes.Count - 1
                Application.DoEvents()
                If probes(i).IsAlive = False Then finished = finished + 1
            Next
        End While
        sw.Stop()
        For i = 0 To probes.Count - 1
            probes(i).Abort()
        Next

        Dim bestDelay As Integer = Integer.MaxValue, fastestLine As Integer = -1, newestIssue As String
        ' The greatest first-column value counts as the newest issue: with results "105", "106",
        ' "106" and delays 300, 500, 200, the third line wins. If every probe failed, all entries
        ' are "" with delay 0, so the first candidate wins.
        newestIssue = ProbeResults.Max
        For i = 0 To ProbeResults.Count - 1
            If ProbeResults(i) = newestIssue Then
                If bestDelay > ProbeDelays(i) Then
                    bestDelay = ProbeDelays(i)
                    fastestLine = CandidateLines(i)
                End If
            End If
        Next
        ' When there are no candidates, fastestLine stays -1 and the current 线路 is kept.
        If fastestLine <> -1 Then
            线路 = fastestLine
        End If
        StatusLabel = hostLabel
        StatusLabel.Text = "搜索最快线路完毕，最终定位到" & fastestLine & "线路"
        Application.DoEvents()
        Switching = False
    End Sub
    Private Sub ProbeLine(index As Object)
        Dim rows As List(Of String())
        Dim sw As New Stopwatch
        ' Creating a probe instance runs the constructor, which also builds the game table and
        ' starts its own version check.
        Dim probe As New LotteryScraper
        probe.彩票名称 = 彩票名称
        probe.线路 = CandidateLines(index)
        probe.StatusLabel = StatusLabel
        probe.编码 = 编码

        Try
            sw.Restart()
            rows = probe.手动下载数据("---2", 1, 0)
            sw.Stop()
            ' An empty or failed download leaves the placeholder "" and delay 0 at this index.
            If rows.Count > 0 Then
                ProbeResults(index) = rows(rows.Count - 1)(0)
                ProbeTimes(index) = probe.更新时间点
                ProbeDelays(index) = sw.ElapsedMilliseconds
            End If

        Catch ex As Exception
        End Try
    End Sub
    Private CandidateLines As List(Of Integer)
    Private ProbeResults As List(Of String)
    Private ProbeTimes As List(Of Date)
    Private ProbeDelays As List(Of Integer)

End Class
