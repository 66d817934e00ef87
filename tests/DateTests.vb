''' <summary>
''' Checks the GL_SLDate conversions between era dates and western dates against the same five-row
''' era table as the example. Each call takes the number of rows to search, the table, an input
''' record and an output record, and most calls also fill in a return code. The tests assert the
''' Boolean result, the code, and the output fields. Negative codes say which part of the input
''' failed, and the expected numbers below are traced through the table's start dates and chg_year
''' values.
''' </summary>
Public Class DateTests
    Private ReadOnly _date As New GL_SLDate
    Private ReadOnly _eras As New ClsVariable.TBL_MAS_CALENDER_INFO With {.era = {
        Era("18680908", "19120729", "1867", "M", "明治"), Era("19120730", "19261224", "1911", "T", "大正"),
        Era("19261225", "19890107", "1925", "S", "昭和"), Era("19890108", "20190430", "1988", "H", "平成"),
        Era("20190501", "99991231", "2018", "R", "令和")}}

    Private Shared Function Era(start As String, finish As String, chg As String, cd As String, name As String) As ClsVariable.TBL_CLS_ERA
        Return New ClsVariable.TBL_CLS_ERA With {.start_date = start, .end_date = finish, .chg_year = chg, .output_cd = cd, .era_name = name}
    End Function

    ''' <summary>
    ''' The day defaults to "1" because the age checks only compare years and months.
    ''' </summary>
    Private Shared Function EraDate(cd As String, year As String, month As String, Optional day As String = "1") As ClsVariable.ERA_DATA_INFO
        Return New ClsVariable.ERA_DATA_INFO With {.era_cd = cd, .jp_year = year, .month_Renamed = month, .day_Renamed = day}
    End Function

    <Fact>
    Public Sub EraToYear_normal_ConvertsEraDate()
        Dim western As New ClsVariable.YEAR_DATA_INFO
        Dim rtn As Integer = 99

        ' H is the fourth row, with chg_year 1988, so Heisei 5 becomes 1993. year_dat has no zero
        ' padding, as in "4月1日".
        Assert.True(_date.EraToYear_normal(5, _eras, EraDate("H", "5", "4", "1"), western, rtn))
        Assert.Equal(0, rtn)
        Assert.Equal("1993", western.year_Renamed)
        Assert.Equal("1993年4月1日", western.year_dat)
    End Sub

    ''' <summary>
    ''' -1 means the era code is unknown. -2 means the year is not a whole number, or the date is
    ''' past the era's end (H31/5/1 comes after 20190430). -3 means the month is out of range. -4
    ''' means the day is not valid for that month, as with February 30 or day 32.
    ''' </summary>
    <Theory>
    <InlineData("X", "5", "4", "1", -1)>
    <InlineData("H", "31", "5", "1", -2)>
    <InlineData("H", "5", "2", "30", -4)>
    <InlineData("H", "x", "4", "1", -2)>
    <InlineData("H", "1.5", "4", "1", -2)>
    <InlineData("H", "5", "13", "1", -3)>
    <InlineData("H", "5", "4", "32", -4)>
    Public Sub EraToYear_normal_ReportsWhyItFails(cd As String, year As String, month As String, day As String, expected As Integer)
        ' The output starts as "stale" to show that a failed call clears year_dat to "".
        Dim western As New ClsVariable.YEAR_DATA_INFO With {.year_dat = "stale"}
        Dim rtn As Integer

        Assert.False(_date.EraToYear_normal(5, _eras, EraDate(cd, year, month, day), western, rtn))
        Assert.Equal(expected, rtn)
        Assert.Equal("", western.year_dat)
    End Sub

    <Fact>
    Public Sub EraToYear_normal_SmallTableReportsRangeErrorsAsMinusOne()
        Dim rtn As Integer
        ' When only 3 rows are searched, month 13 in S gives -1, not the -3 it gives when all 5
        ' rows are searched.
        Assert.False(_date.EraToYear_normal(3, _eras, EraDate("S", "5", "13"), New ClsVariable.YEAR_DATA_INFO, rtn))
        Assert.Equal(-1, rtn)
    End Sub

    ''' <summary>
    ''' 2020 - 2018 = 2 for R. 1989/1/7 is S's last day, so the year is 1989 - 1925 = 64. The next
    ''' day starts H at year 1, which is written as the digit 1.
    ''' </summary>
    <Theory>
    <InlineData("2020", "5", "1", "R", "2", "令和2年5月1日")>
    <InlineData("1989", "1", "7", "S", "64", "昭和64年1月7日")>
    <InlineData("1989", "1", "8", "H", "1", "平成1年1月8日")>
    Public Sub YearToEra_normal_ConvertsWesternDate(year As String, month As String, day As String, cd As String, jpYear As String, expected As String)
        Dim jp As New ClsVariable.ERA_DATA_INFO
        Dim rtn As Integer = 99

        Assert.True(_date.YearToEra_normal(5, _eras, New ClsVariable.YEAR_DATA_INFO With {.year_Renamed = year, .month_Renamed = month, .day_Renamed = day}, jp, rtn))
        Assert.Equal(0, rtn)
        Assert.Equal(cd, jp.era_cd)
        Assert.Equal(jpYear, jp.jp_year)
        Assert.Equal(expected, jp.era_dat)
    End Sub

    ''' <summary>
    ''' A year before M's start, February 29 in 2019, and a month with a leading space all give -1.
    ''' Only a month with a letter gives -2.
    ''' </summary>
    <Theory>
    <InlineData("1800", "1", "1", -1)>
    <InlineData("2019", "2", "29", -1)>
    <InlineData("2020", " 1", "1", -1)>
    <InlineData("2020", "a", "1", -2)>
    Public Sub YearToEra_normal_ReportsWhyItFails(year As String, month As String, day As String, expected As Integer)
        Dim jp As New ClsVariable.ERA_DATA_INFO
        Dim rtn As Integer

        Assert.False(_date.YearToEra_normal(5, _eras, New ClsVariable.YEAR_DATA_INFO With {.year_Renamed = year, .month_Renamed = month, .day_Renamed = day}, jp, rtn))
        Assert.Equal(expected, rtn)
        Assert.Equal("", jp.era_dat)
    End Sub

    <Theory>
    <InlineData("R", "2", "3", 39)>
    <InlineData("R", "2", "4", 40)>
    <InlineData("R", "0", "5", 38)>
    Public Sub ConvToAge1_CountsFullYears(cd As String, year As String, month As String, expected As Integer)
        Dim age As Integer
        Dim rtn As Integer = 99

        ' The birth date S55/4 is April 1980. Against March 2020 the age is 39, because the birth
        ' month has not come yet. Against April 2020 it is 40, since reaching the same month
        ' counts as a full year. R0/5 is May 2018, giving 38.
        Assert.True(_date.ConvToAge1(5, _eras, EraDate("S", "55", "4"), EraDate(cd, year, month), age, rtn))
        Assert.Equal(0, rtn)
        Assert.Equal(expected, age)
    End Sub

    ''' <summary>
    ''' Year 0 and S65 (1990, after S ends) give -3. An unknown code gives -1. A negative target
    ''' year, or a target before the birth date, gives -6. Month 0 gives -3.
    ''' </summary>
    <Theory>
    <InlineData("S", "0", "4", "R", "2", "4", -3)>
    <InlineData("S", "65", "4", "R", "2", "4", -3)>
    <InlineData("X", "55", "4", "R", "2", "4", -1)>
    <InlineData("S", "55", "4", "R", "-1", "4", -6)>
    <InlineData("R", "2", "4", "S", "55", "4", -6)>
    <InlineData("S", "55", "4", "R", "2", "0", -3)>
    Public Sub ConvToAge1_ReportsWhyItFails(birthCd As String, birthYear As String, birthMonth As String, cd As String, year As String, month As String, expected As Integer)
        Dim age As Integer = 99
        Dim rtn As Integer

        Assert.False(_date.ConvToAge1(5, _eras, EraDate(birthCd, birthYear, birthMonth), EraDate(cd, year, month), age, rtn))
        Assert.Equal(expected, rtn)
        ' age starts at 99 to show that a failed call resets it to 0.
        Assert.Equal(0, age)
    End Sub

    ''' <summary>
    ''' This method takes the era array directly and returns the code. With flg 1 it checks the
    ''' era's range by month only, so January of H1 passes even though H starts on January 8. With
    ''' flg 0, H0 gives 1988 and S70 gives 1995 without a range check. With flg 1, S70 fails with
    ''' -2.
    ''' </summary>
    <Theory>
    <InlineData("H", "1", "1", 1, 0, "1989")>
    <InlineData("H", "0", "1", 0, 0, "1988")>
    <InlineData("S", "70", "1", 0, 0, "1995")>
    <InlineData("S", "70", "1", 1, -2, Nothing)>
    <InlineData("X", "1", "1", 1, -1, Nothing)>
    <InlineData("H", "5", "13", 1, -4, Nothing)>
    Public Sub EraToYearNoDay_ChecksRangeByMonth(cd As String, year As String, month As String, flg As Integer, expected As Integer, westernYear As String)
        Dim western As New ClsVariable.YEAR_DATA_INFO

        Assert.Equal(expected, _date.EraToYearNoDay(5, _eras.era, EraDate(cd, year, month), western, flg))
        ' When the call fails, year_Renamed stays Nothing.
        Assert.Equal(westernYear, western.year_Renamed)
    End Sub

    ''' <summary>
    ''' "0" gives 0, "-1" and "1 " both give -1, and a letter gives -2.
    ''' </summary>
    <Theory>
    <InlineData("0", 0)>
    <InlineData("-1", -1)>
    <InlineData("1 ", -1)>
    <InlineData("a", -2)>
    Public Sub ToYearValue2_AllowsZero(year As String, expected As Integer)
        Assert.Equal(expected, _date.ToYearValue2(year))
    End Sub
End Class
