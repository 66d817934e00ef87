' Calls each part as a caller would. The era and message tables are the caller's own.
Module Program
    ''' <summary>
    ''' Runs each helper once, in order, the way a calling program would, and prints what comes
    ''' back: two date conversions, an INI write and read, a system log line, a message dialog and a
    ''' title record.
    ''' </summary>
    Sub Main()
        Dim eras As New ClsVariable.TBL_MAS_CALENDER_INFO
        ' Each row gives its first and last day as yyyymmdd and, in chg_year, the western year
        ' before the era's first year. Rows run in date order, and each ends the day before the
        ' next one starts.
        eras.era = {Era("18680908", "19120729", "1867", "M", "明治"), Era("19120730", "19261224", "1911", "T", "大正"),
                    Era("19261225", "19890107", "1925", "S", "昭和"), Era("19890108", "20190430", "1988", "H", "平成"),
                    Era("20190501", "99991231", "2018", "R", "令和")}
        Dim dates As New GL_SLDate
        Dim rtn As Integer
        Dim western As New ClsVariable.YEAR_DATA_INFO
        Dim jp As New ClsVariable.ERA_DATA_INFO With {.era_cd = "H", .jp_year = "5", .month_Renamed = "4", .day_Renamed = "1"}
        ' The first argument is how many era rows to search, here all 5. The tests expect H5/4/1
        ' to become 1988 + 5 = 1993, printed as "1993年4月1日".
        dates.EraToYear_normal(5, eras, jp, western, rtn)
        Console.WriteLine("H5/4/1 -> " & western.year_dat)
        western = New ClsVariable.YEAR_DATA_INFO With {.year_Renamed = "2020", .month_Renamed = "5", .day_Renamed = "1"}
        ' 2020/5/1 is on or after the R row's start of 20190501, so its era year is 2020 - 2018 =
        ' 2, which gives "令和2年5月1日".
        dates.YearToEra_normal(5, eras, western, jp, rtn)
        Console.WriteLine("2020/5/1 -> " & jp.era_dat)

        Dim common As New fentaRio.GL_CommonVB6
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "fentaRio-example")
        ' CreateDirectory does nothing if the folder already exists, so a second run does not fail
        ' here.
        IO.Directory.CreateDirectory(folder)
        Dim ini As String = IO.Path.Combine(folder, "example.ini")
        Dim value As String = Nothing
        common.WriteIniVB6(ini, "Example", "Greeting", "hello")
        common.GetIniVB6(ini, "Example", "Greeting", value)
        Console.WriteLine("INI [Example] Greeting = " & value)

        Dim log As String = IO.Path.Combine(folder, "system.log")
        Dim text As String = Nothing
        ' WriteSystemLogVB6 appends a line on each call, so the old log is deleted first. The text
        ' read back then holds only this run's line, and File.Delete does not throw when the file
        ' is absent.
        IO.File.Delete(log)
        common.WriteSystemLogVB6(log, 4, "1100000000", "example started")
        common.GetTextFileVB6(log, text)
        ' GetTextFileVB6 ends every line it returns with CrLf, so Write is used instead of
        ' WriteLine.
        Console.Write("system log: " & text)

        Dim messages As New ClsVariable.TBL_SYSMSG_INFO
        ' Every field ends in a NULL because the lookup compares the code only up to the first
        ' NULL.
        messages.Msg = {New ClsVariable.TBL_CLS_SYSMSG With {.Msg_Cd = "I001" & vbNullChar, .Msg_Lbl = "04" & vbNullChar,
                        .Sys_Msg1 = "XXXX件を登録しました。" & vbNullChar, .Sys_Msg2 = "XXXX件登録" & vbNullChar}}
        Dim button As Short
        ' The fourth argument, "3", replaces XXXX in the message text. The 1 is the number of
        ' table rows to search. The call waits for the dialog to close, and button then holds the
        ' result value of the button that was pressed.
        common.DispMsgBoxVB6("Example", log, "I001", "3", "", "", 1, messages, button)
        Console.WriteLine("dialog answered: " & button)

        Dim title As New kj_HokensyaMenu_v24.clsTitleData With {.Value = "保険者メニュー", .CenterX = 320, .CenterY = 40,
            .FontName = "MS Gothic", .FontSize = 18, .FontStyle = Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic,
            .VerticalWriting = False, .StartPoint_Hor = 12}
        ' VerticalWriting is False, so the horizontal start point is the one printed.
        Console.WriteLine($"title: {title.Value} at ({title.CenterX}, {title.CenterY}), {title.FontName} {title.FontSize} {title.FontStyle}, " &
                          If(title.VerticalWriting, $"vertical from {title.StartPoint_Ver}", $"horizontal from {title.StartPoint_Hor}"))
    End Sub

    Private Function Era(start As String, finish As String, chg As String, cd As String, name As String) As ClsVariable.TBL_CLS_ERA
        Return New ClsVariable.TBL_CLS_ERA With {.start_date = start, .end_date = finish, .chg_year = chg, .output_cd = cd, .era_name = name}
    End Function
End Module
