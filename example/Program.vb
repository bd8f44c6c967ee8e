'範例: 以設定資料表存取一個使用者(或管理者)設定值, 用法: example <資料庫檔> <使用者代號> <設定名稱> [設定值]
Module Program
    ''' <summary>
    ''' Exit code 1 means too few arguments; the fourth one, the value to write, is optional.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("用法: example <資料庫檔> <使用者代號, 管理者為 """"> <設定名稱> [設定值]")
            Return 1
        End If
        '開啟資料庫並建立設定資料表
        conn = "Data Source=" & args(0)
        ' conn and DataDB are shared module state, and the setting functions work through DataDB,
        ' so it must be open and the schema applied before any of them is called.
        DataDB = New OleDbConnection(conn)
        DataDB.Open()
        Dim Schema As New OleDbCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SYSTEM_DATA.sql")), DataDB)
        Schema.ExecuteNonQuery()
        使用者代號 = args(1)
        '有設定值時寫入, 再讀回(未設定時以預設值建立)
        If 使用者代號 = "" Then
            If args.Length > 3 Then WriteAdminSystemSet(args(2), args(3))
            Console.WriteLine(args(2) & " = " & GetAdminSystemSet(args(2), "未設定"))
        Else
            If args.Length > 3 Then WriteSystemSet(args(2), args(3))
            Console.WriteLine(args(2) & " = " & GetSystemSet(args(2), "未設定"))
        End If
        Return 0
    End Function
End Module
