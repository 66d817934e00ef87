' Converts dates between era form (era code, era year, month, day) and Gregorian form using an era
' table supplied by the caller, and computes an age from two era year-month values. Each table
' entry gives a start and end date as yyyymmdd text, an era code, a name and an offset year that,
' added to the era year, yields the Gregorian year. EraToYear_normal and YearToEra_normal check
' each field with the ToYearValue/ToMonthValue/ToDayValue helpers before searching the table.
' ConvToAge1 checks its inputs the same way, converts both dates through EraToYearNoDay at month
' precision, then subtracts. The class holds no state, and the public converters report through a
' Boolean, an output code and, on failure, blanked output fields.
Option Strict Off
Imports System

Public Class GL_SLDate

    ''' <summary>
    ''' 【使用関数】
    ''' </summary>
    ''' <param name="i_lngCalNum">[IN]元号テーブル数</param>
    ''' <param name="i_udtCalTbl">[IN]元号テーブル</param>
    ''' <param name="i_udtEraDataTbl">[IN]元号情報</param>
    ''' <param name="o_udtYearDataTbl">[OUT]西暦情報</param>
    ''' <param name="o_lngRtnCd">[OUT]戻り値</param>
    ''' <returns></returns>
    ''' <remarks>元号→西暦変換</remarks>
    Public Function EraToYear_normal(ByRef i_lngCalNum As Integer, ByRef i_udtCalTbl As ClsVariable.TBL_MAS_CALENDER_INFO, ByRef i_udtEraDataTbl As ClsVariable.ERA_DATA_INFO, _
                                     ByRef o_udtYearDataTbl As ClsVariable.YEAR_DATA_INFO, ByRef o_lngRtnCd As Integer) As Boolean
        ' Stays False unless every step succeeds; each failure throws into the local Catch, which
        ' sets the output code and leaves this False.
        EraToYear_normal = False
        Dim lngStart As Integer = 0
        Dim lngEnd As Integer = 0
        Dim lngCalYear As Integer = 0
        Dim lngRtnCd As Long = 0
        Dim i As Integer = 0
        Dim lngYear As Integer = 0
        Try
            '入力チェック
            '============================================================================================

            Dim intChkYear As Integer = ToYearValue(i_udtEraDataTbl.jp_year)
            If intChkYear < 0 Then
                If intChkYear = -2 Then
                    lngRtnCd = -2
                Else
                    ' A year of -1 (space, or below 1) gives code -1 when the table has fewer than
                    ' 4 entries and -2 otherwise; a non-numeric year always gives -2. Example:
                    ' table count 5, year "0" gives -2.
                    lngRtnCd = If(i_lngCalNum < 4, -1, -2)
                End If
                Throw New Exception("日付(年)として妥当ではありません")
            End If
            Dim intChkMonth As Integer = ToMonthValue(i_udtEraDataTbl.month_Renamed)
            If intChkMonth < 0 Then
                If intChkMonth = -2 Then
                    lngRtnCd = -2
                Else
                    ' Same rule for the month, but with 4 or more entries the code is -3.
                    lngRtnCd = If(i_lngCalNum < 4, -1, -3)
                End If
                Throw New Exception("日付(月)として妥当ではありません")
            End If
            Dim intChkDay As Integer = ToDayValue(i_udtEraDataTbl.day_Renamed)
            If intChkDay < 0 Then
                If intChkDay = -2 Then
                    lngRtnCd = -2
                Else
                    ' Same rule for the day, giving -4 with 4 or more entries.
                    lngRtnCd = If(i_lngCalNum < 4, -1, -4)
                End If
                Throw New Exception("日付(日)として妥当ではありません")
            End If

            ' Preset so that, if no entry carries the era code, the check after the loop fails
            ' with -1.
            lngRtnCd = -1

            For i = 0 To i_lngCalNum - 1
                ' Start and end are parsed for every entry visited, even entries with another
                ' code, so non-numeric dates there raise an exception that the Catch reports with
                ' code -1.
                lngStart = System.Int32.Parse(i_udtCalTbl.era(i).start_date)    '開始年月日
                lngEnd = System.Int32.Parse(i_udtCalTbl.era(i).end_date)        '終了年月日
                ' The first entry whose code matches decides the result; the loop either exits or
                ' throws inside this branch, so later entries with the same code are never tried.
                If i_udtEraDataTbl.era_cd.Equals(i_udtCalTbl.era(i).output_cd) Then
                    ' Example: offset year 1988, era year "5", month "3", day "10" gives year 1993
                    ' and yyyymmdd 19930310.
                    lngYear = System.Int32.Parse(i_udtCalTbl.era(i).chg_year) + System.Int32.Parse(i_udtEraDataTbl.jp_year)  '西暦年計算値
                    lngCalYear = (lngYear * 10000) + (System.Int32.Parse(i_udtEraDataTbl.month_Renamed) * 100) + System.Int32.Parse(i_udtEraDataTbl.day_Renamed) 'yyyymmdd形式
                    ' The range is inclusive at both ends; a date outside it fails with -2.
                    If lngCalYear >= lngStart AndAlso lngCalYear <= lngEnd Then
                        Dim datDate As System.DateTime
                        ' The field checks accept any day up to 31, so this full parse, which
                        ' follows the current culture, is what rejects dates such as February 30,
                        ' giving -4.
                        If System.DateTime.TryParse(String.Format("{0}/{1}/{2}", lngYear.ToString, _
                           System.Int32.Parse(i_udtEraDataTbl.month_Renamed).ToString("00"), _
                           System.Int32.Parse(i_udtEraDataTbl.day_Renamed).ToString("00")), datDate) = False Then
                            lngRtnCd = -4
                            Throw New Exception("日付として妥当ではありません")
                        End If
                        o_udtYearDataTbl.year_Renamed = lngYear.ToString()              '西暦年
                        ' Month and day keep their input text with null characters removed (so
                        ' "03" stays "03"), while year_dat below uses the parsed numbers.
                        o_udtYearDataTbl.month_Renamed = i_udtEraDataTbl.month_Renamed.Replace(vbNullChar, String.Empty)      '月
                        o_udtYearDataTbl.day_Renamed = i_udtEraDataTbl.day_Renamed.Replace(vbNullChar, String.Empty)         '日
                        ' Example: 1993, "03", "10" gives "1993年3月10日".
                        o_udtYearDataTbl.year_dat = $"{o_udtYearDataTbl.year_Renamed}年{System.Int32.Parse(o_udtYearDataTbl.month_Renamed)}月{System.Int32.Parse(o_udtYearDataTbl.day_Renamed)}日"
                        lngRtnCd = 0
                        Exit For
                    Else
                        lngRtnCd = -2
                        Throw New Exception("元号基準日の範囲外です")
                    End If
                End If
            Next

            If Not lngRtnCd = 0 Then
                Throw New Exception("該当する元号が見つかりませんでした")
            End If
            '============================================================================================
            o_lngRtnCd = lngRtnCd
            EraToYear_normal = True
        Catch ex As Exception
            ' Exceptions of any kind, including failed Int32.Parse calls, end here; the output
            ' code is whatever was last set and every output field, reserved1 included, is
            ' cleared.
            Console.WriteLine("GL_ERR:" + ex.StackTrace.Trim())
            Console.WriteLine("GL_ERR:" + ex.Message.Trim())
            o_lngRtnCd = lngRtnCd
            o_udtYearDataTbl.year_Renamed = ""
            o_udtYearDataTbl.month_Renamed = ""
            o_udtYearDataTbl.day_Renamed = ""
            o_udtYearDataTbl.year_dat = ""
            o_udtYearDataTbl.reserved1 = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' 【使用関数】
    ''' </summary>
    ''' <param name="i_lngCalNum">[IN]元号テーブル数</param>
    ''' <param name="i_udtCalTbl">[IN]元号テーブル</param>
    ''' <param name="i_udtYearDataTbl">[IN]西暦情報</param>
    ''' <param name="o_udtEraDataTbl">[OUT]元号情報</param>
    ''' <param name="o_lngRtnCd">[OUT]戻り値</param>
    ''' <returns></returns>
    ''' <remarks>西暦→元号変換</remarks>
    Public Function YearToEra_normal(ByRef i_lngCalNum As Integer, ByRef i_udtCalTbl As ClsVariable.TBL_MAS_CALENDER_INFO, ByRef i_udtYearDataTbl As ClsVariable.YEAR_DATA_INFO,
                                     ByRef o_udtEraDataTbl As ClsVariable.ERA_DATA_INFO, ByRef o_lngRtnCd As Integer) As Boolean
        YearToEra_normal = False
        Dim lngCalYear As Integer = 0
        Dim lngStart As Integer = 0
        Dim lngEnd As Integer = 0
        Dim lngEraYear As Integer = 0
        Dim lngRtnCd As Long = 0
        Dim lngYear As Integer = 0
        Dim i As Integer = 0

        Try
            lngRtnCd = 0
            lngCalYear = 0
            lngYear = 0

            '入力チェック
            '=========================================================================
            Dim intChkYear As Integer = ToYearValue(i_udtYearDataTbl.year_Renamed)
            If intChkYear < 0 Then
                ' Unlike EraToYear_normal, the checker's -1 or -2 is passed through unchanged,
                ' whatever the table count.
                lngRtnCd = intChkYear
                Throw New Exception("日付(年)として妥当ではありません")
            End If
            Dim intChkMonth As Integer = ToMonthValue(i_udtYearDataTbl.month_Renamed)
            If intChkMonth < 0 Then
                lngRtnCd = intChkMonth
                Throw New Exception("日付(月)として妥当ではありません")
            End If
            Dim intChkDay As Integer = ToDayValue(i_udtYearDataTbl.day_Renamed)
            If intChkDay < 0 Then
                lngRtnCd = intChkDay
                Throw New Exception("日付(日)として妥当ではありません")
            End If
            Dim datDate As System.DateTime
            ' The fields are checked as a real calendar date before the table is searched, so an
            ' impossible date fails with -1 even if an era would cover it.
            If System.DateTime.TryParse(String.Format("{0}/{1}/{2}", intChkYear.ToString, _
               intChkMonth.ToString("00"), _
               intChkDay.ToString("00")), datDate) = False Then
                lngRtnCd = -1
                Throw New Exception("日付として妥当ではありません")
            End If
            ' Only a negative count is rejected here; a count of 0 passes and ends in the no-match
            ' error with -1.
            If i_lngCalNum < 0 Then
                lngRtnCd = -1
                Throw New Exception("元号情報がありません")
            End If

            '入力日付
            lngCalYear = (System.Int32.Parse(i_udtYearDataTbl.year_Renamed) * 10000) + (System.Int32.Parse(i_udtYearDataTbl.month_Renamed) * 100) + System.Int32.Parse(i_udtYearDataTbl.day_Renamed)
            lngRtnCd = -1
            ' Entries are scanned in table order and the first inclusive range holding the date
            ' wins, so with overlapping ranges the earlier entry is used.
            For i = 0 To i_lngCalNum - 1
                lngStart = System.Int32.Parse(i_udtCalTbl.era(i).start_date)  '開始年月日
                lngEnd = System.Int32.Parse(i_udtCalTbl.era(i).end_date)      '終了年月日
                If lngCalYear >= lngStart AndAlso lngCalYear <= lngEnd Then
                    ' The era's first Gregorian year comes from the leading digits of its start
                    ' date, e.g. 19890108 gives 1989; the offset-year field is not used in this
                    ' direction.
                    lngEraYear = System.Int32.Parse(Math.Floor(lngStart / 10000).ToString()) '元号年計算値
                    o_udtEraDataTbl.era_cd = i_udtCalTbl.era(i).output_cd.Replace(vbNullChar, String.Empty)    '元号記号
                    ' The first Gregorian year of the era counts as era year 1: year 2020 with
                    ' start year 2019 gives 2020 - 2018 = 2.
                    Dim yearDiff As Integer = (System.Int32.Parse(i_udtYearDataTbl.year_Renamed) - (lngEraYear - 1))
                    o_udtEraDataTbl.jp_year = CStr(yearDiff) '和暦年
                    o_udtEraDataTbl.month_Renamed = i_udtYearDataTbl.month_Renamed.Replace(vbNullChar, String.Empty)     '月
                    o_udtEraDataTbl.day_Renamed = i_udtYearDataTbl.day_Renamed.Replace(vbNullChar, String.Empty)         '日
                    ' Joins the era name, with null characters removed, to the era year and the
                    ' unpadded month and day.
                    o_udtEraDataTbl.era_dat = $"{i_udtCalTbl.era(i).era_name.Replace(vbNullChar, String.Empty)}{o_udtEraDataTbl.jp_year}年{System.Int32.Parse(o_udtEraDataTbl.month_Renamed)}月{System.Int32.Parse(o_udtEraDataTbl.day_Renamed)}日"
                    lngRtnCd = 0
                    Exit For
                End If
            Next
            '=========================================================================
            If Not lngRtnCd = 0 Then
                Throw New Exception("該当する元号が見つかりませんでした")
            End If

            o_lngRtnCd = lngRtnCd
            YearToEra_normal = True
        Catch ex As Exception
            ' On failure the code is whatever was set before the throw and every era output field,
            ' reserved1 included, is cleared.
            Console.WriteLine("GL_ERR:" + ex.StackTrace.Trim())
            Console.WriteLine("GL_ERR:" + ex.Message.Trim())
            o_lngRtnCd = lngRtnCd
            o_udtEraDataTbl.era_cd = ""
            o_udtEraDataTbl.jp_year = ""
            o_udtEraDataTbl.month_Renamed = ""
            o_udtEraDataTbl.day_Renamed = ""
            o_udtEraDataTbl.era_dat = ""
            o_udtEraDataTbl.reserved1 = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' 【使用関数】
    ''' </summary>
    ''' <param name="i_lngCalNum">[IN]元号数</param>
    ''' <param name="i_udtCalTbl">[IN]元号配列</param>
    ''' <param name="i_udtEraDataTblBirth">[IN]誕生日</param>
    ''' <param name="i_udtEraDataTblStandard">[IN]基準日</param>
    ''' <param name="o_lngAge">[OUT]年齢</param>
    ''' <param name="o_lngRtnCd">[OUT]戻り値</param>
    ''' <returns>成否(TRUE:成功 FALSE:失敗)</returns>
    ''' <remarks>元号(YYYYMM)の誕生日と基準日から年齢算出</remarks>
    Public Function ConvToAge1(ByRef i_lngCalNum As Integer, ByRef i_udtCalTbl As ClsVariable.TBL_MAS_CALENDER_INFO, ByRef i_udtEraDataTblBirth As ClsVariable.ERA_DATA_INFO, ByRef i_udtEraDataTblStandard As ClsVariable.ERA_DATA_INFO, ByRef o_lngAge As Integer, ByRef o_lngRtnCd As Integer) As Boolean
        '初期化
        o_lngRtnCd = 0                  'エラー戻し値(正常戻り値0正常)
        ' Reset first so that any failure leaves the age at 0.
        o_lngAge = 0                     '年齢

        ' Filled by EraToYearNoDay, which sets only the year and month.
        Dim udtYearBirth As ClsVariable.YEAR_DATA_INFO   '西暦1(誕生日)用

        Dim udtYearStandard As ClsVariable.YEAR_DATA_INFO   '西暦2(基準日)用

        Dim lngYmdBirth As Integer      '誕生日を西暦変換(YYYYMM)
        Dim lngYmdStandard As Integer   '基準日を西暦変換(YYYYMM)
        Dim lngAge As Integer          '年齢を作成
        Dim intChkbirth, intChkStandard As Integer

        Try
            '元号数エラー
            If (i_lngCalNum < 0) Then
                ' Only a negative count is rejected; a count of 0 later fails inside
                ' EraToYearNoDay with -1.
                o_lngRtnCd = -1
                Throw New Exception("元号情報がありません")
            End If

            Dim udtEraBirth As ClsVariable.ERA_DATA_INFO = i_udtEraDataTblBirth
            Dim udtEraStandard As ClsVariable.ERA_DATA_INFO = i_udtEraDataTblStandard

            '誕生日の初期化
            With udtEraBirth
                '年
                If .jp_year = " " Then
                    ' A lone space becomes empty, which then fails the numeric test in the
                    ' checker.
                    .jp_year = String.Empty
                End If
                intChkbirth = ToYearValue(.jp_year)
                ' The birth year must be at least 1; either checker error code leads to -3.
                If intChkbirth <= 0 Then
                    o_lngRtnCd = -3
                    Throw New Exception("日付(生年月日：年)として妥当ではありません")
                End If
                '月
                If .month_Renamed = " " Then
                    .month_Renamed = String.Empty
                End If
                intChkbirth = ToMonthValue(.month_Renamed)
                ' The birth month must be 1 to 12, else -3; the birth day is never read.
                If intChkbirth < 0 Then
                    o_lngRtnCd = -3
                    Throw New Exception("日付(生年月日：月)として妥当ではありません")
                End If
                '日
                '日は考慮しないため2011/03/30
            End With

            '基準日の初期化
            With udtEraStandard
                '年
                If .jp_year = " " Then
                    .jp_year = String.Empty
                End If
                ' The reference year uses the variant that accepts 0; any failure gives -6.
                intChkStandard = ToYearValue2(.jp_year)
                If intChkStandard < 0 Then
                    o_lngRtnCd = -6
                    Throw New Exception("日付(基準年月日：年)として妥当ではありません")
                End If
                '月
                If .month_Renamed = " " Then
                    .month_Renamed = String.Empty
                End If
                intChkStandard = ToMonthValue(.month_Renamed)
                If intChkStandard < 0 Then
                    ' A bad reference month also gives -3, the same code as the birth fields.
                    o_lngRtnCd = -3
                    Throw New Exception("日付(基準年月日：月)として妥当ではありません")
                End If
                '日
                '日は考慮しないため2011/03/30
            End With

            '誕生日から西暦変換
            intChkbirth = EraToYearNoDay(i_lngCalNum, i_udtCalTbl.era, udtEraBirth, udtYearBirth, 1)
            If intChkbirth <> 0 Then
                o_lngRtnCd = If(intChkbirth = -2, -3, intChkbirth)
                Throw New Exception("生年月日を西暦に変換できませんでした")
            End If

            '基準年月日
            intChkStandard = EraToYearNoDay(i_lngCalNum, i_udtCalTbl.era, udtEraStandard, udtYearStandard, 0)
            If intChkStandard <> 0 Then
                o_lngRtnCd = intChkStandard
                Throw New Exception("基準年月日を西暦に変換できませんでした")
            End If

            '西暦から年齢を計算

            lngYmdBirth = (System.Int32.Parse(udtYearBirth.year_Renamed) * 100) + System.Int32.Parse(udtYearBirth.month_Renamed)
            lngYmdStandard = (System.Int32.Parse(udtYearStandard.year_Renamed) * 100) + System.Int32.Parse(udtYearStandard.month_Renamed)
            '誕生日比較
            If (lngYmdBirth > lngYmdStandard) Then
                o_lngRtnCd = -6
                Throw New Exception("生年月日と基準年月日が逆転しています")
            End If
            ' Days are ignored: birth 1990/04 with reference 2020/03 gives 30 - 1 = 29, and with
            ' reference 2020/04 gives 30.
            lngAge = System.Int32.Parse(udtYearStandard.year_Renamed) - System.Int32.Parse(udtYearBirth.year_Renamed)
            If (System.Int32.Parse(udtYearStandard.month_Renamed) < System.Int32.Parse(udtYearBirth.month_Renamed)) Then
                '誕生月が基準月より大きい場合、1年減算
                lngAge = lngAge - 1
            End If
            'パラメータへの引渡し
            o_lngAge = lngAge

            ConvToAge1 = True
        Catch ex As Exception
            ' The output code is not reset here, so an exception without an earlier code, such as
            ' a parse failure, returns False with code 0.
            Console.WriteLine("GL_ERR:" + ex.StackTrace.Trim())
            Console.WriteLine("GL_ERR:" + ex.Message.Trim())
            o_lngAge = 0
            ConvToAge1 = False
        End Try
    End Function

    ''' <summary>
    ''' 日付(年)チェック(共通)
    ''' </summary>
    ''' <param name="year"></param>
    ''' <returns>0以上の場合、引数で渡された日付
    '''          0未満の場合、エラー
    '''          -1：スペース等のスペース入力
    '''          -2：数値入力異常</returns>
    ''' <remarks>
    ''' 日付チェックは、年・月・日と分けてそれぞれチェックするため
    ''' 日付となる情報でのチェックは行わない(2月30日などが妥当となる)
    ''' </remarks>
    Private Function ToYearValue(ByVal year As String) As Integer
        ' Returns the parsed year, -1 for spaces or a value below 1, or -2 for non-numeric text.
        Dim i_year As Integer = 0

        ' Half-width and full-width spaces anywhere are caught before the numeric test, so " 5"
        ' gives -1, not -2.
        If year.IndexOf(" ") >= 0 OrElse year.IndexOf("　") >= 0 Then
            Return -1
        End If

        ' Both tests must pass; "1.5" passes IsNumeric but fails Integer.TryParse and gives -2.
        If Not IsNumeric(year) OrElse Not Integer.TryParse(year, i_year) Then
            Return -2
        Else
            ' "0" or "-3" parse but give -1.
            If i_year < 1 Then
                Return -1
            End If
        End If

        Return i_year
    End Function
    ''' <summary>
    ''' 日付(月)チェック(共通)
    ''' </summary>
    ''' <param name="month"></param>
    ''' <returns>[前処理]日付(年)チェックに準ずる
    '''          0以上の場合、引数で渡された日付
    '''          0未満の場合、エラー
    '''          （-1：1から12以外の範囲外の月)
    '''          （-2：数値入力異常）</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ToMonthValue(ByVal month As String) As Integer
        ' Same pattern as the year check, with a 1 to 12 range.
        Dim i_month As Integer = 0

        If month.IndexOf(" ") >= 0 OrElse month.IndexOf("　") >= 0 Then
            Return -1
        End If

        If Not IsNumeric(month) OrElse Not Integer.TryParse(month, i_month) Then
            Return -2
        Else
            ' Example: "13" gives -1.
            If i_month < 1 OrElse 12 < i_month Then
                Return -1
            End If
        End If

        Return i_month
    End Function
    ''' <summary>
    ''' 日付(日)チェック(共通)
    ''' </summary>
    ''' <param name="day"></param>
    ''' <returns>[前処理]日付(年)チェックに準ずる
    '''              0以上の場合、引数で渡された日付
    '''              0未満の場合、エラー
    '''              （-1：1から31以外の範囲外の日)
    '''              （-2：数値入力異常）</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ToDayValue(ByVal day As String) As Integer
        ' Same pattern, with a 1 to 31 range that ignores the month, so callers need a full date
        ' parse to reject days such as 31 in a 30-day month.
        Dim i_day As Integer = 0

        If day.IndexOf(" ") >= 0 OrElse day.IndexOf("　") >= 0 Then
            Return -1
        End If

        If Not IsNumeric(day) OrElse Not Integer.TryParse(day, i_day) Then
            Return -2
        Else
            If i_day < 1 OrElse 31 < i_day Then
                Return -1
            End If
        End If

        Return i_day
    End Function
    ''' <summary>
    ''' 日付(年)チェック(共通)
    ''' </summary>
    ''' <param name="year"></param>
    ''' <returns>0以上の場合、引数で渡された日付
    '''          0未満の場合、エラー
    '''          -1：スペース等のスペース入力
    '''          -2：数値入力異常</returns>
    ''' <remarks>
    ''' 日付チェックは、年・月・日と分けてそれぞれチェックするため
    ''' 日付となる情報でのチェックは行わない(2月30日などが妥当となる)
    '''年(基準日)は0可能
    ''' </remarks>
    Public Function ToYearValue2(ByVal year As String) As Integer
        ' Same as ToYearValue except that 0 is accepted; only negatives give -1.
        Dim i_year As Integer = 0

        If year.IndexOf(" ") >= 0 OrElse year.IndexOf("　") >= 0 Then
            Return -1
        End If

        If Not IsNumeric(year) OrElse Not Integer.TryParse(year, i_year) Then
            Return -2
        Else
            If i_year < 0 Then
                Return -1
            End If
        End If

        Return i_year
    End Function

    ''' <summary>
    ''' 【使用関数】
    ''' </summary>
    ''' <param name="i_mas_cal_num">元号テーブル数</param>
    ''' <param name="i_mas_cal">元号マスタ情報</param>
    ''' <param name="i_era_data">[IN]和暦情報</param>
    ''' <param name="o_year_data">[OUT]西暦情報</param>
    ''' <returns>0:正常 その他エラーコード</returns>
    ''' <remarks></remarks>
    Public Function EraToYearNoDay(ByVal i_mas_cal_num As Integer, ByVal i_mas_cal() As ClsVariable.TBL_CLS_ERA, ByVal i_era_data As ClsVariable.ERA_DATA_INFO, ByRef o_year_data As ClsVariable.YEAR_DATA_INFO, _
        ByVal flg As Integer) As Integer
        ' Returns a code instead of throwing: 0 success, -1 no entry with the era code, -2 outside
        ' the era's range, -4 invalid year and month. Parse exceptions are not caught here and
        ' reach the caller.
        EraToYearNoDay = 0

        Dim lngStart As Integer = 0
        Dim lngEnd As Integer = 0
        Dim lngCalYear As Integer = 0
        Dim lngYear As Integer = 0
        Dim i As Integer = 0
        Dim kaishi As String

        For i = 0 To i_mas_cal_num - 1
            kaishi = i_mas_cal(i).start_date
            ' The day digits become 00 so comparisons run at month precision: start 19890108
            ' becomes 19890100. The start and end texts need at least 6 characters.
            kaishi = kaishi.Substring(0, 6) & "00"
            Dim syuryou = i_mas_cal(i).end_date.Substring(0, 6) & "00"
            lngStart = System.Int32.Parse(kaishi)    '開始年月日
            lngEnd = System.Int32.Parse(syuryou)       '終了年月日
            ' As in EraToYear_normal, the first entry with a matching code decides the result.
            If i_era_data.era_cd.Equals(i_mas_cal(i).output_cd) Then
                Dim year As Integer = System.Int32.Parse(i_era_data.jp_year)                                                    '和暦年
                lngYear = System.Int32.Parse(i_mas_cal(i).chg_year) + System.Int32.Parse(i_era_data.jp_year)  '西暦年計算値
                ' Era year 0 is compared as the following Gregorian year but returned as the
                ' offset year itself: offset 2018, year 0, month 5 compares 20190500 and returns
                ' year 2018. Otherwise offset 1988, year 2, month 4 compares 19900400.
                If year = 0 Then
                    lngCalYear = ((lngYear + 1) * 10000) + (System.Int32.Parse(i_era_data.month_Renamed) * 100)       'yyyymmdd形式
                Else
                    lngCalYear = (lngYear * 10000) + (System.Int32.Parse(i_era_data.month_Renamed) * 100)       'yyyymmdd形式
                End If
                ' Flag 0 checks only the lower bound and flag 1 checks both; any other flag value
                ' always yields -2 for a matching entry.
                If (flg = 0 AndAlso lngCalYear >= lngStart) OrElse (flg = 1 AndAlso lngCalYear >= lngStart AndAlso lngCalYear <= lngEnd) Then
                    Dim datDate As System.DateTime
                    ' Validated as the first of the month, since no day is used.
                    If System.DateTime.TryParse(String.Format("{0}/{1}/{2}", lngYear.ToString, _
                          System.Int32.Parse(i_era_data.month_Renamed).ToString("00"), _
                          (1).ToString("00")), datDate) = False Then
                        Return -4
                    End If
                    ' Only the year and month are written; the day and year_dat of the output are
                    ' left as they were.
                    o_year_data.year_Renamed = lngYear.ToString()              '西暦年
                    o_year_data.month_Renamed = i_era_data.month_Renamed.Replace(vbNullChar, String.Empty)       '月
                    Return 0
                Else
                    Return -2
                End If
            End If
        Next
        ' Reached when no entry carries the era code, including when the count is 0 or less.
        Return -1
    End Function
End Class
