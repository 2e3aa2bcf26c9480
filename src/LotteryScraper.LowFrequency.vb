' Fetches recent draw results for the lottery named by 彩票名称 from one of three remote routes and
' turns the returned text into rows of strings. 返回低频彩票数据 picks a source address from the route
' number and the lottery name, then downloads it through a getandpost instance using the shared
' LowFrequencyCookies. It splits the page into lines and tab-separated fields. Each lottery has
' its own column layout, so each branch chooses which fields form the result and drops rows that
' do not look numeric. Parsing errors are swallowed, so the caller receives whatever rows were
' collected before a failure.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Security.Cryptography
Partial Public Class LotteryScraper

#Region "低频"


    ''' <summary>
    ''' Cookie string passed to every GetPage call in this region, so all routes and all successive
    ''' calls on the same instance share it; nothing here clears it.
    ''' </summary>
    Private LowFrequencyCookies As String
    ''' <summary>
    ''' Each returned array holds the row's first tab field at index 0 and the joined result at
    ''' index 1; only CQSSC on route 0 adds a third element built from columns 5 to 7. A route other
    ''' than 0, 1 or 2 matches no block and yields an empty list.
    ''' </summary>
    Function 返回低频彩票数据(ByVal 低频线路 As Integer) As List(Of String())
        Dim 地址 As String
        ' list2 and list3 are reused for every row and are cleared before each fill, so no fields
        ' carry over from the previous line.
        Dim list1 As New List(Of String)
        Dim list2 As New List(Of String)
        Dim list3 As New List(Of String)
        Dim lsTxt As New List(Of String())
        ' Acts as a set of first fields already seen on routes 1 and 2, so a repeated key keeps
        ' only its first row; the stored value is never read.
        Dim dic As New Dictionary(Of String, Integer)

        ' Each call builds a fresh client with empty cookies and a fixed desktop browser user
        ' agent.
        Dim http As New getandpost
        http.cookies = ""
        http.useragent = "Mozilla/5.0 (Windows; U; Windows NT 5.2) Gecko/2008070208 Firefox/3.0.1"

        ' Route 0 pages are plain text parsed by fixed column positions. The If blocks below are
        ' independent, so only the block matching 彩票名称 runs.
        If 低频线路 = 0 Then
            If 彩票名称 = "CQSSC" Then
                地址 = "http://www.hao123.com/cp/cqssc/kaijiang/"

            End If
            If 彩票名称 = "BJ3D" Then
                地址 = "http://www.caipig.com/3d/bj3dad/"
            End If
            If 彩票名称 = "PL3" Then
                地址 = "http://www.caipig.com/p3/p3ad/"
            End If
            If 彩票名称 = "CQ3D" Then
                地址 = "http://www.caipig.com/3d/cqsxd3/"
            End If
            If 彩票名称 = "PK10" Then
                地址 = "http://www.caipig.com/pk101/pk10ad/"
            End If
            If 彩票名称 = "SSQ" Then
                地址 = "http://www.caipig.com/ssq/ssqad/"
            End If

            http.KeepAlive = True
            http.AllowAutoRedirect = True
            http.Request = CType(WebRequest.Create(New Uri(地址)), System.Net.HttpWebRequest)
            ' The download sits outside the Try, so a network or address failure reaches the
            ' caller instead of being swallowed like the parsing errors below.
            Dim s As String = http.GetPage(New Uri(地址), LowFrequencyCookies, New Uri(地址))
            Try
                If 彩票名称 = "CQSSC" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' Array.Resize pads short rows with Nothing up to 8 slots and cuts longer
                        ' ones, which keeps indexes 0 to 7 addressable. For example, fields 001,
                        ' x, 3, 5, 7, a, b, c give list2 = 357 and list3 = abc, and the row
                        ' becomes {001, 357, abc}.
                        Array.Resize(h, 8)
                        list2.Clear()
                        For j = 2 To 4
                            list2.Add(h(j))
                        Next
                        list3.Clear()
                        For j = 5 To 7
                            list3.Add(h(j))
                        Next
                        ' Header or text lines whose columns 2 to 4 do not join into a number are
                        ' skipped.
                        If IsNumeric(Join(list2.ToArray, "")) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, ""), Join(list3.ToArray, "")})
                        End If
                    Next
                    ' Exit Try skips the remaining name checks once the matching layout has been
                    ' parsed.
                    Exit Try
                End If
                If 彩票名称 = "BJ3D" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    ' Drops the first line before parsing. On an empty page this throws, and the
                    ' Catch returns the still-empty list.
                    list1.RemoveAt(0)
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        Array.Resize(h, 5)
                        list2.Clear()
                        For j = 2 To 4
                            list2.Add(h(j))
                        Next
                        If IsNumeric(Join(list2.ToArray, "")) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, "")})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "PL3" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' Seven slots cover columns 2 to 6, so five fields are joined; for
                        ' example, fields 3, 1, 4, 0, 2 give 31402.
                        Array.Resize(h, 7)

                        list2.Clear()
                        For j = 2 To 6
                            list2.Add(h(j))
                        Next

                        If IsNumeric(Join(list2.ToArray, "")) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, "")})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "CQ3D" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' Fifteen slots are reserved although only columns 0 to 8 are read. Here
                        ' the seven result fields are joined with tabs rather than run together.
                        Array.Resize(h, 15)
                        list2.Clear()

                        For j = 2 To 8
                            list2.Add(h(j))
                        Next

                        ' Only the first character is tested, so a row passes whenever column 2
                        ' starts with a digit, even if later fields are not numeric; fields 1, 2,
                        ' 3… give 1, tab, 2, tab, 3….
                        If IsNumeric(Left(Join(list2.ToArray, ""), 1)) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, vbTab)})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "PK10" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    ' As with BJ3D, the first line is discarded before the rows are read.
                    list1.RemoveAt(0)
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        Array.Resize(h, 9)
                        list2.Clear()
                        For j = 2 To 8
                            list2.Add(h(j))
                        Next
                        ' Seven fields are joined with no separator, and as in CQ3D only the
                        ' leading character must be a digit.
                        If IsNumeric(Left(Join(list2.ToArray, ""), 1)) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, "")})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "SSQ" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' Same layout as CQ3D with only nine slots. As the last branch it needs no
                        ' Exit Try, because nothing follows inside the Try.
                        Array.Resize(h, 9)

                        list2.Clear()
                        For j = 2 To 8
                            list2.Add(h(j))
                        Next

                        If IsNumeric(Left(Join(list2.ToArray, ""), 1)) Then
                            lsTxt.Add(New String() {h(0), Join(list2.ToArray, vbTab)})
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End If
        ' Route 1 appends Int32.MaxValue to the address path. The page is split on line breaks and
        ' also on the literal text row expect, so each chunk between those markers is treated as a
        ' row.
        If 低频线路 = 1 Then
            If 彩票名称 = "CQSSC" Then
                地址 = "http://kaijiang.500wan.com/static/info/kaijiang/xml/cqssc/" & Int32.MaxValue
            End If
            If 彩票名称 = "BJ3D" Then
                地址 = "http://kaijiang.500wan.com/static/info/kaijiang/xml/3d/" & Int32.MaxValue
            End If

            If 彩票名称 = "PL3" Then
                地址 = "http://kaijiang.500wan.com/static/info/kaijiang/xml/pks/" & Int32.MaxValue
            End If
            ' This fetch also sits outside the Try, so its failures propagate to the caller.
            Dim s As String = http.GetPage(New Uri(地址), LowFrequencyCookies, New Uri(地址))
            Try
                If 彩票名称 = "CQSSC" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' Only chunks with exactly two tab fields are kept, and dic rejects any
                        ' whose first field was already seen, so the first occurrence wins.
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            lsTxt.Add(New String() {h(0), h(1)})
                        End If
                    Next
                    Exit Try
                End If

                If 彩票名称 = "BJ3D" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            ' Keeps the first three characters of the second field. A shorter
                            ' field throws, and the Catch ends parsing with only the rows added so
                            ' far.
                            lsTxt.Add(New String() {h(0), h(1).Substring(0, 3)})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "PL3" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            lsTxt.Add(New String() {h(0), h(1)})
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End If
        ' Route 2 parses exactly like route 1, with the same row expect splitting, the two-field
        ' rule and deduplication, but it reads from different addresses.
        If 低频线路 = 2 Then
            If 彩票名称 = "CQSSC" Then
                地址 = "http://daquan.trade.500wan.com/data/qihao/cqssc/"
            End If
            If 彩票名称 = "BJ3D" Then
                地址 = "http://daquan.trade.500wan.com/data/qihao/3d/"
            End If

            If 彩票名称 = "PL3" Then
                地址 = "http://daquan.trade.500wan.com/data/qihao/pl3/"
            End If
            http.Request = CType(WebRequest.Create(New Uri(地址)), System.Net.HttpWebRequest)
            Dim s As String = http.GetPage(New Uri(地址), LowFrequencyCookies, New Uri(地址))
            Try
                If 彩票名称 = "CQSSC" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' dic is shared by all branches of a call, but only one branch runs, so it
                        ' deduplicates within a single page.
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            lsTxt.Add(New String() {h(0), h(1)})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "BJ3D" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            ' Same three-character cut as route 1's BJ3D, with the same early stop
                            ' on a short field.
                            lsTxt.Add(New String() {h(0), h(1).Substring(0, 3)})
                        End If
                    Next
                    Exit Try
                End If
                If 彩票名称 = "PL3" Then
                    Dim h() As String
                    list1 = s.Split(New String() {vbCrLf, vbLf, "row expect"}, StringSplitOptions.RemoveEmptyEntries).ToList
                    For i = 0 To list1.Count - 1
                        h = list1(i).Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        If h.Length = 2 AndAlso dic.ContainsKey(h(0)) = False Then
                            dic.Add(h(0), Nothing)
                            lsTxt.Add(New String() {h(0), h(1)})
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End If

        ' Rows come back in page order, with filtered and duplicate rows removed, and an empty
        ' list when nothing matched or parsing failed on the first row.
        Return lsTxt
    End Function

#End Region
End Class
