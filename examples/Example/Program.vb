' A host of LotteryScraper: it creates the scraper, hands it a status label and an encoding, and
' prints what a few jobs return.
Imports System.Text
Imports System.Windows.Forms
Imports Updater

Module Program
    Sub Main()
        Dim scraper As New LotteryScraper With {.StatusLabel = New ToolStripStatusLabel, .编码 = Encoding.UTF8}

        scraper.彩票名称 = "SSQ"
        Show("SSQ, low-frequency route 0", scraper.返回低频彩票数据(0))

        Show("Tencent counts", scraper.返回腾讯分分彩缺少的数据("", 0, 5))

        scraper.彩票名称 = StringTable.StringPool.GetString(686)
        scraper.线路 = 26
        Show(scraper.彩票名称 & ", missing draws from line 26", scraper.手动下载数据("", 5, 0))
    End Sub

    Private Sub Show(title As String, rows As List(Of String()))
        Console.WriteLine(title & ": " & rows.Count & " draws, the newest:")
        For Each row In rows.Skip(rows.Count - 3)
            Console.WriteLine("  " & String.Join("  ", row))
        Next
    End Sub
End Module
