' Builds an in-memory table of 46 game definitions and publishes it through class-level parallel
' arrays. BuildLotteryTable fills a local list of caipiao records, one per Add/With block, and
' resolves every 彩票名称, 首开时间 and 末开时间 string from StringTable.StringPool by numeric index when it
' runs. It then resizes each array to the list's count and copies the records across field by
' field, so index x in every array describes the same entry. The local list is discarded
' afterwards, which makes the arrays the method's only output. Each call rebuilds the arrays from
' scratch.
Partial Public Class LotteryScraper


    ''' <summary>
    ''' Takes no input and returns nothing: its effect is that all nine arrays are replaced, sized 0
    ''' To 45 for the 46 entries below. StringTable.StringPool must be able to answer every index
    ''' used here, because the lookups run inside this method and a failing lookup stops it before
    ''' any array is resized.
    ''' </summary>
    Private Sub BuildLotteryTable()
        ' Working list that fixes the order of entries; the position of each Add becomes that
        ' entry's index in every published array, so inserting or moving a block shifts the index
        ' of every entry after it.
        Dim lotteryList As List(Of caipiao) = New List(Of caipiao)
        ' Each entry follows the same pattern: Add appends a fresh caipiao, and the With block
        ' that follows sets the fields of lotteryList.Last, which at that moment is the record
        ' just appended.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            ' The string comes from the pool by number. Several entries share a pool index for a
            ' time field, for example 756 and 776, so changing that pool entry changes every entry
            ' that uses it.
            .彩票名称 = StringTable.StringPool.GetString(296)
            ' 高频属性 is False on exactly ten entries, the first nine and the one at index 31. Each
            ' of them also has 开奖间隔分钟 = 1440, 首开时间 = "" and 期号可预测时间 = False, so the code keeps
            ' these four fields in step.
            .高频属性 = False
            .数字型属性 = True
            .期号可预测时间 = False
            ' Entries with 开奖间隔分钟 = 1440 use 358, 152, 153 or 154 here. The high-frequency entries
            ' use much smaller or much larger counts, depending on their interval.
            .一天或年期数 = 358
            .开奖间隔分钟 = 1440
            ' An empty 首开时间 appears only on the entries whose 高频属性 is False. Every high-frequency
            ' entry has a pool string here.
            .首开时间 = ""
            ' 末开时间 is set even when 首开时间 is empty. Entries 0 and 1 share pool index 308, entries
            ' 2, 3 and 5 share 350, and entries 4, 6 and 7 share 390.
            .末开时间 = StringTable.StringPool.GetString(308)
            ' 跨天 is False for 44 of the 46 entries. The two exceptions are index 12 and index 44.
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(322)
            .高频属性 = False
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 358
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(308)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(336)
            .高频属性 = False
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 358
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(350)
            .跨天 = False
        End With
        ' 数字型属性 varies independently of 高频属性. Here it is False on a 1440-minute entry, and from
        ' index 22 onward it is mostly False on high-frequency entries too.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(370)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 153
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(350)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(380)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 154
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(390)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(410)
            .高频属性 = False
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 153
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(350)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(420)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 153
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(390)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(430)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 358
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(390)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(440)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 152
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(450)
            .跨天 = False
        End With
        ' Index 9 is the first entry with 高频属性 = True. From here to the end, every entry except
        ' index 31 is high-frequency, and each has a non-empty pool string for both 首开时间 and 末开时间.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(470)
            .高频属性 = True
            .数字型属性 = True
            ' 期号可预测时间 is True on 23 entries, and every one of them has 高频属性 = True. No
            ' low-frequency entry sets it.
            .期号可预测时间 = True
            ' For scale, 59 periods at 20 minutes apart span 59 × 20 = 1180 minutes. The other
            ' 20-minute entries range from 40 to 84 periods, apart from the two at index 15 and 34
            ' that use 1152.
            .一天或年期数 = 59
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(484)
            .末开时间 = StringTable.StringPool.GetString(504)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(524)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 84
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(538)
            .末开时间 = StringTable.StringPool.GetString(558)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(578)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(592)
            .末开时间 = StringTable.StringPool.GetString(612)
            .跨天 = False
        End With
        ' Index 12 is one of the two entries with 跨天 = True. Its 首开时间 reuses pool index 646, which
        ' the entry at index 27 also uses as its first time.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(632)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 48
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(646)
            .末开时间 = StringTable.StringPool.GetString(666)
            .跨天 = True
        End With
        ' This entry has the same 20-minute interval as its neighbours but sets 期号可预测时间 to False,
        ' so the interval alone does not determine that flag.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(686)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(702)
            .末开时间 = StringTable.StringPool.GetString(722)
            .跨天 = False
        End With
        ' Indexes 13, 14 and 16 share identical values: 1440 periods, a 1-minute interval, and
        ' pool indexes 756 and 776. 1440 × 1 = 1440 minutes covers a full 24 hours.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(742)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 1440
            .开奖间隔分钟 = 1
            .首开时间 = StringTable.StringPool.GetString(756)
            .末开时间 = StringTable.StringPool.GetString(776)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(796)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 1440
            .开奖间隔分钟 = 1
            .首开时间 = StringTable.StringPool.GetString(756)
            .末开时间 = StringTable.StringPool.GetString(776)
            .跨天 = False
        End With
        ' Pool index 776 is used here as 首开时间, while entries 13, 14, 16 and 17 use the same index
        ' as 末开时间.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(810)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 1152
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(776)
            .末开时间 = StringTable.StringPool.GetString(824)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(844)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 1440
            .开奖间隔分钟 = 1
            .首开时间 = StringTable.StringPool.GetString(756)
            .末开时间 = StringTable.StringPool.GetString(776)
            .跨天 = False
        End With
        ' 288 periods × 5 minutes = 1440 minutes. Indexes 18, 19 and 41 all use this pair of
        ' values.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(858)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 288
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(872)
            .末开时间 = StringTable.StringPool.GetString(776)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(892)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 288
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(906)
            .末开时间 = StringTable.StringPool.GetString(926)
            .跨天 = False
        End With
        ' This is the only entry with a 30-minute interval: 23 × 30 = 690 minutes.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(946)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 23
            .开奖间隔分钟 = 30
            .首开时间 = StringTable.StringPool.GetString(960)
            .末开时间 = StringTable.StringPool.GetString(980)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1000)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 41
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1012)
            .末开时间 = StringTable.StringPool.GetString(1032)
            .跨天 = False
        End With
        ' Indexes 20 and 21 share 首开时间 pool index 1012 but differ in period count, 41 versus 40.
        ' Index 21 also reuses 末开时间 pool index 980 from index 19.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1052)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 40
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1012)
            .末开时间 = StringTable.StringPool.GetString(980)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1064)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = True
            .一天或年期数 = 40
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1076)
            .末开时间 = StringTable.StringPool.GetString(1096)
            .跨天 = False
        End With
        ' Index 23 begins a run where 数字型属性 is False on high-frequency entries. The run holds
        ' through index 30, and after index 31 it continues except at index 43.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1116)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 43
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1132)
            .末开时间 = StringTable.StringPool.GetString(1152)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1172)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1188)
            .末开时间 = StringTable.StringPool.GetString(1208)
            .跨天 = False
        End With
        ' Indexes 24 and 25 differ only in their 彩票名称 pool index. Both use pool indexes 1188 and
        ' 1208 for their times, and index 33 reuses 1188 as well.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1228)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1188)
            .末开时间 = StringTable.StringPool.GetString(1208)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1244)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 49
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(646)
            .末开时间 = StringTable.StringPool.GetString(1260)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1280)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 45
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1296)
            .末开时间 = StringTable.StringPool.GetString(1316)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1336)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1352)
            .末开时间 = StringTable.StringPool.GetString(1372)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1392)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 44
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1410)
            .末开时间 = StringTable.StringPool.GetString(1430)
            .跨天 = False
        End With
        ' Index 31 is the only low-frequency entry placed after the high-frequency ones. Any code
        ' that walks these arrays cannot assume the low-frequency entries are contiguous.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1450)
            .高频属性 = False
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 358
            .开奖间隔分钟 = 1440
            .首开时间 = ""
            .末开时间 = StringTable.StringPool.GetString(1468)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1488)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 41
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1504)
            .末开时间 = StringTable.StringPool.GetString(1524)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1544)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 44
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1188)
            .末开时间 = StringTable.StringPool.GetString(1556)
            .跨天 = False
        End With
        ' The 1-minute entries here and at index 45 use 1152 periods: 1152 × 1 = 1152 minutes.
        ' Index 35 uses 985 × 1 = 985 minutes.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1576)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 1152
            .开奖间隔分钟 = 1
            ' Pool index 1316 is used here as 首开时间, while index 28 uses it as 末开时间.
            .首开时间 = StringTable.StringPool.GetString(1316)
            .末开时间 = StringTable.StringPool.GetString(1592)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1612)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 985
            .开奖间隔分钟 = 1
            .首开时间 = StringTable.StringPool.GetString(1628)
            .末开时间 = StringTable.StringPool.GetString(1648)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1668)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 59
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1684)
            .末开时间 = StringTable.StringPool.GetString(1704)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1724)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1740)
            .末开时间 = StringTable.StringPool.GetString(1760)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1780)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 40
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1796)
            .末开时间 = StringTable.StringPool.GetString(1816)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1836)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1852)
            .末开时间 = StringTable.StringPool.GetString(1872)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1892)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 42
            .开奖间隔分钟 = 20
            .首开时间 = StringTable.StringPool.GetString(1910)
            .末开时间 = StringTable.StringPool.GetString(1930)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(1950)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 288
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(1966)
            .末开时间 = StringTable.StringPool.GetString(1986)
            .跨天 = False
        End With
        ' Indexes 42 and 43 share every time value, 179 periods at 5 minutes with pool indexes
        ' 2020 and 2040, and differ only in 彩票名称 and 数字型属性.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(2006)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 179
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(2020)
            .末开时间 = StringTable.StringPool.GetString(2040)
            .跨天 = False
        End With
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(2060)
            .高频属性 = True
            .数字型属性 = True
            .期号可预测时间 = False
            .一天或年期数 = 179
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(2020)
            .末开时间 = StringTable.StringPool.GetString(2040)
            .跨天 = False
        End With
        ' Index 44 is the second entry with 跨天 = True: 180 periods × 5 minutes = 900 minutes.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(2072)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = True
            .一天或年期数 = 180
            .开奖间隔分钟 = 5
            .首开时间 = StringTable.StringPool.GetString(2084)
            .末开时间 = StringTable.StringPool.GetString(2104)
            .跨天 = True
        End With
        ' Final entry, index 45. lotteryList.Count is 46 after this Add, and that count sizes
        ' every array below.
        lotteryList.Add(New caipiao)
        With lotteryList.Last
            .彩票名称 = StringTable.StringPool.GetString(2124)
            .高频属性 = True
            .数字型属性 = False
            .期号可预测时间 = False
            .一天或年期数 = 1152
            .开奖间隔分钟 = 1
            .首开时间 = StringTable.StringPool.GetString(2136)
            .末开时间 = StringTable.StringPool.GetString(2156)
            .跨天 = False
        End With
        ' ReDim without Preserve discards whatever the arrays held before, so each call replaces
        ' the previous table rather than appending to it. All nine arrays take the same bounds, 0
        ' To Count - 1, which keeps them index-aligned.
        ReDim 全部彩票名称(0 To lotteryList.Count - 1)
        ReDim 高频属性(0 To lotteryList.Count - 1)
        ReDim 数字型属性(0 To lotteryList.Count - 1)
        ReDim 期号可预测时间(0 To lotteryList.Count - 1)
        ReDim 一天或年期数(0 To lotteryList.Count - 1)
        ReDim 开奖间隔分钟(0 To lotteryList.Count - 1)
        ReDim 首开时间(0 To lotteryList.Count - 1)
        ReDim 末开时间(0 To lotteryList.Count - 1)
        ReDim 跨天(0 To lotteryList.Count - 1)

        ' Copies each record into the same slot of every array. The loop runs from 0 to Count - 1,
        ' matching the ReDim bounds, so no slot is left at its default value and none is out of
        ' range.
        For x = 0 To lotteryList.Count - 1
            ' All nine fields are read from the same record inside one With block. Adding a field
            ' to caipiao needs a matching array, a matching ReDim and an assignment here, or the
            ' new field never leaves the local list.
            With lotteryList(x)
                全部彩票名称(x) = .彩票名称
                高频属性(x) = .高频属性
                数字型属性(x) = .数字型属性
                期号可预测时间(x) = .期号可预测时间
                一天或年期数(x) = .一天或年期数
                开奖间隔分钟(x) = .开奖间隔分钟
                首开时间(x) = .首开时间
                末开时间(x) = .末开时间
                跨天(x) = .跨天
            End With
        Next

    End Sub


End Class
