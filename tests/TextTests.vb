'數字與字串處理, 中文字在 zh-TW (950 字碼頁) 下算 2 欄
Public Class TextTests
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-TW")
    End Sub

    <Fact>
    Public Sub CheckNumber只放行數字_小數點與倒退鍵()
        ' The codes are ASCII: 55 is '7', 8 is backspace and 46 is '.', and these pass through. 47
        ' and 58 sit just outside '0'..'9' and, like 65 'A', become 0.
        Assert.Equal(55, CheckNumber(55))
        Assert.Equal(8, CheckNumber(8))
        Assert.Equal(46, CheckNumber(46))
        Assert.Equal(0, CheckNumber(65))
        Assert.Equal(0, CheckNumber(47))
        Assert.Equal(0, CheckNumber(58))
    End Sub

    <Fact>
    Public Sub 列印格式()
        Assert.Equal("  1,234.50", PrintDouble(1234.5, 10, 2))
        ' A decimal count of -1 gives no fractional part, so 1234.4 prints as 1,234 right-aligned
        ' in 6 columns.
        Assert.Equal(" 1,234", PrintDouble(1234.4, 6, -1))
        Assert.Equal("---", LineString(3, "-"))
        Assert.Equal("", LineString(0, "-"))
    End Sub

    <Fact>
    Public Sub 依字取左右與位元組長度()
        Assert.Equal("中文", StrLeft("中文字串", 2))
        Assert.Equal("ab", StrLeft("ab", 5))
        Assert.Equal("02/01", StrRight("094/02/01", 5))
        Assert.Equal("ab", StrRight("ab", 5))
        ' LenB is expected to give 4 for two characters, counting 2 bytes for 'a' as well as for
        ' 中.
        Assert.Equal(4, LenB("中a"))
    End Sub

    <Fact>
    Public Sub CVal去除千分位與百分號()
        Assert.Equal(1234.0, CVal("1,234"))
        ' The percent sign is only stripped, so 12.5% yields 12.5, not 0.125.
        Assert.Equal(12.5, CVal("12.5%"))
        Assert.Equal(0.0, CVal("abc"))
    End Sub

    <Fact>
    Public Sub RepString將單引號加倍並去空白()
        Assert.Equal("O''Neil", RepString("  O'Neil "))
    End Sub

    <Fact>
    Public Sub Url編碼解回原文()
        Dim 原文 As String = "Admin 123~"
        Dim 編碼 As String = UrlConCode(原文)
        Assert.NotEqual(原文, 編碼)
        Assert.Equal(原文, UrlUnCode(編碼))
        Assert.Equal("", UrlUnCode(""))
        Assert.Equal("xxxxxxxxxxxxxxxxxx", UrlUnCode("ABCb1x"))
        ' Binary 10011 is 16 + 2 + 1 = 19.
        Assert.Equal(19.0, BinToDec("10011"))
    End Sub

    ''' <summary>
    ''' Brackets each line from GetStrLine, numbered from 1 up to MathStrLine's count, so empty
    ''' lines and line breaks show in one string.
    ''' </summary>
    Private Function 各行(ByVal 文字 As String, ByVal 行長 As Integer) As String
        各行 = ""
        For n As Integer = 1 To MathStrLine(文字, 行長)
            各行 = 各行 & "[" & GetStrLine(文字, 行長, n) & "]"
        Next
    End Function

    <Fact>
    Public Sub 分行時中文字算2欄()
        Assert.Equal("[地址][:台][北市][中正][區重][慶南][路一][段12][2號]", 各行("地址:台北市中正區重慶南路一段122號", 4))
        ' At width 5, ab中 takes 4 columns, and another 中 would make 6, so it starts the next line.
        Assert.Equal("[ab中][中中][中]", 各行("ab中中中中", 5))
    End Sub

    <Fact>
    Public Sub 分行不漏掉最後的字()
        Assert.Equal("[abcd]", 各行("abcd", 5))
        Assert.Equal("[ab中]", 各行("ab中", 5))
        Assert.Equal("[ab中][中]", 各行("ab中中", 5))
        Assert.Equal("[a中][中中][中中]", 各行("a中中中中中", 4))
        Assert.Equal("[abcde]", 各行("abcde   ", 5))
        ' At width 1 a two-column character cannot fit, and the expected result has an empty line
        ' before it.
        Assert.Equal("[a][][中]", 各行("a中", 1))
    End Sub

    <Fact>
    Public Sub 金額轉中文大寫()
        Assert.Equal("壹億貳仟萬零伍佰元整", NtToChina(120000500))
    End Sub

    <Fact>
    Public Sub 中文大寫的零與單位()
        Assert.Equal("零元整", NtToChina(0))
        Assert.Equal("壹仟零伍元整", NtToChina(1005))
        Assert.Equal("壹仟壹佰元整", NtToChina(1100))
        Assert.Equal("壹萬元整", NtToChina(10000))
        ' A zero run spanning the 萬 boundary yields one 零, and trailing zeros add nothing before
        ' 元整.
        Assert.Equal("貳萬零參佰元整", NtToChina(20300))
        Assert.Equal("壹億元整", NtToChina(100000000))
        Assert.Equal("壹仟零壹拾元整", NtToChina(1010))
        Assert.Equal("壹拾萬壹仟零壹拾元整", NtToChina(101010))
    End Sub
End Class
