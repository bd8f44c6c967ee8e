'設定資料表: 每個測試開一個新的資料庫檔, 套用 SYSTEM_DATA.sql, 如同程式的呼叫端
Public Class SettingsTests
    ''' <summary>
    ''' xUnit runs this before each test, giving every test its own empty temporary database file
    ''' with the schema applied, so no stored setting carries over between tests.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-TW")
        conn = "Data Source=" & IO.Path.GetTempFileName()
        DataDB = New OleDbConnection(conn)
        DataDB.Open()
        Dim Schema As New OleDbCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SYSTEM_DATA.sql")), DataDB)
        Schema.ExecuteNonQuery()
        使用者代號 = "王小明"
    End Sub

    <Fact>
    Public Sub 使用者設定_首次讀取存入預設值_寫入後更新()
        ' The first read stores the default, trimmed, and the second read returns that stored
        ' value instead of its own default HP.
        Assert.Equal("EPSON", GetSystemSet("印表機", " EPSON "))
        Assert.Equal("EPSON", GetSystemSet("印表機", "HP"))
        WriteSystemSet("印表機", "HP")
        WriteSystemSet("備份路徑", "D:\BACKUP")
        Assert.Equal("HP", GetSystemSet("印表機", "EPSON"))
        Assert.Equal("D:\BACKUP", GetSystemSet("備份路徑", ""))
    End Sub

    <Fact>
    Public Sub 管理者設定與每個使用者分開()
        WriteAdminSystemSet("寺廟名稱", "福德宮")
        WriteSystemSet("寺廟名稱", "使用者值")
        Assert.Equal("福德宮", GetAdminSystemSet("寺廟名稱", "預設"))
        Assert.Equal("使用者值", GetSystemSet("寺廟名稱", "預設"))
        WriteAdminSystemSet("寺廟名稱", "天后宮")
        Assert.Equal("天后宮", GetAdminSystemSet("寺廟名稱", "預設"))
        使用者代號 = "李大華"
        Assert.Equal("預設", GetSystemSet("寺廟名稱", "預設"))
        Assert.Equal("管理者預設", GetAdminSystemSet("其他", " 管理者預設"))
    End Sub

    <Fact>
    Public Sub 超過80位元組的值只存第一行80欄()
        WriteSystemSet("地址", New String("x"c, 85))
        Assert.Equal(New String("x"c, 80), GetSystemSet("地址", ""))
        WriteAdminSystemSet("地址", New String("中"c, 50))
        ' Fifty two-byte characters fill 100 bytes, and cutting at 80 bytes keeps 40 of them, just
        ' as 85 single-byte x's keep 80.
        Assert.Equal(New String("中"c, 40), GetAdminSystemSet("地址", ""))
    End Sub
End Class
