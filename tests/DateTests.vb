'民國日期, 歲次, 生肖與農曆
Public Class DateTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test runs with zh-TW as the thread
    ''' culture.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-TW")
    End Sub

    <Fact>
    Public Sub 民國與西元日期互轉()
        Assert.Equal(Now.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture), TDateToADate(GetNowDate()))
        Assert.Equal("2005/02/01", TDateToADate("094/02/01"))
        Assert.Equal("094/02/01", ADateToTDate("2005/02/01"))
        Assert.Equal("094/02/01", 日期轉換("94/2/1"))
    End Sub

    <Fact>
    Public Sub 歲次在生日當天加1()
        ' The birth year is the current AD year minus 1911, less 80. With today's month and day
        ' the expected age is 81. With tomorrow's it stays 80, which is checked only when tomorrow
        ' falls in the same year.
        Dim 出生年 As String = Format(Now.Year - 1911 - 80, "000")
        Assert.Equal("81", 計算歲次(出生年 & "/" & Format(Now, "MM/dd")))
        Dim 明天 As Date = Now.AddDays(1)
        If 明天.Year = Now.Year Then Assert.Equal("80", 計算歲次(出生年 & "/" & Format(明天, "MM/dd")))
        Assert.Equal("0", 計算歲次("000/01/01"))
    End Sub

    <Fact>
    Public Sub 生肖依民國年()
        Assert.Equal("鼠", 計算生肖("1"))
        Assert.Equal("龍", 計算生肖("113"))
        Assert.Equal("豬", 計算生肖("108"))
        Assert.Equal("", 計算生肖("0"))
    End Sub

    <Fact>
    Public Sub 農曆日期_閏月與前一月同號()
        Assert.Equal("94-1-1", GetTwlDate(#2/9/2005#))
        Assert.Equal("112-2-1", GetTwlDate(#2/20/2023#))
        Assert.Equal("112-2-1", GetTwlDate(#3/22/2023#))
        Assert.Equal("112-3-1", GetTwlDate(#4/20/2023#))
    End Sub

    <Fact>
    Public Sub 天干地支依農曆年()
        ' 2005/02/01 lies before the lunar new year (94-1-1 is 2005/02/09, as asserted above), so
        ' it still takes the previous lunar year's 甲申.
        Assert.Equal("甲申", 年份轉天干地支("094/02/01"))
        Assert.Equal("乙酉", 年份轉天干地支("094/02/09"))
        Assert.Equal("", 年份轉天干地支("___/01/01"))
    End Sub
End Class
