''' <summary>
''' One game of the lottery table, as BuildLotteryTable stages it before copying each field into
''' the per-game arrays of LotteryScraper.
''' </summary>
Friend Class caipiao
    Public 彩票名称 As String
    Public 高频属性 As Boolean
    Public 数字型属性 As Boolean
    Public 期号可预测时间 As Boolean
    Public 一天或年期数 As Integer
    Public 开奖间隔分钟 As Integer
    Public 首开时间 As String
    Public 末开时间 As String
    Public 跨天 As Boolean
End Class
