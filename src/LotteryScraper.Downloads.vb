' Downloads lottery draw rows from a numbered 线路 (line) one page at a time, and works out when the
' next download is due. Per-game settings are parallel arrays indexed by the position of 彩票名称 in
' 全部彩票名称. 获取缺少数据 does the main work: it makes sure the line carries the game, fetches pages
' through 获取某页数据, collects the rows oldest first and then sets 更新时间点. 手动下载数据 calls it and trims
' the result, while 失败次数 and 上次成功时间点 persist between calls. The last two methods rewrite issue
' numbers according to a template.
Partial Public Class LotteryScraper
    ''' <summary>
    ''' Per-game settings. Each array is read at Array.IndexOf(全部彩票名称, 彩票名称), so a name that is
    ''' absent gives index -1, and reading any of these arrays at -1 throws.
    ''' </summary>
    Public 全部彩票名称 As String()
    Public 高频属性 As Boolean()
    Public 数字型属性 As Boolean()
    Public 期号可预测时间 As Boolean()
    Public 一天或年期数 As Integer()
    Public 开奖间隔分钟 As Integer()
    Public 首开时间 As String()
    Public 末开时间 As String()
    Public 跨天 As Boolean()
    Public 非官方彩票 As String()
    ''' <summary>
    ''' Set only when 获取缺少数据 returns rows. For games whose draw times cannot be predicted, it gates
    ''' the recomputation of 更新时间点 to at most once per draw interval.
    ''' </summary>
    Public 上次成功时间点 As Date
    ''' <summary>
    ''' Counts empty pages during one download. 获取缺少数据 resets it at the start, and whenever a line
    ''' switch or a good page ends a failure run.
    ''' </summary>
    Public 失败次数 As Integer
    ''' <summary>
    ''' While set, an empty page is not counted as a failure. In the day-by-day walk, an empty page
    ''' also ends the walk.
    ''' </summary>
    Public stopxc As Boolean
    ''' <summary>
    ''' Thirty day names, indexed by lunar day minus one. 获取缺少数据 also uses an index from this array
    ''' (0 for day one) to count days into a month.
    ''' </summary>
    Private Shared LunarDayPrefixes As String() = {"初一", "初二", "初三", "初四", "初五", "初六", "初七", "初八", "初九", "初十", "十一", "十二", "十三", "十四", "十五", "十六", "十七", "十八", "十九", "二十", "廿一", "廿二", "廿三", "廿四", "廿五", "廿六", "廿七", "廿八", "廿九", "三十"}

    ''' <summary>
    ''' One page of draws of 彩票名称 from the current 线路, as rows {issue, numbers}, oldest first;
    ''' an empty array when nothing came. The page's address is the setting 线路页地址.
    ''' </summary>
    Private Function 获取某页数据(页 As Integer) As String()()
        ' The setting is a format string that receives the line, the URL-escaped game name and the
        ' page number as arguments 0, 1 and 2.
        Dim 地址 As New Uri(String.Format(My.Settings.线路页地址, 线路, Uri.EscapeDataString(彩票名称), 页))
        Dim 源码 As String = FetchPageByGet(地址, "", 地址)
        ' Splits the body on CRLF or LF and drops blank lines, then splits each line on tabs. An
        ' empty body gives an empty array, which callers count as a failed fetch.
        Return (From 行 In 源码.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries) Select 行.Split(vbTab)).ToArray()
    End Function

    ''' <summary>
    ''' The Chinese lunar date as month then day, e.g. 正月初三; a leap month is named 闰 and the month it follows.
    ''' </summary>
    Public Function 返回农历(日期 As Date) As String
        Dim 历 As New Globalization.ChineseLunisolarCalendar
        ' GetLeapMonth returns 0 when the year has no leap month. Otherwise it returns the 1-based
        ' position of the leap month among the year's 13 months.
        Dim 月 As Integer = 历.GetMonth(日期), 闰月 As Integer = 历.GetLeapMonth(历.GetYear(日期))
        Dim 月名 As String() = {"正", "二", "三", "四", "五", "六", "七", "八", "九", "十", "冬", "腊"}
        Dim 闰 As String = If(月 = 闰月, "闰", "")
        ' Months from the leap month onward shift down by one so the names line up. If
        ' GetLeapMonth gives 5, month 5 becomes 闰四月 and month 6 becomes 五月.
        If 闰月 > 0 AndAlso 月 >= 闰月 Then 月 -= 1
        Return 闰 & 月名(月 - 1) & "月" & LunarDayPrefixes(历.GetDayOfMonth(日期) - 1)
    End Function

    ''' <summary>
    ''' The scheduled time of a draw "yyyyMMdd-n" of 彩票名称's game: the day's 首开时间 plus n - 1 intervals.
    ''' </summary>
    Private Function 返回理论开奖时间(期号 As String) As Date
        Dim gameIndex As Integer = Array.IndexOf(全部彩票名称, 彩票名称)
        Dim parts As String() = 期号.Split("-"c)
        ' Insert(6) runs before Insert(4) so the first insert does not shift the second position.
        ' For example, "20240115-3" with 首开时间 09:00 and a 10-minute interval gives 2024-01-15
        ' 09:20.
        Return CDate(parts(0).Insert(6, "-").Insert(4, "-") & " " & 首开时间(gameIndex)).AddMinutes((CInt(parts(1)) - 1) * 开奖间隔分钟(gameIndex))
    End Function

    ''' <summary>
    ''' Returns the rows newer than 最新期号, oldest first. When 备用期数 &gt; 0 it returns the latest 备用期数
    ''' rows instead. After a line switch it returns an empty list, and the caller must call again.
    ''' It also sets 更新时间点.
    ''' </summary>
    Public Function 获取缺少数据(最新期号 As String, 备用期数 As Integer, 自动模式 As Boolean) As List(Of String())
        Dim flag As Boolean = False
        Dim zuiXinList As List(Of String()) = New List(Of String())
        Dim taken As Integer = 0
        Dim str As String = ""
        Dim seenIssues As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)()
        Dim gameIndex As Integer = Array.IndexOf(全部彩票名称, 彩票名称)

        If 期号可预测时间(gameIndex) Then

            ' With no last issue given, the download starts from 20 days back.
            If 最新期号 = "" Then
                最新期号 = (Format(Now.AddDays(-20), StringTable.StringPool.Get(8786)) & StringTable.StringPool.Get(13834))
            End If

            If 自动模式 Then

                ' In automatic mode, if the date part of the last issue sorts before the date 20
                ' days ago (a string comparison), a message is shown and nothing is downloaded.
                If 最新期号.Split("-"c)(0) < Format(Now.AddDays(-20), StringTable.StringPool.Get(8786)) Then
                    MsgBox(StringTable.StringPool.Get(13846))
                    Return zuiXinList
                End If
            End If
        End If

        ' If the current line is unknown or does not list this game, the code switches to the
        ' first line that does and re-ranks lines via 获取最快线路. If no line lists the game, the
        ' download carries on with the current line.
        If Array.IndexOf(LineCodes, 线路) = -1 OrElse Not LineLotteries(Array.IndexOf(LineCodes, 线路)).Contains(彩票名称) Then

            For i As Integer = 0 To LineCodes.Length - 1
                If LineLotteries(i).Contains(彩票名称) Then
                    线路 = LineCodes(i)
                    Me.获取最快线路()
                    Return zuiXinList
                End If
            Next
        End If

        If 数字型属性(gameIndex) Then
            str = StringTable.StringPool.Get(5080)
        Else
            str = StringTable.StringPool.Get(5090)
        End If
        Dim pageData As String()() = Nothing
        失败次数 = 0

        If 线路 = 8 OrElse 线路 = 9 OrElse 线路 = 1 OrElse 线路 = 31 OrElse 线路 = 32 Then

            While True

                StatusLabel.Text = 彩票名称 & StringTable.StringPool.Get(5362) & 线路 & StringTable.StringPool.Get(13902)
                Application.DoEvents()

                If 线路 = 8 Then
                    pageData = 获取某页数据((Now - Date.Parse(最新期号.Split("-"c)(0).Insert(6, StringTable.StringPool.Get(2322)).Insert(4, StringTable.StringPool.Get(2322)))).Days + 1)
                Else
                    pageData = 获取某页数据(1)
                End If

                Dim waitWatch As Stopwatch = New Stopwatch()
                waitWatch.Restart()

                ' Waits about 500 ms between requests while pumping messages, so the form stays
                ' responsive.
                While waitWatch.ElapsedMilliseconds <= 500L
                    Application.DoEvents()
                End While
                waitWatch.Stop()

                If pageData.Length = 0 And Not stopxc Then
                    失败次数 += 1
                End If

                ' The third empty page ends the attempt: the line is re-ranked and the rows
                ' gathered so far are returned.
                If 失败次数 > 2 Then
                    失败次数 = 0
                    Me.获取最快线路()
                    zuiXinList.Reverse()
                    Return zuiXinList
                End If

                If Not (pageData.Length = 0 And Not stopxc) Then
                    Exit While
                End If
            End While

            失败次数 = 0

            For i As Integer = 0 To pageData.Length - 1
                zuiXinList.Add(pageData(i))
            Next

            ' Keeps the last 备用期数 rows. When the page holds fewer, Skip is given a negative count
            ' and keeps them all.
            If 备用期数 > 0 Then
                zuiXinList = zuiXinList.Skip(zuiXinList.Count - 备用期数).ToList()
            Else

                ' Drops every row up to and including 最新期号. If 最新期号 is not on the page, the whole
                ' page is kept.
                For j As Integer = 0 To zuiXinList.Count - 1

                    If zuiXinList(j)(0) = 最新期号 Then
                        zuiXinList = zuiXinList.Skip(j + 1).ToList()
                        Exit For
                    End If
                Next
            End If

        Else
            ' Other lines are walked back one page per day, with i counting pages and days
            ' together. Page i is paired with the lunar date of the day i - 1 days ago.
            Dim i As Integer = 1

            While Not flag
                StatusLabel.Text = 彩票名称 & StringTable.StringPool.Get(5362) & 线路 & StringTable.StringPool.Get(13920) & i & StringTable.StringPool.Get(13934)
                Application.DoEvents()
                Dim lunarDate As String = 返回农历(Now.AddDays((1 - i)))

                ' For official games, some lunar dates are skipped without a fetch. Under the
                ' first test, i advances by the day's index plus one (the third day, index 2,
                ' skips three days). Under the second test, i advances by one day.
                If Not 非官方彩票.Contains(彩票名称) Then

                    If lunarDate.Contains(StringTable.StringPool.Get(13946)) AndAlso lunarDate.Contains(StringTable.StringPool.Get(278)) AndAlso Array.IndexOf(LunarDayPrefixes, Split(lunarDate, StringTable.StringPool.Get(278))(1)) <= 5 OrElse lunarDate.Contains(StringTable.StringPool.Get(13954)) AndAlso Split(lunarDate, StringTable.StringPool.Get(13954))(1) = StringTable.StringPool.Get(13962) Then

                        If lunarDate.Contains(StringTable.StringPool.Get(13946)) AndAlso lunarDate.Contains(StringTable.StringPool.Get(278)) AndAlso Array.IndexOf(LunarDayPrefixes, Split(lunarDate, StringTable.StringPool.Get(278))(1)) <= 5 Then
                            Dim daysToSkip As Integer = Array.IndexOf(LunarDayPrefixes, Split(lunarDate, StringTable.StringPool.Get(278))(1)) + 1
                            i += daysToSkip
                            Continue While
                        End If

                        If lunarDate.Contains(StringTable.StringPool.Get(13954)) AndAlso Split(lunarDate, StringTable.StringPool.Get(13954))(1) = StringTable.StringPool.Get(13962) Then
                            i += 1
                            Continue While
                        End If
                    End If
                End If
                Dim waitWatch As Stopwatch
                pageData = 获取某页数据(i)
                waitWatch = New Stopwatch()
                waitWatch.Restart()

                While waitWatch.ElapsedMilliseconds <= 500L
                    Application.DoEvents()
                End While
                waitWatch.Stop()

                ' A first failure falls through with an empty page and moves on to the next day.
                ' The second failure may switch the line, retry the same page, or switch after a
                ' third failure, depending on the tests below.
                If pageData.Length = 0 And Not stopxc Then
                    失败次数 += 1

                    ' Empty pages on the second lunar date tested above do not trigger line
                    ' switching for unofficial games.
                    If Not (lunarDate.Contains(StringTable.StringPool.Get(13954)) AndAlso Split(lunarDate, StringTable.StringPool.Get(13954))(1) = StringTable.StringPool.Get(13962) AndAlso 非官方彩票.Contains(彩票名称)) Then

                        If 失败次数 >= 2 Then

                            ' When nothing has been collected yet and the current time sorts
                            ' before 末开时间, the code compares 更新时间点 with today's first and last
                            ' draw times. Two named games use their own window test; the others
                            ' switch lines when it falls strictly between those times.
                            If zuiXinList.Count = 0 AndAlso Format(Now, StringTable.StringPool.Get(7198)) < 末开时间(gameIndex) Then

                                If 彩票名称 = StringTable.StringPool.Get(470) OrElse 彩票名称 = StringTable.StringPool.Get(632) Then

                                    If 更新时间点 <= CDate(Format(Now, StringTable.StringPool.Get(9646)) & 末开时间(gameIndex)) OrElse 更新时间点 >= CDate(Format(Now, StringTable.StringPool.Get(9646)) & 首开时间(gameIndex)) Then
                                        Me.获取最快线路()
                                        zuiXinList.Reverse()
                                        Return zuiXinList
                                    End If
                                ElseIf 更新时间点 > CDate(Format(Now, StringTable.StringPool.Get(9646)) & 首开时间(gameIndex)) AndAlso 更新时间点 < CDate(Format(Now, StringTable.StringPool.Get(9646)) & 末开时间(gameIndex)) Then
                                    Me.获取最快线路()
                                    zuiXinList.Reverse()
                                    Return zuiXinList
                                End If
                            ElseIf 失败次数 < 3 Then
                                Continue While
                            Else
                                失败次数 = 0
                                Me.获取最快线路()
                                zuiXinList.Reverse()
                                Return zuiXinList
                            End If
                        End If
                    End If
                Else
                    失败次数 = 0
                    ' An empty page once stopxc is set ends the walk back, as in the branch above.
                    If pageData.Length = 0 Then flag = True
                End If

                ' Rows are stored oldest first, so walking backwards runs newest to oldest. The
                ' walk stops at the first issue not greater than 最新期号 (string order), or once 备用期数
                ' rows are taken. seenIssues drops issues repeated across pages, and the list is
                ' built newest first and reversed afterwards.
                For k As Integer = pageData.Length - 1 To 0 Step -1

                    If 备用期数 = 0 Then

                        If Not pageData(k)(0) > 最新期号 Then
                            flag = True
                            Exit For
                        End If
                    ElseIf taken = 备用期数 Then
                        flag = True
                        Exit For
                    End If

                    If Not seenIssues.ContainsKey(pageData(k)(0)) Then
                        seenIssues.Add(pageData(k)(0), 0)
                        zuiXinList.Add(pageData(k))
                        taken += 1
                    End If
                Next
                i += 1

                ' These lines take a single page only.
                If 线路 = 26 OrElse 线路 = 34 OrElse 线路 = 35 Then
                    Exit While
                End If
            End While
            zuiXinList.Reverse()
        End If
        StatusLabel.Text = 彩票名称 & StringTable.StringPool.Get(13970) & 线路 & StringTable.StringPool.Get(2360) & Format(Now, StringTable.StringPool.Get(13998)) & StringTable.StringPool.Get(14022)
        Application.DoEvents()
        If zuiXinList.Count > 0 Then 上次成功时间点 = Now

        ' For predictable games, the next update is the scheduled time of the issue after the
        ' newest row. If nothing new came, the last row of the page is used instead.
        If 期号可预测时间(gameIndex) Then

            If zuiXinList.Count > 0 Then
                更新时间点 = 返回理论开奖时间(求下期期号(zuiXinList(zuiXinList.Count - 1)(0)))
            ElseIf pageData.Length > 0 Then
                更新时间点 = 返回理论开奖时间(求下期期号(pageData(pageData.Length - 1)(0)))
            End If
        Else
            Dim sinceFirstDraw As TimeSpan

            ' Otherwise, once a full interval has passed since the last success: more than 5
            ' minutes before today's first draw, the next update is 2 minutes before that draw.
            ' More than 5 minutes after the last draw, it is 2 minutes before tomorrow's first
            ' draw.
            If (Now - 上次成功时间点).TotalMinutes >= 开奖间隔分钟(gameIndex) Then
                sinceFirstDraw = (Now - CDate(Format(Now, StringTable.StringPool.Get(9646)) & 首开时间(gameIndex)))

                If sinceFirstDraw.TotalMinutes < -5 Then
                    更新时间点 = CDate(Format(Now, StringTable.StringPool.Get(9646)) & 首开时间(gameIndex)).AddMinutes(-2)
                ElseIf (Now - CDate(Format(Now, StringTable.StringPool.Get(9646)) & 末开时间(gameIndex))).TotalMinutes > 5 Then
                    更新时间点 = CDate(Format(Now.AddDays(1), StringTable.StringPool.Get(9646)) & 首开时间(gameIndex)).AddMinutes(-2)
                End If
            End If
        End If

        ' If the update time is 40 or more seconds past and fewer rows came than the daily issue
        ' count, the lines are re-ranked before the same list is returned.
        If (Now - 更新时间点).TotalSeconds >= 40 AndAlso zuiXinList.Count < 一天或年期数(gameIndex) Then
            Me.获取最快线路()
            Return zuiXinList
        End If

        Return zuiXinList
    End Function

    ''' <summary>
    ''' Low-frequency games go through 返回低频彩票数据. Other games fetch from a start that depends on 方式:
    ''' 天数 days back, a count of 期数 passed as 备用期数, or 10 days back.
    ''' </summary>
    Public Function 手动下载数据(方式 As String, 期数 As Integer, 天数 As Integer) As List(Of String())
        Dim result As List(Of String()) = New List(Of String())
        Dim fetched As List(Of String()) = New List(Of String())
        Dim num As Integer = Array.IndexOf(全部彩票名称, 彩票名称)
        Dim day As String
        Dim num2 As Integer

        If Not 高频属性(num) Then
            result = 返回低频彩票数据(线路)
        Else

            If Not 期号可预测时间(num) Then
                fetched = 获取缺少数据("", 期数, False)
                result.Clear()
            ElseIf 方式 = StringTable.StringPool.Get(14030) Then
                fetched = 获取缺少数据(Format(Now.AddDays(-天数), StringTable.StringPool.Get(8786)) & StringTable.StringPool.Get(13834), 0, False)
                result.Clear()
            ElseIf 方式 = StringTable.StringPool.Get(5054) Then
                fetched = 获取缺少数据("", 期数, False)
                result.Clear()
            Else
                fetched = 获取缺少数据(Format(Now.AddDays(-10), StringTable.StringPool.Get(8786)) & StringTable.StringPool.Get(13834), 0, False)
                result.Clear()
            End If

            For i As Integer = 0 To fetched.Count - 1
                result.Add(fetched(i))
            Next

            If result.Count > 0 Then
                ' This 方式 returns the rows untrimmed, without updating the status text.
                If 方式 = StringTable.StringPool.Get(14040) Then
                    Return result
                End If

                If 方式 = StringTable.StringPool.Get(5054) Then
                    ' Removes everything but the last 期数 rows. For example, 12 rows with 期数 10
                    ' gives num2 = 1, so indexes 1 and 0 are removed.
                    num2 = result.Count - 期数 - 1

                    While num2 >= 0
                        result.RemoveAt(num2)
                        num2 -= 1
                    End While
                ElseIf 方式 = StringTable.StringPool.Get(14030) AndAlso 期号可预测时间(num) Then
                    day = result(result.Count - 1)(0).Split("-"c)(0)
                    ' num is reused as a count of day changes, since the game index is no longer
                    ' needed.
                    num = 0

                    For num2 = result.Count - 1 To 0 Step -1

                        If result(num2)(0).Split("-"c)(0) <> day Then
                            num += 1
                            day = result(num2)(0).Split("-"c)(0)
                        End If

                        ' When the count reaches 天数, this row and all older rows are removed. With
                        ' 天数 2 and rows from today, yesterday and the day before, the count
                        ' reaches 2 at the newest row of the day before, leaving two days.
                        If num = 天数 Then

                            For j As Integer = num2 To 0 Step -1
                                result.RemoveAt(j)
                            Next

                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        StatusLabel.Text = 彩票名称 & StringTable.StringPool.Get(14048)
        Application.DoEvents()
        Return result
    End Function

    Public Function PK10期号转标准(期号 As String, 开奖时间 As Date) As String
        Dim startTime As Date = CDate(Format(开奖时间, StringTable.StringPool.Get(9646)) & StringTable.StringPool.Get(14066))
        Dim endTime As Date = CDate(Format(开奖时间, StringTable.StringPool.Get(9646)) & StringTable.StringPool.Get(14086))
        ' Counts 5-minute slots from the start time on the day of 开奖时间: 12 minutes after it gives
        ' 1 + 2 = 3.
        Dim slot As Integer = CInt(1.0 + Math.Floor((开奖时间 - startTime).TotalMinutes / 5.0))
        ' The padded slot is appended to the format string itself. Digits are not date specifiers,
        ' so they are copied into the result as literal text.
        Return Format(开奖时间, StringTable.StringPool.Get(10912) & Format(slot, StringTable.StringPool.Get(12998)))
    End Function

    ''' <summary>
    ''' Picks a rewrite by exact match of the template text. An unmatched template returns "".
    ''' </summary>
    Public Function 期号转标准(期号样板 As String, 非标准期号 As String) As String

        Select Case 期号样板
            Case StringTable.StringPool.Get(14106)
                Return 非标准期号
            Case StringTable.StringPool.Get(14134)
                Return 非标准期号.Insert(8, StringTable.StringPool.Get(2322))
            Case StringTable.StringPool.Get(14160)
                ' Prepends the first two digits of the current year, e.g. "20" in 2024.
                Return Now.Year.ToString().Substring(0, 2) & 非标准期号
            Case StringTable.StringPool.Get(14184)
                Return Now.Year.ToString().Substring(0, 2) & 非标准期号.Insert(6, StringTable.StringPool.Get(2322))
            Case StringTable.StringPool.Get(6832)
                Return Now.Year.ToString().Substring(0, 2) & 非标准期号.Insert(6, StringTable.StringPool.Get(5326))
            Case StringTable.StringPool.Get(14206), StringTable.StringPool.Get(14230)
                ' Splits on the separator and re-pads the second part with the same number format
                ' used for PK10 slots. A string without the separator makes parts(1) out of range.
                Dim parts As String() = Split(非标准期号, StringTable.StringPool.Get(2322))
                Return parts(0) & StringTable.StringPool.Get(2322) & Format(CInt(parts(1)), StringTable.StringPool.Get(12998))
            Case StringTable.StringPool.Get(14256)
                ' Prepends the full current year, so issues from an earlier year take the wrong
                ' one.
                Return Now.Year.ToString() & 非标准期号
            Case StringTable.StringPool.Get(14276)
                Return Now.Year.ToString() & 非标准期号.Insert(4, StringTable.StringPool.Get(2322))
            Case StringTable.StringPool.Get(14294)
                Dim parts2 As String() = Split(非标准期号, StringTable.StringPool.Get(2322))
                Return Now.Year.ToString() & parts2(0) & StringTable.StringPool.Get(2322) & Format(CInt(parts2(1)), StringTable.StringPool.Get(12998))
            Case StringTable.StringPool.Get(14310)
                ' Prefixes the current date in the pool format, followed by the separator.
                Return Format(Now, StringTable.StringPool.Get(14320)) & StringTable.StringPool.Get(2322) & 非标准期号
            Case StringTable.StringPool.Get(14336)
                Return Format(Now, StringTable.StringPool.Get(14320)) & StringTable.StringPool.Get(2322) & Format(CInt(非标准期号), StringTable.StringPool.Get(12998))
            Case Else
                Return ""
        End Select
    End Function
End Class
