Imports Updater

Public Class IssueNumberTests
    ''' <summary>
    ''' Sets only 彩票名称, so each test fixes just the game whose issue rules the scraper applies.
    ''' </summary>
    Private Shared Function Scraper(game As String) As LotteryScraper
        Return New LotteryScraper With {.彩票名称 = game}
    End Function

    <Fact>
    Public Sub FrequentGameStepsAndRollsOverTheDay()
        Dim s = Scraper(StringTable.StringPool.GetString(470))
        ' The game under pool key 470 counts up to 59 issues a day. Past 59 it moves to the next
        ' day and restarts at 01, so 20230501-59 gives 20230502-01.
        Assert.Equal("20230501-09", s.求下期期号("20230501-08"))
        Assert.Equal("20230502-01", s.求下期期号("20230501-59"))
        ' Stepping back answers with a three-digit counter, even though stepping forward gave two
        ' digits.
        Assert.Equal("20230501-059", s.求上期期号("20230502-001"))
        ' From 58, four steps go 59, then 20230502-01, 02, 03.
        Assert.Equal("20230502-03", s.求下N期号("20230501-58", 4))
        ' From 002, four steps back go 001, then the previous day's 059, 058, 057.
        Assert.Equal("20230501-057", s.求上N期号("20230502-002", 4))
        ' A count of zero returns the issue unchanged.
        Assert.Equal("20230501-08", s.求下N期号("20230501-08", 0))
    End Sub

    <Fact>
    Public Sub YearlyGameStepsAndRollsOverTheYear()
        Dim s = Scraper(StringTable.StringPool.GetString(296))
        Assert.Equal("2023046", s.求下期期号("2023045"))
        ' 2023358 is followed by 2024001, so this game closes its year after issue 358. Three
        ' steps from 2023357 go 358, then 2024001, then 2024002.
        Assert.Equal("2024001", s.求下期期号("2023358"))
        Assert.Equal("2023358", s.求上期期号("2024001"))
        Assert.Equal("2024002", s.求下N期号("2023357", 3))
    End Sub

    <Fact>
    Public Sub UnlistedGameRollsOverAtItsOwnCountAndKeepsTheDateWidth()
        Dim s = Scraper("not in the table")
        ' A game not in the table takes its per-day count from 未知彩票一天或一年期数, here 120.
        s.未知彩票一天或一年期数 = 120
        Assert.Equal("20230501-120", s.求下期期号("20230501-119"))
        Assert.Equal("20230502-001", s.求下期期号("20230501-120"))
        ' A six-digit date stays six digits across the year change.
        Assert.Equal("230101-001", s.求下期期号("221231-120"))
        ' An issue with no date just increments and keeps its width.
        Assert.Equal("0100", s.求下期期号("0099"))
        ' Stepping back is not available for such a game and gives an empty string.
        Assert.Equal("", s.求上期期号("20230502-001"))
    End Sub

    <Fact>
    Public Sub OtherGamesStepByTheirDailyCount()
        Dim s = New LotteryScraper
        Assert.Equal("20230501-010", s.返回其他彩票下期期号("20230501-009", 120))
        Assert.Equal("20230502-001", s.返回其他彩票下期期号("20230501-120", 120))
        Assert.Equal("2023100", s.返回其他彩票下期期号("2023099", 120))
        Assert.Equal("20230502-002", s.返回其他彩票下N期期号("20230501-119", 120, 3))
        ' From 119 with 120 a day, the steps are 120, then 001 and 002 of the next day, so the gap
        ' is 3. It is negative when the order is reversed and zero for equal issues.
        Assert.Equal(3, s.返回其他彩票两期间隔("20230501-119", "20230502-002", 120))
        Assert.Equal(-3, s.返回其他彩票两期间隔("20230502-002", "20230501-119", 120))
        Assert.Equal(0, s.返回其他彩票两期间隔("20230502-002", "20230502-002", 120))
    End Sub

    <Fact>
    Public Sub TencentIssuesFollowTheMinuteOfTheDay()
        Dim s = New LotteryScraper
        ' 01:05 is minute 65 of the day, so the issue is 0065. Midnight belongs to the previous
        ' day as issue 1440.
        Assert.Equal("20230501-0065", s.根据时间返回腾讯分分彩期号("2023-05-01 01:05:00"))
        Assert.Equal("20230430-1440", s.根据时间返回腾讯分分彩期号("2023-05-01 00:00:00"))
        ' The standard number is the last five digits.
        Assert.Equal("56789", s.返回腾讯分分彩标准奖号("123456789"))
        Assert.Equal("20230501-0066", s.返回腾讯分分彩下期期号("20230501-0065"))
        Assert.Equal("20230501-0001", s.返回腾讯分分彩下期期号("20230430-1440"))
        ' A form without a dash stays without a dash.
        Assert.Equal("202305010001", s.返回腾讯分分彩下期期号("202304301440"))
        Assert.Equal("20230501-0002", s.返回腾讯分分彩下N期期号("20230430-1439", 3))
    End Sub

    <Fact>
    Public Sub IssueTemplatesPassThroughOrGiveEmpty()
        Dim s = New LotteryScraper
        ' The template under pool key 14106 passes the issue through unchanged. An unknown
        ' template gives an empty string.
        Assert.Equal("20230501-001", s.期号转标准(StringTable.StringPool.Get(14106), "20230501-001"))
        Assert.Equal("", s.期号转标准("no such template", "20230501-001"))
    End Sub

    <Fact>
    Public Sub LunarDateNamesMonthAndDayWithLeapMonths()
        Dim s = New LotteryScraper
        Assert.Equal("正月初三", s.返回农历(#1/24/2023#))
        Assert.Equal("腊月三十", s.返回农历(#1/21/2023#))
        ' Leap months carry the 闰 prefix.
        Assert.Equal("闰二月初一", s.返回农历(#3/22/2023#))
        Assert.Equal("三月初一", s.返回农历(#4/20/2023#))
    End Sub
End Class
