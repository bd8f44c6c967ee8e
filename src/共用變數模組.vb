' Provides the program's shared state and general helpers: public fields hold the OLE DB
' connections, the current user code, shortcut keys and values passed back between input screens.
' Settings live in SYSTEM_DATA, one row per USER_ID and DATA_NOTE; each Get function inserts the
' default when no row exists, so the first read creates the row, and each Write function updates
' or inserts. DataDB must be open before any settings call, and 使用者代號 must be set for the per-user
' pair; the Admin pair uses an empty USER_ID shared by all users. The other helpers handle text
' width (a Chinese character counts as two columns), ROC year arithmetic (AD minus 1911), spelling
' amounts in Chinese numerals, lunar calendar lookups and a pair of functions that encode a string
' into letters and digits and decode it back.
Imports System.Data.OleDb

''' <summary>
''' All members are Public module fields, so every form shares one copy of each. SQL is reassigned
''' by every settings function, so a caller that built a query in SQL must not rely on it after
''' calling one of them.
''' </summary>
Module 共用變數模組
    '設定資料庫連結
    Public conn As String, DataDB As OleDbConnection, DataDB1 As OleDbConnection, DataDB2 As OleDbConnection
    '設定全域變數
    Public SQL, AppPath, 使用者代號, 使用者名稱, 自動備份路徑, 選擇印表機 As String
    '自訂快速鍵
    Public F1鍵, F2鍵, F3鍵, F4鍵, F5鍵, F6鍵, F7鍵, F8鍵, F9鍵, F10鍵, F11鍵, F12鍵 As String
    '扶乩輸入傳回值
    Public 項目代號傳回, 項目名稱傳回, 安燈單號傳回, 寺廟設定名稱, 寺廟聯絡電話, 寺廟聯絡地址, 寺廟管理員 As String
    Public 建立序號傳回 As Double
    '信徒資料輸入傳回值
    Public 信徒姓名傳回, 聯絡地址傳回 As String
    '關於視窗
    Public 註冊識別碼, 註冊序號, 註冊版本 As String

    ''' <summary>
    ''' On Error Resume Next means a database failure is never raised to the caller, so the caller
    ''' cannot tell a failed read from an empty stored value.
    ''' </summary>
    Function GetSystemSet(ByVal 設定名稱 As String, ByVal 預設值 As String) As String
        '取出系統設定值
        On Error Resume Next
        ' Set first so that, with errors resumed, a failed read leaves "" rather than Nothing.
        GetSystemSet = ""
        '讀取設定資料
        SQL = "SELECT * FROM SYSTEM_DATA WHERE USER_ID = ? AND DATA_NOTE = ?"
        Dim Command As New OleDbCommand(SQL, DataDB)
        ' Both key parts are trimmed on every read and write, so keys that differ only by
        ' surrounding spaces reach the same row.
        Command.Parameters.AddWithValue("@USER_ID", Trim(使用者代號))
        Command.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
        Dim DataSet As OleDbDataReader = Command.ExecuteReader
        If DataSet.Read = True Then
            ' The stored value is trimmed on the way out, so leading or trailing spaces saved in
            ' DATA_VALUE never reach the caller.
            GetSystemSet = Trim(DataSet("DATA_VALUE"))
            ' The reader is closed in both branches before any further command is run on the same
            ' connection.
            DataSet.Close()
        Else
            '無此項記錄, 自動新增
            DataSet.Close()
            ' Inserting the default makes the setting persistent: after a first call
            ' GetSystemSet("X", "1") returns "1" and stores it, a later GetSystemSet("X", "2")
            ' still returns "1" because the row now exists.
            SQL = "INSERT INTO SYSTEM_DATA (USER_ID,DATA_NOTE,DATA_VALUE) VALUES (?,?,?)"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@USER_ID", Trim(使用者代號))
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.ExecuteNonQuery()
            GetSystemSet = Trim(預設值)
        End If
    End Function

    '寫入系統設定值
    Function WriteSystemSet(ByVal 設定名稱 As String, ByVal 預設值 As String)
        ' Returns "" in every case and reports no status. A value longer than 80 bytes in the
        ' system default encoding is first cut to the first 80-column line by GetStrLine, which
        ' counts a Chinese character as two columns; under a double-byte code page a 50-character
        ' Chinese value (100 bytes) keeps its first 40 characters.
        WriteSystemSet = ""
        '判斷資料長度
        If Text.Encoding.Default.GetByteCount(預設值) > 80 Then
            預設值 = GetStrLine(預設值, 80, 1)
        End If
        '讀取設定資料
        SQL = "SELECT * FROM SYSTEM_DATA WHERE USER_ID = ? AND DATA_NOTE = ?"
        ' Positional parameters again: user code first, then key, matching the two placeholders.
        Dim Command As New OleDbCommand(SQL, DataDB)
        Command.Parameters.AddWithValue("@USER_ID", Trim(使用者代號))
        Command.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
        Dim DataSet As OleDbDataReader = Command.ExecuteReader
        ' Existing row means update, otherwise insert, so this function never adds a second row
        ' for a key it can already read; the UPDATE changes every row that matches the key.
        If DataSet.Read = True Then
            '更新設定資料
            DataSet.Close()
            ' Here the value comes first, because DATA_VALUE is the first placeholder in this
            ' statement; the parameters below follow that order.
            SQL = "UPDATE SYSTEM_DATA " & "SET DATA_VALUE = ? " & "WHERE USER_ID = ? AND DATA_NOTE = ?"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.Parameters.AddWithValue("@USER_ID", Trim(使用者代號))
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.ExecuteNonQuery()
        Else
            '新增設定資料
            DataSet.Close()
            SQL = "INSERT INTO SYSTEM_DATA (USER_ID,DATA_NOTE,DATA_VALUE) VALUES (?,?,?)"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@USER_ID", Trim(使用者代號))
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.ExecuteNonQuery()
        End If
    End Function

    '判斷欄位是否為數字
    Function CheckNumber(ByVal KeyAscii As Integer) As Integer
        ' Key filter for typed input: backspace (8) and the period (46) pass through, digits 48 to
        ' 57 pass through, and any other code becomes 0 for the caller to discard. Example: "a"
        ' (97) returns 0, "7" (55) returns 55.
        If KeyAscii = 8 Then
            CheckNumber = KeyAscii
            Exit Function
        End If
        If KeyAscii <> 46 Then
            If KeyAscii < 48 Or KeyAscii > 57 Then
                CheckNumber = 0
                Exit Function
            Else
                CheckNumber = KeyAscii
                Exit Function
            End If
        End If
        CheckNumber = KeyAscii
    End Function

    '將數值變數轉換為字串, 將自動去除前面空白, 例如: 數值變數(銷售數量) 輸出欄位, 10, 2
    Function PrintDouble(ByVal 數值變數 As Double, ByVal 列印長度 As Integer, ByVal 小數位數 As Integer) As String
        ' Builds one "0" per decimal place for the format mask. Example: PrintDouble(1234.5, 10,
        ' 2) uses "#,##0.00", giving "1,234.50", padded on the left to "  1,234.50". PadLeft never
        ' shortens, so a result wider than 列印長度 is returned at full width.
        Dim DoubleComma As String = ""
        Dim z As Integer
        For z = 1 To 小數位數
            DoubleComma = DoubleComma & "0"
        Next
        ' A negative count already made the loop above run zero times; clamping here sends it to
        ' the whole-number branch.
        If 小數位數 < 0 Then 小數位數 = 0
        '輸出字串
        If 小數位數 = 0 Then
            PrintDouble = Format(數值變數, "#,##0")
            PrintDouble = PrintDouble.PadLeft(列印長度, " ")
        Else
            PrintDouble = Format(數值變數, "#,##0." & DoubleComma)
            PrintDouble = PrintDouble.PadLeft(列印長度, " ")
        End If
    End Function
    '輸出多少個相同的字
    Function LineString(ByVal PrintLength As Integer, ByVal PrintString As String) As String
        '過渡性計算變數設定
        Dim TmpString As String = ""
        ' Repeats PrintString PrintLength times; zero or a negative count gives "". Example:
        ' LineString(3, "0") is "000", the form used for zero padding in NtToChina and UrlConCode.
        Dim i As Integer
        '開始處理長度以  進行填充!
        For i = 1 To PrintLength
            TmpString = TmpString & PrintString
        Next
        LineString = TmpString
    End Function


    '取出欄位左邊多少字母(用於中文判斷)
    Function StrLeft(ByVal InString As String, ByVal LeftLen As Integer) As String
        '需注意若欄位有空格，應先執行TRIM指令去除空格
        '取代傳統Left指令，避免將中文字取成亂碼
        If LeftLen > Len(InString) Then
            ' Len and Mid count characters, not bytes, so each Chinese character counts as one
            ' here, unlike the two-column width used by MathStrLine and GetStrLine. A length of 0
            ' gives "".
            StrLeft = InString
        Else
            StrLeft = Mid(InString, 1, LeftLen)
        End If
    End Function

    '取出欄位右邊多少字母
    Function StrRight(ByVal InString As String, ByVal RightLen As Integer) As String
        '注意需要欄位完全吻合長度
        '取代傳統Right指令，避免將中文字取成亂碼
        If RightLen > Len(InString) Then
            StrRight = InString
        Else
            ' Counts back from the end by characters. Example: StrRight("094/02/01", 5) starts at
            ' 9 - 5 + 1 = 5 and returns "02/01", the month-day part read by 計算歲次.
            StrRight = Mid(InString, Len(InString) - RightLen + 1, RightLen)
        End If
    End Function


    '轉換成百分比數字
    Function CVal(ByVal 數量 As String) As Double
        數量 = Replace(數量, "%", "")
        ' After removing percent signs and thousands separators, Val reads the leading number and
        ' stops at the first character it cannot use. Example: "12.5%" gives 12.5, "1,234" gives
        ' 1234, and text with no leading digits gives 0.
        CVal = Val(Replace(數量, ",", ""))
    End Function

    '取出民國日期
    Function GetNowDate() As String
        ' The ROC year is the AD year minus 1911, padded to three digits (year 94 is written 094),
        ' giving the yyy/MM/dd form the date helpers below expect.
        GetNowDate = Format((Now.Year - 1911), "000") & "/" & Format(Now.Month, "00") & "/" & Format(Now.Day, "00")
    End Function

    '頁數計算函數
    Function MathStrLine(ByVal InStr As String, ByVal LineLength As Integer) As Integer
        ' Returns how many lines the text wraps into at LineLength columns. Asc returns a negative
        ' value for a double-byte character under the system code page, so such characters count
        ' two columns and all others one. PrintLength is cumulative, growing by LineLength for
        ' each finished line, and is compared against the running column total, so it always marks
        ' the end of the current line.
        On Error Resume Next                                    '不顯示系統預設錯誤
        Dim PageCount As Integer = 0                            '頁數計數
        Dim NewString As String = ""                            '暫存字串設定
        Dim PrintLength As Integer                              '設定列印長度
        Dim StrIndex As Integer                                 '字串索引
        Dim LenCounter As Integer = 0                           '總長度計算
        PrintLength = LineLength                                '設定計算長度
        StrIndex = 1                                            '設定從第一個字開始
        Do While StrIndex <= Len(InStr)                         '開始判斷每一個字
            NewString = NewString & Mid(InStr, StrIndex, 1)     '取出固定字
            If Asc(Mid(InStr, StrIndex, 1)) < 0 Then            '如果是中文字則加2
                LenCounter = LenCounter + 2
            Else
                LenCounter = LenCounter + 1                     '不是的話則相加1
            End If
            StrIndex = StrIndex + 1                             '加1個字母
            If LenCounter < PrintLength Then Continue Do        '長度沒超過, 跳過
            ' If a two-column character pushes the total past the limit, it is taken back and
            ' starts the next line, and the column left empty still counts as used. Example:
            ' LineLength 5 and "ab中中" give "ab中" (4 columns) and "中", so 2 lines. On a line with
            ' nothing else (LineLength 1) the total drops by 2 instead, so the character fits the next.
            If LenCounter > PrintLength Then                    '當超過固定長度
                NewString = Mid(NewString, 1, Len(NewString) - 1)   '把最後一個字去除
                StrIndex = StrIndex - 1                         '減掉一個字
                If NewString = "" Then LenCounter = LenCounter - 2 Else LenCounter = PrintLength   '長度補足到行長(行中無字時減掉2)
            End If
            PageCount = PageCount + 1                           '頁數加1
            NewString = ""                                      '內容清空
            PrintLength = PrintLength + LineLength              '增加一個行長度
        Loop
        ' The unfinished last line counts only when it holds something besides spaces; an empty
        ' input returns 0.
        If Trim(NewString) <> "" Then PageCount = PageCount + 1            '最後一行
        '輸出頁數
        MathStrLine = PageCount
    End Function

    '計算OK
    Function GetStrLine(ByVal InStr As String, ByVal LineLength As Integer, ByVal GetLine As Integer) As String
        '擷取字串固定行數, 採用中文版, 中文字長度為2
        On Error Resume Next                                            '不顯示系統預設錯誤
        ' GetString is only assigned when the requested line is reached, so a GetLine below 1 or
        ' past the last line returns Nothing.
        Dim GetString As String
        Dim PageCount As Integer = 0                            '頁數計數
        Dim NewString As String = ""                                    '暫存字串設定
        Dim PrintLength As Integer                                      '設定列印長度
        Dim StrIndex As Integer                                         '字串索引
        Dim LenCounter As Integer = 0                           '總長度計算
        PrintLength = LineLength                                        '設定計算長度
        StrIndex = 1                                                    '設定從第一個字開始
        Do While StrIndex <= Len(InStr)                                 '開始判斷每一個字
            ' Walks the text exactly as MathStrLine does, so the line numbers seen here match that
            ' function's count.
            NewString = NewString & Mid(InStr, StrIndex, 1)             '取出固定字
            If Asc(Mid(InStr, StrIndex, 1)) < 0 Then                    '如果是中文字則加2
                LenCounter = LenCounter + 2
            Else
                LenCounter = LenCounter + 1                             '不是的話則相加1
            End If
            StrIndex = StrIndex + 1                                     '加1個字母
            If LenCounter < PrintLength Then Continue Do                '長度沒超過, 跳過
            If LenCounter > PrintLength Then                            '當超過固定長度
                NewString = Mid(NewString, 1, Len(NewString) - 1)       '把最後一個字去掉
                StrIndex = StrIndex - 1                                 '減掉一個字
                If NewString = "" Then LenCounter = LenCounter - 2 Else LenCounter = PrintLength   '長度補足到行長(行中無字時減掉2)
            End If
            PageCount = PageCount + 1                                   '頁數加1
            ' The walk does not stop at the wanted line; it runs to the end and keeps only the
            ' matching line. Example: GetStrLine("ab中中", 5, 2) returns "中".
            If PageCount = GetLine Then GetString = NewString           '儲存要擷取的那一行
            NewString = ""                                              '內容清空
            PrintLength = PrintLength + LineLength                      '增加一個行長度
        Loop
        If Trim(NewString) <> "" Then                                   '最後一行
            PageCount = PageCount + 1                                   '頁數加1
            If PageCount = GetLine Then GetString = NewString           '儲存最後要擷取的那一行
        End If
        Return GetString
    End Function


    '計算年次(計算)
    Function 計算歲次(ByVal 出生日期 As String) As String
        ' Expects yyy/MM/dd: the first three characters are the ROC birth year and the last five
        ' are MM/dd. A missing or non-numeric year makes 生日 0, and the function returns "0".
        Dim 生日 As Integer = CVal(StrLeft(出生日期, 3))
        Dim 月日 As String = StrRight(出生日期, 5)
        Dim 歲數 As Integer
        '判斷是否有生日
        If 生日 = 0 Then Return 0
        歲數 = Now.Year - 1911 - 生日
        ' MM/dd strings compare correctly as text because both sides are zero-padded. Example:
        ' birth year 80 in ROC year 100 gives 20, and 21 once today's MM/dd reaches the birthday.
        If Format(Now.Month, "00") & "/" & Format(Now.Day, "00") >= 月日 Then 歲數 = 歲數 + 1
        Return Format(歲數, "##0")
    End Function

    '轉換民國日期為西元日期函數
    Function TDateToADate(ByVal 民國日期 As String) As String
        ' The first three characters are the ROC year and the last six ("/MM/dd") are copied
        ' unchanged, so the input must already be padded as yyy/MM/dd, the form 日期轉換 produces.
        ' Example: year 100 becomes 2011.
        TDateToADate = Format(Val(Left(民國日期, 3)) + 1911, "0000") & Right(民國日期, 6)
    End Function

    '西元日期轉民國日期函數
    Function ADateToTDate(ByVal 西元日期 As String) As String
        ' Reverse of the above: the first four characters are the AD year, so 2011 becomes "100",
        ' and the last six characters are kept.
        ADateToTDate = Format(Val(Left(西元日期, 4)) - 1911, "000") & Right(西元日期, 6)
    End Function

    '轉換關鍵字
    Function RepString(ByVal RepStr As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal, then trims.
        ' Example: "a'b" becomes "a''b".
        RepString = Trim(Replace(RepStr, "'", "''"))
    End Function

    Function LenB(ByVal InputString) As Integer
        ' Counts bytes in the system default encoding, so under a double-byte code page a Chinese
        ' character counts 2; this is the same measure WriteSystemSet uses for its 80-byte limit.
        LenB = System.Text.Encoding.Default.GetBytes(InputString).Length
    End Function

    Function 計算生肖(ByVal 出生年 As String) As String
        計算生肖 = ""
        ' The remainder of the year divided by 12 picks the animal: 1 is 鼠, 2 is 牛, and so on to
        ' 11 狗, with 0 meaning 豬. A year of 0, including any non-numeric input that CVal turns
        ' into 0, returns "".
        If CVal(出生年) Mod 12 = 1 Then 計算生肖 = "鼠"
        If CVal(出生年) Mod 12 = 2 Then 計算生肖 = "牛"
        If CVal(出生年) Mod 12 = 3 Then 計算生肖 = "虎"
        If CVal(出生年) Mod 12 = 4 Then 計算生肖 = "兔"
        If CVal(出生年) Mod 12 = 5 Then 計算生肖 = "龍"
        If CVal(出生年) Mod 12 = 6 Then 計算生肖 = "蛇"
        If CVal(出生年) Mod 12 = 7 Then 計算生肖 = "馬"
        If CVal(出生年) Mod 12 = 8 Then 計算生肖 = "羊"
        If CVal(出生年) Mod 12 = 9 Then 計算生肖 = "猴"
        If CVal(出生年) Mod 12 = 10 Then 計算生肖 = "雞"
        If CVal(出生年) Mod 12 = 11 Then 計算生肖 = "狗"
        If CVal(出生年) Mod 12 = 0 Then 計算生肖 = "豬"
        If CVal(出生年) = 0 Then 計算生肖 = ""
    End Function

    '提供西曆 傳回 陰曆  base on TaiwanLunisolarCalendar 此函式庫版本要求 Dot NET lv2 之後 才可呼叫
    Function GetTwlDate(ByVal SolarDate As Date) As String
        ' TaiwanLunisolarCalendar years are ROC era years, and dates outside the calendar's
        ' supported range raise ArgumentOutOfRangeException.
        Dim tc As New Globalization.TaiwanLunisolarCalendar
        Dim YearValue As Integer = tc.GetYear(SolarDate)
        Dim MonthValue As Integer = tc.GetMonth(SolarDate)
        Dim LeapMonth As Integer = tc.GetLeapMonth(YearValue)
        ' In a leap year the calendar numbers months 1 to 13, the leap month taking the number
        ' right after the month it repeats. The shift maps back to 1 to 12: with GetLeapMonth 7,
        ' month 7 (the leap month) shows as 6 and month 8 as 7.
        If LeapMonth > 0 Then
            If MonthValue = LeapMonth Then
                MonthValue = LeapMonth - 1
            ElseIf MonthValue > LeapMonth Then
                MonthValue = MonthValue - 1
            End If
        End If
        ' Parts are joined without padding, as year-month-day.
        Return YearValue & "-" & MonthValue & "-" & tc.GetDayOfMonth(SolarDate)
    End Function

    '日期轉換函數, 傳入094/2/1 傳回 094/02/01
    Function 日期轉換(ByVal 日期 As String) As String
        ' Splits on the first slash for the year, blanks out everything up to that slash, then
        ' repeats for the month; what remains is the day. Example: "094/2/1" gives 094, 2 and 1,
        ' which are formatted as "094/02/01".
        Dim TmpDate As String = 日期, YearStr As String = "", MonthStr As String = "", DayStr As String = ""
        Dim SlashPosition As Integer = 0
        SlashPosition = InStr(TmpDate, "/")
        YearStr = StrLeft(TmpDate, SlashPosition - 1)
        Dim i As Integer
        For i = 1 To SlashPosition
            ' The Mid statement overwrites the consumed characters with spaces in place, so the
            ' following Trim removes them and the next InStr finds the second slash.
            Mid(TmpDate, i, 1) = " "
        Next
        TmpDate = Trim(TmpDate)

        SlashPosition = InStr(TmpDate, "/")
        MonthStr = StrLeft(TmpDate, SlashPosition - 1)
        For i = 1 To SlashPosition
            Mid(TmpDate, i, 1) = " "
        Next
        TmpDate = Trim(TmpDate)

        DayStr = Trim(TmpDate)
        TmpDate = Format(CVal(YearStr), "000") & "/" & Format(CVal(MonthStr), "00") & "/" & Format(CVal(DayStr), "00")
        Return TmpDate
    End Function

    '輸出中文字數
    Function NtToChina(ByVal NtNumber) As String
        ' DSU maps digits 0 to 9 to their Chinese numerals, DSD maps a digit's position within a
        ' four-digit group to its place word (1 none, 2 拾, 3 佰, 4 仟), and DS maps group numbers 1
        ' to 4 to 元, 萬, 億 and 兆.
        Dim DSU(10), DSD(10) As String, DS(4), TNt As String, DN(4) As String
        Dim i As Integer
        DSU(9) = "玖" : DSD(10) = "拾億"
        DSU(8) = "捌" : DSD(9) = "億"
        DSU(7) = "柒" : DSD(8) = "仟"
        DSU(6) = "陸" : DSD(7) = "佰"
        DSU(5) = "伍" : DSD(6) = "拾"
        DSU(4) = "肆" : DSD(5) = "萬"
        DSU(3) = "參" : DSD(4) = "仟"
        DSU(2) = "貳" : DSD(3) = "佰"
        DSU(1) = "壹" : DSD(2) = "拾"
        DSU(0) = "零" : DSD(1) = ""
        DS(1) = "元" : DS(2) = "萬"
        DS(3) = "億" : DS(4) = "兆"
        ' Zero is handled separately because the group loop would emit no digit words for it.
        If NtNumber = 0 Then
            NtToChina = "零元整"                                                         '值0位數時
        Else
            NtToChina = ""
            i = 0
            ' Str puts a leading space before a positive number; LTrim removes it so that only
            ' digits are counted.
            TNt = LTrim(Str(NtNumber))                                                   '把阿拉伯數字轉為文字
            If Len(TNt) > 4 Then                                                         '如果位數大於4則處理前面0
                ' Left-pads with zeros to a multiple of four digits so the text splits into whole
                ' groups. Example: 12345 becomes "00012345".
                If Len(TNt) Mod 4 > 0 Then TNt = LineString(4 - Len(TNt) Mod 4, "0") & TNt
            Else
                TNt = LineString(4 - Len(TNt), "0") & TNt
            End If
            '開始切割
            Do While Not Len(TNt) = 0
                ' Groups are taken from the right, so DN(1) is the lowest (元) group and i ends as
                ' the highest group number.
                i = i + 1 : DN(i) = Right(TNt, 4)
                TNt = Left(TNt, Len(TNt) - 4)                                            '去除前段相同字串
            Loop
            ' Highest group first. Val drops each group's leading zeros, so the digit loop sees
            ' only significant digits. Example: 10005 splits into "0001" and "0005", giving 壹萬,
            ' then 零伍元, then 整: 壹萬零伍元整.
            For Num As Integer = i To 1 Step -1                                          '從大單位往小單位逐一處理
                TNt = DN(Num)                                                            '取出每個單位的值
                TNt = LTrim(Str(Val(TNt)))                                               '去除掉單位前面的0
                ' A group after the first that starts with zero but is not all zeros gets a 零 for
                ' the gap, which yields the 零 in 壹萬零伍.
                If Num <> i And Mid(DN(Num), 1, 1) = "0" And Not Val(DN(Num)) = 0 Then NtToChina = NtToChina + "零"  '當為第二單位且第1個字為0時，變為零
                For j As Integer = 1 To Len(TNt)
                    If Mid(TNt, j, 1) = "0" Then
                        ' DSU(0) is reassigned before each lookup, so a zero prints 零 only when
                        ' it ends a run of zeros that a digit follows. Example: 1005 gives 壹仟零伍
                        ' and 1010 gives 壹仟零壹拾.
                        If Mid(TNt, j + 1, 1) = "0" Then                             '下一個字也是0時不顯示
                            DSU(0) = "" : NtToChina = NtToChina + DSU(Val(Mid(TNt, j, 1)))
                        Else
                            If j = Len(TNt) Then
                                DSU(0) = "" : NtToChina = NtToChina + DSU(Val(Mid(TNt, j, 1)))  '尾數的0可以跳過
                            Else
                                DSU(0) = "零" : NtToChina = NtToChina + DSU(Val(Mid(TNt, j, 1)))  '第1個字後為零則顯示零
                            End If
                        End If
                    Else
                        ' Len(TNt) - j + 1 is the digit's position counted from the right within
                        ' its group. Example: "2300" gives 貳仟 and 參佰, and the trailing zeros add
                        ' nothing, giving 貳仟參佰.
                        NtToChina = NtToChina + DSU(Val(Mid(TNt, j, 1))) + DSD(Len(TNt) - j + 1)        '所有出現數字  加單位
                    End If
                Next j
                ' A group that is all zeros gets no group word, but 元 is always appended.
                ' Example: 10000 gives 壹萬元整.
                If Num = 1 Or Val(DN(Num)) <> 0 Then NtToChina = NtToChina + DS(Num)
            Next Num
            ' 整 is appended to every result.
            NtToChina = NtToChina + "整"
        End If
    End Function

    '取出年資料中的天干地支
    Function 年份轉天干地支(ByVal 民國日期 As String) As String
        On Error Resume Next                                                            '隱藏發生錯誤
        ' A date field left as an unfilled mask (starting with three underscores) returns ""
        ' before any conversion is tried.
        If Len(民國日期) >= 3 Then
            If StrLeft(民國日期, 3) = "___" Then
                年份轉天干地支 = ""
                Exit Function
            End If
        End If
        ' The ROC date is converted to AD (year plus 1911, keeping "/MM/dd") and parsed by CDate,
        ' which uses the current culture. GetSexagenaryYear follows the lunar year, so a date
        ' before the lunar new year gets the previous year's stem and branch.
        Dim twc As New Globalization.TaiwanLunisolarCalendar()                          '建立農曆
        Dim ADate As Date = Now.AddYears(-1)                                            '設定時間
        Dim CelestialStem As String = "甲乙丙丁戊己庚辛壬癸"                            '天干
        Dim TerrestrialBranch As String = "子丑寅卯辰巳午未申酉戌亥"                   '地支
        Dim 天干, 地支, 日, 年, 月, 閏月 As Integer
        年 = twc.GetSexagenaryYear(CDate(Format(Val(StrLeft(民國日期, 3)) + 1911, "0000") & StrRight(民國日期, 6)))
        天干 = twc.GetCelestialStem(年) - 1
        地支 = twc.GetTerrestrialBranch(年) - 1
        月 = twc.GetMonth(ADate)                   '計算陰曆月份
        閏月 = twc.GetLeapMonth(twc.GetYear(ADate))
        If 閏月 > 0 Then                                                                '處理閏月, 傳回更正數值
            If 月 >= 閏月 Then
                月 = 月 - 1
            End If
        End If
        日 = twc.GetDayOfMonth(ADate)              '計算陰曆日數
        ' Stem and branch are numbered from 1 by the calendar, hence the minus 1 above to index
        ' these zero-based strings; sexagenary year 1 gives 甲子.
        Return CelestialStem(天干) & TerrestrialBranch(地支)
    End Function


    '將WindowsForm轉換為URL可接受資料
    Function UrlConCode(ByVal InputCodeString As String) As String
        '密碼前面3位亂碼補上
        Randomize()                                                             '重新亂數排位
        ' Three random letters come first. Each input character code minus 30 is written in
        ' decimal with at least two digits, and each decimal digit is written as 4 binary bits.
        ' The bit string is cut into 5-bit chunks, and each chunk becomes a random key letter plus
        ' a character offset by the key and the chunk value.
        Dim BaseCode As String = ""                                             '設定基本亂碼
        Dim RndBase As Integer                                                  '亂數基本
        Dim StrCHR As Integer                                                   '設定字串的ASCII值
        '設定單位位置(1-25 A-Z)
        Dim i As Integer
        For i = 1 To 3
            ' Int(25 * Rnd() + 1) lies between 1 and 25, so each prefix letter is between "B" and
            ' "Z".
            StrCHR = Int(25 * Rnd() + 1)                                            '設定作亂數基本值
            BaseCode = BaseCode & Chr(65 + StrCHR)                                  '設定成英文字母
        Next
        '設定編碼規則
        Dim TmpCode As String                                                   '設定暫存變數
        Dim TmpValue As String
        Dim TmpByte As Integer
        Dim j, ValueX As Integer
        UrlConCode = ""                                                         '設定輸出變數
        For i = 1 To Len(InputCodeString)                                       '開始處理問題
            ' Example: "A" (65) gives 35, so the bits are 0011 and 0101. Codes from 30 to 129 give
            ' two decimal digits here.
            TmpValue = Trim(Str(Asc(Mid(InputCodeString, i, 1)) - 30))                      '設定暫存數值記憶體
            If Len(TmpValue) = 1 Then TmpValue = "0" & TmpValue                 '確定字元長度是否足夠
            For ValueX = 1 To Len(TmpValue)                                     '開始取出字串當成單一數字處理
                If Val(Mid(TmpValue, ValueX, 1)) = 0 Then UrlConCode = UrlConCode & "0000"       '當數值=0
                If Val(Mid(TmpValue, ValueX, 1)) = 1 Then UrlConCode = UrlConCode & "0001"       '當數值=1
                If Val(Mid(TmpValue, ValueX, 1)) = 2 Then UrlConCode = UrlConCode & "0010"       '當數值=2
                If Val(Mid(TmpValue, ValueX, 1)) = 3 Then UrlConCode = UrlConCode & "0011"       '當數值=3
                If Val(Mid(TmpValue, ValueX, 1)) = 4 Then UrlConCode = UrlConCode & "0100"       '當數值=4
                If Val(Mid(TmpValue, ValueX, 1)) = 5 Then UrlConCode = UrlConCode & "0101"       '當數值=5
                If Val(Mid(TmpValue, ValueX, 1)) = 6 Then UrlConCode = UrlConCode & "0110"       '當數值=6
                If Val(Mid(TmpValue, ValueX, 1)) = 7 Then UrlConCode = UrlConCode & "0111"       '當數值=7
                If Val(Mid(TmpValue, ValueX, 1)) = 8 Then UrlConCode = UrlConCode & "1000"       '當數值=8
                If Val(Mid(TmpValue, ValueX, 1)) = 9 Then UrlConCode = UrlConCode & "1001"       '當數值=9
                If Val(Mid(TmpValue, ValueX, 1)) = 10 Then UrlConCode = UrlConCode & "1010"       '當數值=10
                If Val(Mid(TmpValue, ValueX, 1)) = 11 Then UrlConCode = UrlConCode & "1011"       '當數值=11
                If Val(Mid(TmpValue, ValueX, 1)) = 12 Then UrlConCode = UrlConCode & "1100"       '當數值=12
                If Val(Mid(TmpValue, ValueX, 1)) = 13 Then UrlConCode = UrlConCode & "1101"       '當數值=13
                If Val(Mid(TmpValue, ValueX, 1)) = 14 Then UrlConCode = UrlConCode & "1110"       '當數值=14
                If Val(Mid(TmpValue, ValueX, 1)) = 15 Then UrlConCode = UrlConCode & "1111"       '當數值=15
            Next
        Next
        ' Pads the bit string with zeros to a multiple of 5. Example: "00110101" (8 bits) becomes
        ' "0011010100", giving chunks 00110 = 6 and 10100 = 20.
        If Len(UrlConCode) Mod 5 > 0 Then UrlConCode = UrlConCode & LineString(5 - Len(UrlConCode) Mod 5, "0")  '確定字元長度是否足夠
        TmpCode = ""                                                            '取出亂數當成基本參考
        For j = 1 To Len(UrlConCode) Step 5                                     '每次處理5個字元
            ' TmpByte is 1 or 2, which picks a lowercase or uppercase key letter, and RndBase lies
            ' between 1 and 25.
            TmpByte = Int(2 * Rnd() + 1)                                            '當亂數在1時為小寫(26個)，當數值在2時為大寫(26個)
            If TmpByte <= 2 Then
                RndBase = Int(25 * Rnd() + 1)
            Else
                RndBase = Int(9 * Rnd() + 1)
            End If
            ' The second character is "0" plus the key offset plus the chunk value (0 to 31), so
            ' it lies between Chr(49) and Chr(104). Example: key "b" (offset 1) with chunk 6 gives
            ' Chr(55), "7".
            If TmpByte = 1 Then TmpCode = TmpCode & Chr(97 + RndBase) & Chr(48 + RndBase + BinToDec(Mid(UrlConCode, j, 5)))      '取出5個字元，前1字元當Key

            If TmpByte = 2 Then TmpCode = TmpCode & Chr(65 + RndBase) & Chr(48 + RndBase + BinToDec(Mid(UrlConCode, j, 5)))      '取出5個字元，前1字元當Key
            If TmpByte = 3 Then TmpCode = TmpCode & Chr(47 + RndBase) & Chr(48 + RndBase + BinToDec(Mid(UrlConCode, j, 5)))      '取出5個字元，前1字元當Key
        Next
        '輸出密碼
        UrlConCode = Trim(BaseCode) & TmpCode
    End Function

    '將URL字串轉換為WindowsForm可接受資料
    Function UrlUnCode(ByVal InputCodeString As String) As String
        '密碼前面3位亂碼取消
        Dim TmpCode As String
        Dim TmpByte As String
        Dim StrCHR1 As String
        Dim StrCHR2 As String
        Dim StrAsc As String
        Dim ValueCode As String
        Dim i As Integer
        Dim BackCode As String
        ' Empty input decodes to "".
        If Len(InputCodeString) = 0 Then
            UrlUnCode = ""                                              '傳回資料
            Exit Function                                               '中止程式
        End If
        ' Blanking the first three characters and trimming drops the random prefix; any other
        ' surrounding spaces go too.
        Mid(InputCodeString, 1, 3) = "   "                               '消去前面3碼亂數
        InputCodeString = Trim(InputCodeString)                                   '取出字串
        TmpCode = ""                                                '設定資料欄位
        StrCHR1 = ""                                                '設定字串1
        UrlUnCode = ""                                              '傳回資料
        ' Characters are read in key-and-value pairs, matching the pairs written by UrlConCode.
        For i = 1 To Len(InputCodeString) Step 2                      '開始取出資料(2碼2碼取出)
            StrAsc = Mid(InputCodeString, i, 2)                         '取出字串代號
            StrCHR1 = Mid(StrAsc, 1, 1)                                 '取出第1字解碼
            StrCHR2 = Mid(StrAsc, 2, 1)                                 '取出第2字解碼
            ' A lone trailing character ends decoding at once and returns a fixed run of "x",
            ' discarding anything already decoded.
            If Trim(StrCHR2) = "" Then                                  '當第2字為空時表示該資料空白，以xx表示
                UrlUnCode = "xxxxxxxxxxxxxxxxxx"                             '輸出xx表示並中止
                GoTo LoopOut
            End If
            ' Each branch subtracts 48 and the key's offset from the second character: a letter's
            ' offset is its distance from "a" or "A", and a digit key uses its code minus 47.
            ' Example: "b7" gives 55 - 1 - 48 = 6, written "06".
            If Val(StrCHR1) > 0 Then                                    '當字串值在1~9時
                ValueCode = Trim(Str(Asc(StrCHR2) - (Asc(StrCHR1) - 47) - 48))        '取出字串的原來數值
                If Len(ValueCode) = 1 Then ValueCode = "0" & ValueCode      '確定字元長度是否足夠
                TmpCode = TmpCode & ValueCode                               '設定代號
            End If
            If Asc(StrCHR1) >= 65 And Asc(StrCHR1) <= 90 Then           '當字串值在65~90時, 為大寫A-Z
                ValueCode = Trim(Str(Asc(StrCHR2) - (Asc(StrCHR1) - 65) - 48))        '取出字串的原來數值
                If Len(ValueCode) = 1 Then ValueCode = "0" & ValueCode      '確定字元長度是否足夠
                TmpCode = TmpCode & ValueCode                               '設定代號
            End If
            If Asc(StrCHR1) >= 97 And Asc(StrCHR1) <= 122 Then          ' 當字串值在97~122時, 為小寫a-z
                ValueCode = Trim(Str(Asc(StrCHR2) - (Asc(StrCHR1) - 97) - 48))        '取出字串的原來數值
                If Len(ValueCode) = 1 Then ValueCode = "0" & ValueCode      '確定字元長度是否足夠
                TmpCode = TmpCode & ValueCode                               '設定代號
            End If
        Next
        '開始設定規則
        BackCode = ""                                               '設定暫存資料
        For i = 1 To Len(TmpCode) Step 2
            ValueCode = Mid(TmpCode, i, 2)                              '抓取資料
            ' Each two-digit value from 1 to 31 is turned back into its 5-bit form by Choose; 0
            ' gives "00000".
            If Val(ValueCode) > 0 Then                                  '當數值=1~31
                TmpByte = Choose(Val(ValueCode), "00001", "00010", "00011", "00100", "00101", "00110", "00111", "01000", "01001", "01010", "01011", "01100", "01101", "01110", "01111", "10000", "10001", "10010", "10011", "10100", "10101", "10110", "10111", "11000", "11001", "11010", "11011", "11100", "11101", "11110", "11111")
            Else
                TmpByte = "00000"                                           '當數值=0(或不在此區間的洩密者)
            End If
            BackCode = BackCode & TmpByte                               '設定記錄
        Next
        '開始解析密碼
        For i = 1 To Len(BackCode) Step 8
            TmpByte = Trim(Mid(BackCode, i, 8))                         '抓取8字元
            If Len(TmpByte) = 8 Then
                StrCHR1 = Mid(TmpByte, 1, 4)                                '第1個數字
                StrCHR2 = Mid(TmpByte, 5, 4)                                '第2個數字
                UrlUnCode = UrlUnCode & Chr(Val(BinToDec(StrCHR1) & BinToDec(StrCHR2)) + 30)        '設定CHR代號
            End If
        Next
LoopOut:                                                        '進入此語法則代表號碼抓取完畢
        '傳回資料
        Return UrlUnCode
    End Function

    '轉換2位元 01~ 31 數值
    Function BinToDec(ByVal DataBin As String)
        ' Reads right to left, doubling the weight at each step; any character other than "1"
        ' counts as 0, and "" gives 0. Example: "10100" is 4 + 16 = 20.
        Dim BinaryNumber As Double = 1
        Dim TotalNum As Double = 0
        Dim TotalSize As Integer
        For TotalSize = Len(DataBin) To 1 Step -1                          '開始解析數字
            If Mid(DataBin, TotalSize, 1) = "1" Then                       '開始換算數值(乘BinaryNumber)
                TotalNum = TotalNum + BinaryNumber                         '符合的話就增加
            End If
            BinaryNumber = BinaryNumber * 2                                '基本倍數速增2倍
        Next
        '輸出資料
        Return TotalNum
    End Function

    '取出系統設定值
    Function GetAdminSystemSet(ByVal 設定名稱 As String, ByVal 預設值 As String) As String
        ' Works like GetSystemSet but with USER_ID fixed to the empty string in the SQL text, so
        ' the setting is shared by every user and only DATA_NOTE is passed as a parameter.
        On Error Resume Next
        GetAdminSystemSet = ""                                                              '先設定為空白
        ' Only one ? placeholder remains, so only the key parameter is added.
        SQL = "SELECT * FROM SYSTEM_DATA WHERE USER_ID = '' AND DATA_NOTE = ?"               '讀取設定資料
        Dim Command As New OleDbCommand(SQL, DataDB)
        Command.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
        Dim DataSet As OleDbDataReader = Command.ExecuteReader
        If DataSet.Read = True Then                                                         '找到記錄後退出
            GetAdminSystemSet = Trim(DataSet("DATA_VALUE"))
            DataSet.Close()
        Else                                                                                '無此項記錄, 自動新增
            DataSet.Close()
            SQL = "INSERT INTO SYSTEM_DATA (USER_ID,DATA_NOTE,DATA_VALUE) " & "VALUES ('',?,?)"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.ExecuteNonQuery()
            GetAdminSystemSet = Trim(預設值)
        End If
    End Function

    '寫入系統設定值
    Function WriteAdminSystemSet(ByVal 設定名稱 As String, ByVal 預設值 As String)
        ' Works like WriteSystemSet on the shared empty-USER_ID rows, with the same 80-byte cut
        ' and the same "" return value.
        WriteAdminSystemSet = ""
        '判斷資料長度
        If Text.Encoding.Default.GetByteCount(預設值) > 80 Then
            預設值 = GetStrLine(預設值, 80, 1)
        End If
        '讀取設定資料
        SQL = "SELECT * FROM SYSTEM_DATA WHERE USER_ID = '' AND DATA_NOTE = ?"
        Dim Command As New OleDbCommand(SQL, DataDB)
        Command.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
        Dim DataSet As OleDbDataReader = Command.ExecuteReader
        If DataSet.Read = True Then
            '更新設定資料
            DataSet.Close()
            ' Value before key, matching the placeholder order in this statement.
            SQL = "UPDATE SYSTEM_DATA SET DATA_VALUE = ? WHERE USER_ID = '' AND DATA_NOTE = ?"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.ExecuteNonQuery()
        Else
            '新增設定資料
            DataSet.Close()
            SQL = "INSERT INTO SYSTEM_DATA (USER_ID,DATA_NOTE,DATA_VALUE) VALUES ('',?,?)"
            Dim Command2 As New OleDbCommand(SQL, DataDB)
            Command2.Parameters.AddWithValue("@DATA_NOTE", Trim(設定名稱))
            Command2.Parameters.AddWithValue("@DATA_VALUE", Trim(預設值))
            Command2.ExecuteNonQuery()
        End If
    End Function

End Module
