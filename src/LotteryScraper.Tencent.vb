' Scrapes a paged table of draw results and provides helpers that step and compare period codes.
' The scraper fetches page 1 by GET with captured cookies and later pages by POST, stores the
' record-count text in RecordCount, and turns each row into a period code, a five-character number
' and a sum field. It stops at a known period, a row cap or a short page, then reverses the list.
' The stepping helpers advance "yyyyMMdd" plus suffix codes with day rollover; the interval helper
' counts steps by calling them repeatedly.
Partial Public Class LotteryScraper
    ''' <summary>
    ''' Set from every parsed page, including page 1, so later POSTs in the same call always carry a
    ''' freshly read count.
    ''' </summary>
    Private RecordCount As String


    ''' <summary>
    ''' Returns arrays of {period, number, sum text} in reverse of collection order. With an empty
    ''' latest-period argument it stops at the row cap. Otherwise it stops only on reaching that
    ''' period or a short page, and the cap is not checked.
    ''' </summary>
    Public Function 返回腾讯分分彩缺少的数据(ByVal 最新期号 As String, ByVal 线路 As Integer, ByVal 最多期数 As Integer) As List(Of String())
        返回腾讯分分彩缺少的数据 = New List(Of String())
        ' Keeps a period from being added twice when it shows up again in later pages.
        Dim dic As New Dictionary(Of String, Integer)
        Dim gp As New getandpost
        Dim swb As New Stopwatch
        Try

            Dim str As String
            Dim url As String
            ' Only 0 and 1 assign an address.
            Select Case 线路
                Case 0
                    url = "http://app.cp.360.cn/ssc/info_t20.html"
                Case 1
                    url = "http://kaijiang.zhcw.com/zhcw/html/ssc/list_1.html"
            End Select

            Dim page As Integer = 1
            gp.cookies = ""
            While True
                StatusLabel.Text = "正在获取第" & page & "页数据..."
                Application.DoEvents()
                gp.useragent = "Mozilla/5.0 (compatible)"
                ' Later pages POST a body of "lotteryDraw_" plus the page number, a slash and the
                ' count text, so they depend on page 1 having run first.
                If page = 1 Then
                    str = 返回网页源码2(url)
                    gp.cookies = GetCookieString(url)
                    str = gp.GetHtml(New Uri(url), gp.cookies, New Uri(url))
                Else
                    str = gp.PostHtml(New Uri(url), gp.cookies, New Uri(url), "lotteryDraw_" & page & "/" & RecordCount, "")
                End If
                ' An empty reply waits one second and retries the same page, because page is not
                ' advanced.
                If str = "" Then
                    swb.Restart()
                    While swb.ElapsedMilliseconds < 1000
                        Application.DoEvents()
                    End While
                    swb.Stop()
                Else
                    ' The count text between "共" and "条记录" is kept in RecordCount and sent in the
                    ' POST for later pages.
                    RecordCount = Split(Split(str, "共")(1), "条记录")(0)


                    Dim row As String, tbody As String
                    Dim rows() As String
                    ' If the tbody marker or the count text is absent, indexing (1) throws and the
                    ' exception reaches the caller.
                    tbody = Split(Split(str, "<tbody id=""tdata"">")(1), "</tbody>")(0)
                    rows = tbody.Split(New String() {vbCrLf}, System.StringSplitOptions.RemoveEmptyEntries)
                    ' A body with fewer than four lines is taken as the end of the data, and the
                    ' rows gathered so far are returned.
                    If rows.Length < 4 Then
                        StatusLabel.Text = ""
                        Application.DoEvents()
                        返回腾讯分分彩缺少的数据.Reverse()
                        Return 返回腾讯分分彩缺少的数据
                    End If
                    Dim cells As String()
                    Dim h As Integer = 1
                    Dim qihao As String
                    Dim tm As String
                    Dim kjhm As String
                    ' The first and last lines are skipped; every line in between is parsed as one
                    ' result row.
                    For h = 1 To rows.Length - 2


                        row = rows(h)
                        ' The empty separator is ignored by String.Split, so cells split only on
                        ' the cell boundary: index 1 is the time, 3 the number, 5 the sum text.
                        cells = row.Split(New String() {"</td><td>", ""}, System.StringSplitOptions.RemoveEmptyEntries)
                        tm = cells(1)
                        qihao = 根据时间返回腾讯分分彩期号(tm)
                        kjhm = cells(3)
                        kjhm = 返回腾讯分分彩标准奖号(kjhm)
                        If 最新期号 = "" Then
                            If 返回腾讯分分彩缺少的数据.Count = 最多期数 Then
                                Exit While
                            End If
                        ElseIf qihao = 最新期号 Then
                            Exit While
                        End If


                        Dim gjscgg As String
                        gjscgg = cells(5)
                        ' "和值 23" keeps " 23" and trims to "23"; text without that label loses a
                        ' leading non-digit character instead.
                        If gjscgg.Contains("和值") Then
                            gjscgg = Split(gjscgg, "和值")(1)
                        Else
                            If IsNumeric(gjscgg(0)) = False Then
                                gjscgg = gjscgg.Remove(0, 1)
                            End If
                        End If
                        gjscgg = gjscgg.Trim
                        If dic.ContainsKey(qihao) = False Then
                            dic.Add(qihao, 0)
                            返回腾讯分分彩缺少的数据.Add(New String() {qihao, kjhm, gjscgg})
                        End If

                    Next h
                    ' A 500 ms pause between pages keeps the UI pumping messages through DoEvents.
                    page = page + 1
                    swb.Restart()
                    While swb.ElapsedMilliseconds < 500
                        Application.DoEvents()
                    End While
                    swb.Stop()
                End If


            End While

            StatusLabel.Text = ""
            Application.DoEvents()
            返回腾讯分分彩缺少的数据.Reverse()
            Return 返回腾讯分分彩缺少的数据

        Catch ex As Exception
            ' Any exception reaches the caller, so rows read before it are never taken for a
            ' complete result.
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Maps a draw time to a minute-of-day suffix: 13:05 gives 785, written as "0785". Midnight
    ''' becomes 1440 of the previous day. CInt rounds seconds, so 12:00:40 gives 0721.
    ''' </summary>
    Public Function 根据时间返回腾讯分分彩期号(ByVal 时间 As String) As String
        Dim d As Date
        Dim dt As Date
        Dim chazhi As Integer
        Dim qihao4 As String
        d = CDate(时间)

        dt = CDate(Format(d, "yyyy-MM-dd") & " " & "00:00:00")
        chazhi = CInt((d - dt).TotalMinutes)

        If chazhi = 0 Then
            qihao4 = "1440"
            Return Format(d.AddDays(-1), "yyyyMMdd") & "-" & qihao4
        Else
            qihao4 = Format(chazhi, "0000")
            Return Format(d, "yyyyMMdd") & "-" & qihao4
        End If

    End Function
    ''' <summary>
    ''' Prefixes the digit sum mod 10 to the last four characters: "12345" sums to 15 and yields
    ''' "52345". CInt drops leading zeros first, so "00123" yields "6123".
    ''' </summary>
    Public Function 返回腾讯分分彩标准奖号(ByVal s As String) As String
        Dim js As Integer
        Dim i As Integer
        s = CInt(s).ToString
        js = 0
        For i = 0 To s.Length - 1
            js = CInt(js + Val(s(i)))
        Next i
        js = js Mod 10
        Return js & Right(s, 4)
    End Function
    ''' <summary>
    ''' Accepts "yyyyMMdd-NNNN" or "yyyyMMddNNNN" and keeps the same shape. After 1440 comes 0001 of
    ''' the next day, and any other suffix is incremented.
    ''' </summary>
    Public Function 返回腾讯分分彩下期期号(ByVal 期号 As String) As String
        Dim dt As Date

        Dim qh() As String
        If 期号.Contains("-") Then
            qh = 期号.Split({"-"c})
            If qh(1) = "1440" Then
                ' Inserting at 6 before 4 keeps both positions relative to the original eight
                ' characters.
                dt = CDate(qh(0).Insert(6, "-").Insert(4, "-"))
                Return Format(dt.AddDays(1), "yyyyMMdd") & "-" & "0001"
            Else
                Return qh(0) & "-" & Format(CInt(qh(1)) + 1, "0000")
            End If
        Else
            ' Needs at least twelve characters, or Substring throws.
            qh = New String() {期号.Substring(0, 8), 期号.Substring(8, 4)}
            If qh(1) = "1440" Then
                dt = CDate(qh(0).Insert(6, "-").Insert(4, "-"))
                Return Format(dt.AddDays(1), "yyyyMMdd") & "0001"
            Else
                Return qh(0) & Format(CInt(qh(1)) + 1, "0000")
            End If
        End If
    End Function
    ''' <summary>
    ''' N of zero or less returns the code unchanged.
    ''' </summary>
    Public Function 返回腾讯分分彩下N期期号(ByVal 期号 As String, ByVal N As Integer) As String
        Dim i As Integer
        For i = 1 To N
            期号 = 返回腾讯分分彩下期期号(期号)
        Next
        Return 期号
    End Function

    ''' <summary>
    ''' Keeps the suffix width. With a daily count of 120, "-120" rolls to the next day's "-001".
    ''' Codes without a dash are incremented as a whole with no day rollover.
    ''' </summary>
    Public Function 返回其他彩票下期期号(ByVal 期号 As String, ByVal 一天销售期数 As Integer) As String
        Dim qh() As String
        Dim l As Integer
        If 期号.Contains("-") Then
            qh = 期号.Split({"-"c})
            l = qh(1).Length
            If CInt(qh(1)) = 一天销售期数 Then
                Return Format(CDate(qh(0).Insert(6, "-").Insert(4, "-")).AddDays(1), "yyyyMMdd") & "-" & StrDup(l - 1, "0") & "1"
            Else
                Return qh(0) & "-" & Format(CLng(qh(1)) + 1, StrDup(l, "0"))
            End If
        Else
            l = 期号.Length
            Return Format(CLng(期号) + 1, StrDup(l, "0"))
        End If


    End Function
    ''' <summary>
    ''' Applies the single-step helper N times.
    ''' </summary>
    Public Function 返回其他彩票下N期期号(ByVal 期号 As String, ByVal 一天销售期数 As Integer, ByVal N As Integer) As String
        Dim i As Integer
        For i = 1 To N
            期号 = 返回其他彩票下期期号(期号, 一天销售期数)
        Next
        Return 期号
    End Function
    ''' <summary>
    ''' String comparison picks the direction. The later code is reached by stepping from the
    ''' earlier one, and the result is negated when the first code is the later one. With a count of
    ''' 120, going from -119 to the next day's -002 takes three steps. Hitting 10,000,000 steps
    ''' returns 0, the same as equal codes.
    ''' </summary>
    Public Function 返回其他彩票两期间隔(ByVal 先期号 As String, ByVal 后期号 As String, ByVal 一天销售期数 As Integer) As Integer
        Dim id As Integer
        Dim s As String
        If 先期号 = 后期号 Then
            Return 0
        ElseIf 先期号 < 后期号 Then
            id = 1
            s = 返回其他彩票下期期号(先期号, 一天销售期数)
            While s <> 后期号
                s = 返回其他彩票下期期号(s, 一天销售期数)
                id += 1
                If id >= 10000000 Then
                    Return 0
                End If
            End While
        Else
            id = 1
            s = 返回其他彩票下期期号(后期号, 一天销售期数)
            While s <> 先期号
                s = 返回其他彩票下期期号(s, 一天销售期数)
                id += 1
                If id >= 10000000 Then
                    Return 0
                End If
            End While
            id = -id
        End If
        Return id

    End Function


End Class
