' Gives callers VB6-style helpers that return True or False and pass results back through ByRef
' parameters: INI access through the kernel32 ANSI profile functions, key code filtering, string
' replacement and byte-width padding, file and directory checks, text file reading, and error
' dialogs with a system log. VbErrorVB6 shows a dialog through DispVbErrorVB6, then calls
' WriteSystemLogVB6, which has the private SLL_SysLog append one Shift-JIS line. DispMsgBoxVB6
' looks a code up in the shared gl_SLT table, fills placeholders with ReplaceStringVB6 and logs
' error-level messages the same way. FillStringVB6 measures widths with LenBStrConvVB6, and
' GetTextFileVB6 pairs FileOpenVB6 with FileCloseVB6. Most methods turn runtime errors into False
' through On Error GoTo.
Imports System.IO
Imports System.Globalization
Imports gl_SLCommon32

''' <summary>
''' The only instance state is the gl_SLT table, which DispMsgBoxVB6 uses for message lookups.
''' </summary>
Public Class GL_CommonVB6
    '------------------------------------------------------------
    '　機能：iniファイルパス(別名でも可)、iniファイルの［セクション名］、
    '       iniファイルの［キー名］を指定し、その位置に格納されている文字列を返します。
    '------------------------------------------------------------
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                                               ByVal lpApplicationName As String, _
                                               ByVal lpKeyName As String, _
                                               ByVal lpDefault As String, _
                                               ByVal lpReturnedString As String, _
                                               ByVal nSize As Integer, _
                                               ByVal lpFileName As String) As Integer

    '------------------------------------------------------------
    '　機能：iniファイルのパス(別名でも可)、iniファイルの"[セクション名]"、
    '        iniファイルの"[キー名]"を指定し、変更後テキストを書き込みます。
    '        iniファイル内に存在しない場合は追加します。
    '------------------------------------------------------------
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
                                               ByVal lpApplicationName As String, _
                                               ByVal lpKeyName As String, _
                                               ByVal lpString As String, _
                                               ByVal lpFileName As String) As Integer

#Region "システムログ"
    '-------------------------------------------------------------------------------
    '　機能：システムログを出力メソッド
    '-------------------------------------------------------------------------------
    Private gl_SLT As New gl_SLCommon32.GL_SLTable
    '------------------------------------------------------------
    Private Function SLL_SysLog(ByVal i_execute_knd As Integer, ByVal i_syslog_name As String, ByVal i_msg_no As String, ByVal i_program_name As String, ByVal i_excute_msg As String) As Integer

        ' The writer is opened before the Try, in append mode with code page 932 (Shift-JIS), so
        ' the file is created if absent. A failure to open it, such as a bad path, throws to the
        ' caller instead of returning -2, and WriteSystemLogVB6's error handler turns that into
        ' False. Because the file opens before the kind is checked, an unknown kind can still
        ' leave an empty file behind.
        Dim o_syslog As StreamWriter = New StreamWriter(i_syslog_name, True, System.Text.Encoding.GetEncoding(932))

        Try
            ' The fixed en-US culture makes the day-of-week field an English abbreviation such as
            ' "Mon" whatever the machine's locale; the date uses a fixed pattern, while the time
            ' from ToLongTimeString still follows the current culture.
            Dim c As CultureInfo = CultureInfo.GetCultureInfo("en-US")

            Dim strExecKnd As String

            ' Kinds 1 to 6 map to the English labels below. The label column is padded to 12
            ' characters, so the longest label, "Unsuccessful", fills it exactly.
            Select Case i_execute_knd
                Case 1
                    '　正常終了
                    strExecKnd = "Successful"
                Case 2
                    '　異常終了
                    strExecKnd = "Unsuccessful"
                Case 3
                    '　警告終了
                    strExecKnd = "Warning"
                Case 4
                    '　処理開始
                    strExecKnd = "Start"
                Case 5
                    '　処理終了
                    strExecKnd = "End"
                Case 6
                    '　処理中断
                    strExecKnd = "Cancel"
                Case Else
                    ' An unknown kind returns -1 without writing. Exit Function inside the Try
                    ' still runs the Finally block, so the writer is closed.
                    SLL_SysLog = -1
                    Exit Function
            End Select

            ' The layout is: date, day in parentheses, time, two spaces, the kind label padded to
            ' 12, one space, the program name padded to 20, the message number padded to 9, then
            ' the message. PadRight never truncates, so a longer value pushes the later columns to
            ' the right.
            o_syslog.WriteLine(Now.ToString("yyyy-MM-dd") + "(" + Now.ToString("ddd", c) + ") " + Now.ToLongTimeString() + "  " + strExecKnd.PadRight(12) + " " + i_program_name.PadRight(20) + i_msg_no.PadRight(9) + i_excute_msg)
            o_syslog.Flush()
            SLL_SysLog = 0

        Catch exp As Exception
            ' A write failure is reported only on the console, with the GL_ERR: prefix, and is
            ' returned as -2.
            Console.WriteLine("GL_ERR:" + exp.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" + exp.Message.Trim)
            SLL_SysLog = -2
        Finally
            ' Runs on every exit path, including the -1 return, so each call opens and releases
            ' the file; nothing keeps it open between calls.
            If Not o_syslog Is Nothing Then
                o_syslog.Close()
                o_syslog = Nothing
            End If
        End Try
    End Function
#End Region

#Region "定形処理（関数一覧）"
    '-------------------------------------------------------------------------------
    '　機能：Ini情報取得
    '　引数：i_strIniFile(iniファイルパス)
    '　　　  i_strSection(セクション)
    '　　　  i_strKey(キー)
    '　戻値：o_strText(取得情報)、True/False
    '  備考：バッファーオーバーフローに注意
    '-------------------------------------------------------------------------------
    Public Function GetIniVB6(ByRef i_strIniFile As String, _
                              ByRef i_strSection As String, _
                              ByRef i_strKey As String, _
                              ByRef o_strText As String) As Boolean

        ' The 128 spaces set the size passed as nSize. The API writes at most 127 characters plus
        ' a terminating null, so longer values come back cut to 127 characters.
        Dim strBuffer As String = Space(128)
        Dim lngBuffer As Integer

        On Error GoTo GetIniVB6_Err

        ' Cleared first so that every failure path leaves o_strText empty.
        o_strText = String.Empty

        ' A blank or whitespace-only path, section or key returns False without calling the API.
        ' VB's Trim turns Nothing into "", so Nothing is refused as well.
        If Trim(i_strIniFile) = String.Empty Then
            GoTo GetIniVB6_Exit
        End If
        If Trim(i_strSection) = String.Empty Then
            GoTo GetIniVB6_Exit
        End If
        If Trim(i_strKey) = String.Empty Then
            GoTo GetIniVB6_Exit
        End If

        lngBuffer = GetPrivateProfileString(i_strSection, _
                                            i_strKey, _
                                            String.Empty, _
                                            strBuffer, _
                                            Len(strBuffer), _
                                            i_strIniFile)

        ' A count of 0 means nothing was copied. Either the key or section is missing and the
        ' empty default was used, or the key exists with an empty value; both cases give False.
        If lngBuffer = 0 Then
            'ExitCode: 戻り値１
            GetIniVB6 = False
            Exit Function
        End If

        ' The API ends the text with a null inside the space-filled buffer, so the value is
        ' everything before the first vbNullChar. For a value "abc", InStr finds the null at
        ' position 4 and Left keeps 3 characters.
        o_strText = Left(strBuffer, InStr(strBuffer, vbNullChar) - 1)

        'ExitCode: 戻り値０
        GetIniVB6 = True
        Exit Function

' Blank inputs arrive here with the same result as a missing key, so callers cannot tell the two
' cases apart.
GetIniVB6_Exit:
        '問題なし
        o_strText = String.Empty
        GetIniVB6 = False
        Exit Function

' Any runtime error, including one raised around the API call, gives the same result as blank
' inputs.
GetIniVB6_Err:
        o_strText = String.Empty
        GetIniVB6 = False
    End Function
    '-------------------------------------------------------------------------------
    '　機能：Ini情報書換
    '　引数：i_strIniFile(iniファイルパス)
    '　　　  i_strSection(セクション)
    '　　　  i_strKey(キー)
    '　　　  i_strText(情報)
    '　戻値：True/False
    '  備考：Win32APIの"WritePrivateProfileStringA"を参照しています。
    '-------------------------------------------------------------------------------
    Public Function WriteIniVB6(ByRef i_strIniFile As String, _
                                ByRef i_strSection As String, _
                                ByRef i_strKey As String, _
                                ByRef i_strText As String) As Boolean

        Dim intRtnCd As Integer

        On Error GoTo WriteIniVB6_Err

        ' All four inputs must be non-blank. Because the text check trims, this method cannot
        ' write an empty or spaces-only value; such calls return False without touching the file.
        If Trim(i_strIniFile) = String.Empty Then
            GoTo WriteIniVB6_Exit
        End If
        If Trim(i_strSection) = String.Empty Then
            GoTo WriteIniVB6_Exit
        End If
        If Trim(i_strKey) = String.Empty Then
            GoTo WriteIniVB6_Exit
        End If
        If Trim(i_strText) = String.Empty Then
            GoTo WriteIniVB6_Exit
        End If

        '情報書換
        intRtnCd = WritePrivateProfileString(i_strSection, _
                                             i_strKey, _
                                             i_strText, _
                                             i_strIniFile)

        ' WritePrivateProfileString returns zero on failure, for example when the file cannot be
        ' written, and nonzero on success. It adds the section and key when they are absent.
        If intRtnCd = 0 Then
            'ExitCode: 戻り値１
            WriteIniVB6 = False
            Exit Function
        End If

        'ExitCode: 戻り値０
        WriteIniVB6 = True
        Exit Function

WriteIniVB6_Exit:
        '問題なし
        WriteIniVB6 = False
        Exit Function

' Errors fall straight to End Function, so the method returns its Boolean default, False.
WriteIniVB6_Err:
    End Function
    '-------------------------------------------------------------------------------
    '　機能：キーストロークされる文字をチェック
    '　引数：io_intKeyAscii(KeyAscii)
    '　　　  i_strKana(0=全角カナ不可)
    '　　　  i_strNumeric(0=数字不可)
    '　　　  i_strAlphabet(0=アルファベット不可)
    '　　　  i_strMark(0=記号・漢字不可)
    '　戻値：True/False、io_intKeyAscii
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function ChkStringVB6(ByRef io_intKeyAscii As Short, _
                                 ByRef i_strKana As String, _
                                 ByRef i_strNumeric As String, _
                                 ByRef i_strAlphabet As String, _
                                 ByRef i_strMark As String) As Boolean

        On Error GoTo ChkStringVB6_Err

        ' Each flag disables its class of characters only when it is exactly "0"; any other value,
        ' including empty, allows the class. Codes outside every listed range reach Case Else and
        ' are accepted.
        Select Case io_intKeyAscii
            Case AscW("0"c) To AscW("9"c)
                '数字
                If i_strNumeric = "0" Then
                    GoTo ChkStringVB6_Err
                End If
            Case AscW("A"c) To AscW("Z"c), _
                 AscW("a"c) To AscW("z"c)
                'アルファベット
                If i_strAlphabet = "0" Then
                    GoTo ChkStringVB6_Err
                End If
            ' This range is compared against the raw key code as given, not against a converted
            ' character.
            Case &HA6 To &HDF
                '全角カナ
                If i_strKana = "0" Then
                    GoTo ChkStringVB6_Err
                End If
            ' 13 (vbCr, the Enter key) is grouped with the symbols, so Enter is refused whenever
            ' i_strMark is "0". The ranges stop at "&" and resume at "(", which leaves &H27 to the
            ' next case.
            Case AscW("!"c) To AscW("&"c), _
                 AscW("("c) To AscW("/"c), _
                 AscW(":"c) To AscW("@"c), _
                 AscW("["c) To AscW("`"c), _
                 AscW("{"c) To AscW("~"c), _
                 13, _
                 &HA1 To &HA5
                '記号と漢字、
                If i_strMark = "0" Then
                    GoTo ChkStringVB6_Err
                End If
            ' These codes are refused whatever the flags say. &H27 falls in the gap between the
            ' "&" and "(" ranges above, so it arrives here.
            Case &H16, &H27
                '全角・半角不可の記号
                GoTo ChkStringVB6_Err
            Case Else
        End Select

        'ExitCode: 戻り値０
        ChkStringVB6 = True
        Exit Function

' A rejected key has its code set to zero, so the caller can cancel the keystroke by passing the
' changed value on; accepted keys come back unchanged. Runtime errors land here too.
ChkStringVB6_Err:
        '問題あり
        io_intKeyAscii = 0
        ChkStringVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：文字列置換処理
    '　引数：io_strText(文字列)
    '　　　　i_strFind(検索する文字列)
    '　　　　i_strReplace(置換する文字列)
    '　　　　i_strType(0:1字 1:複数字)
    '　戻値：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function ReplaceStringVB6(ByRef io_strText As String, _
                                     ByRef i_strFind As String, _
                                     ByRef i_strReplace As String, _
                                     ByRef i_strType As String) As Boolean

        On Error GoTo ReplaceStringVB6_Err

        ' A blank or spaces-only find string does nothing, still reports True and leaves
        ' io_strText unchanged.
        If Trim(i_strFind) = String.Empty Then
            'ExitCode: 戻り値０
            ReplaceStringVB6 = True
            Exit Function
        End If

        ' Start 1 keeps the whole string. A count of -1 replaces every match and 1 only the first,
        ' and the comparison is case-sensitive. Only "0" limits the count; "1" and any other value
        ' replace all matches. Example: "XXXX-XXXX" with find "XXXX" and replace "7" gives
        ' "7-XXXX" for type "0" and "7-7" for type "1".
        If "1" = i_strType Then
            'すべて置換
            io_strText = Replace(io_strText, i_strFind, i_strReplace, 1, -1, CompareMethod.Binary)
        ElseIf "0" = i_strType Then
            '最初のに１つ置換
            io_strText = Replace(io_strText, i_strFind, i_strReplace, 1, 1, CompareMethod.Binary)
        Else
            'すべて置換
            io_strText = Replace(io_strText, i_strFind, i_strReplace, 1, -1, CompareMethod.Binary)
        End If

        'ExitCode: 戻り値０
        ReplaceStringVB6 = True
        Exit Function

' Reached only on a runtime error, and io_strText is then left as it was.
ReplaceStringVB6_Err:
        '問題あり
        ReplaceStringVB6 = False
        Exit Function
    End Function
    '-------------------------------------------------------------------------------
    '　機能：文字列フィル処理
    '　引数：io_strData(変換前後のデータ)
    '        i_strSetData(追加する文字)
    '        i_intByte(桁数)
    '        i_strSetPlace(1:左寄せ 2:右寄せ)
    '　戻値：True/False、io_strData(変換後データ)
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function FillStringVB6(ByRef io_strData As String, _
                                  ByRef i_strSetData As String, _
                                  ByRef i_intByte As Short, _
                                  ByRef i_strSetPlace As String) As Boolean

        Dim intFillByte As Short

        On Error GoTo FillStringVB6_Err

        ' The fill string must be exactly one byte in the ANSI encoding that LenBStrConvVB6
        ' measures with. A double-byte character or a two-character string is refused, and
        ' io_strData is cleared.
        If LenBStrConvVB6(i_strSetData) <> 1 Then GoTo FillStringVB6_Err

        ' Data that is already exactly i_intByte bytes long is left unchanged and returns True.
        If i_intByte > LenBStrConvVB6(io_strData) Then
            ' PadLeft and PadRight count characters, but i_intByte counts bytes, so the extra
            ' bytes taken by double-byte characters are subtracted to convert the target. Example
            ' on a Shift-JIS system: "あa" is 3 bytes and 2 characters, and a target of 6 gives 6 -
            ' (3 - 2) = 5 characters. That adds three one-byte fill characters, for 6 bytes in
            ' total.
            intFillByte = CShort(i_intByte - (LenBStrConvVB6(io_strData) - io_strData.Length))
            Select Case i_strSetPlace
                ' "1" puts the fill characters before the data and "2" after it; any other value
                ' clears the data and returns False.
                Case "1"
                    '左詰
                    io_strData = io_strData.PadLeft(intFillByte, CChar(i_strSetData))
                Case "2"
                    '右詰
                    io_strData = io_strData.PadRight(intFillByte, CChar(i_strSetData))
                Case Else
                    GoTo FillStringVB6_Err
            End Select
        ElseIf i_intByte = LenBStrConvVB6(io_strData) Then

        Else
            ' Data longer than i_intByte bytes is treated as an error rather than truncated, and
            ' it is cleared.
            GoTo FillStringVB6_Err
        End If

        'ExitCode: 戻り値０
        FillStringVB6 = True
        Exit Function

FillStringVB6_Err:
        ' Every failure empties io_strData, so callers must check the result before using the
        ' data.
        io_strData = String.Empty

        '問題あり
        FillStringVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：VBエラー情報を表示
    '　引数：i_strMsgTitle(MBタイトル部分)
    '　　　  i_strProcedureName(プロシージャ名称)
    '　　　  i_strProcessName(処理名称)
    '　　　  i_strProcessDetail(処理明細)
    '　　　  i_lngVbErr(VBエラー番号)
    '　　　  i_strVbError(VBエラー理由)
    '　戻値：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function DispVbErrorVB6(ByRef i_strMsgTitle As String, _
                                   ByRef i_strProcedureName As String, _
                                   ByRef i_strProcessName As String, _
                                   ByRef i_strProcessDetail As String, _
                                   ByRef i_lngVbErr As Integer, _
                                   ByRef i_strVbError As String) As Boolean

        Dim strMsg As String

        On Error GoTo DispVbErrorVB6_Err

        ' All six inputs must be set and the error number must be nonzero, otherwise nothing is
        ' shown. VB's = treats Nothing as equal to String.Empty, so Nothing strings are refused
        ' too.
        If String.Empty = i_strProcedureName Then GoTo DispVbErrorVB6_Err
        If String.Empty = i_strProcessName Then GoTo DispVbErrorVB6_Err
        If String.Empty = i_strProcessDetail Then GoTo DispVbErrorVB6_Err
        If 0 = i_lngVbErr Then GoTo DispVbErrorVB6_Err
        If String.Empty = i_strVbError Then GoTo DispVbErrorVB6_Err
        If String.Empty = i_strMsgTitle Then GoTo DispVbErrorVB6_Err

        '-- エラー時間、エラー場所、エラー内容 --
        'エラーメッセージ
        strMsg = "システム担当者へ連絡して下さい。" & vbCrLf _
                    & vbCrLf _
                    & "［処理名称］      ： " & i_strProcessName & " - " & i_strProcessDetail & vbCrLf _
                    & "［発生場所］      ： " & i_strProcedureName & vbCrLf _
                    & "［VBエラー番号］ ：  " & i_lngVbErr & vbCrLf _
                    & "［VBエラー理由］ ：  " & i_strVbError & vbCrLf

        ' MsgBox is modal, so the method returns only after the user closes the dialog.
        Beep()
        MsgBox(strMsg, MsgBoxStyle.Critical, i_strMsgTitle & " - システムエラー発生")

        ' Clears the global Err object so that the reported error does not linger for the caller's
        ' later Err checks.
        Err.Clear()

        'ExitCode: 戻り値０
        DispVbErrorVB6 = True
        Exit Function

DispVbErrorVB6_Err:
        '問題あり
        DispVbErrorVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：VBエラー処理
    '　引数：i_strMsgTitle(MBタイトル部分)
    '       i_strLogFileName(ログファイル名（PATH fullname指定))
    '　　　  i_strProcedureName(プロシージャ名称)
    '　　　  i_strProcessName(処理名称)
    '　　　  i_strProcessDetail(処理明細)
    '　　　  i_lngVbErr(VBエラー番号)
    '　　　  i_strVbError(VBエラー理由)
    '　戻値：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function VbErrorVB6(ByRef i_strMsgTitle As String, _
                               ByRef i_strLogFileName As String, _
                               ByRef i_strProcedureName As String, _
                               ByRef i_strProcessName As String, _
                               ByRef i_strProcessDetail As String, _
                               ByRef i_lngVbErr As Integer, _
                               ByRef i_strVbError As String) As Boolean

        Dim blnRtn As Boolean = False

        On Error GoTo VbErrorVB6_Err

        'エラー情報を表示
        blnRtn = DispVbErrorVB6(i_strMsgTitle, _
                                i_strProcedureName, _
                                i_strProcessName, _
                                i_strProcessDetail, _
                                i_lngVbErr, _
                                i_strVbError)
        ' The log is written only after the dialog step succeeds; if DispVbErrorVB6 refuses its
        ' inputs, nothing is logged.
        If Not blnRtn Then
            GoTo VbErrorVB6_Err
        End If

        'システムログを出力
        blnRtn = WriteSystemLogVB6(i_strLogFileName, _
                                   3, _
                                   i_lngVbErr, _
                                   i_strVbError)
        ' SLL_SysLog writes kind 3 under the "Warning" label. The Integer error number is passed
        ' where a message-number string is expected, so error 53 appears as "53" in the 9-wide
        ' message-number column.
        If Not blnRtn Then
            GoTo VbErrorVB6_Err
        End If

        'ExitCode: 戻り値０
        VbErrorVB6 = True
        Exit Function

VbErrorVB6_Err:
        '問題あり
        VbErrorVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：システムログ出力（1ログのみ書込み、連続書込みではありません）
    '　引数：io_strLogFileName(ログファイル名（PATH fullname指定))
    '　　　  io_intExecuteKnd(実行区分(１、２、３))
    '　　　  io_strMsgNo(メッセージNo)一般エラー1000000000、業務エラー2000000000
    '　　　                                正常終了1100000000、異常終了2100000000
    '　　　                                警告終了1200000000、エラー終了2200000000
    '　　　  io_strExecuteMsg(実行メッセージ)
    '　戻値：True/False
    '  備考：システムログフォーマットは定形化
    '-------------------------------------------------------------------------------
    Public Function WriteSystemLogVB6(ByRef i_strLogFileName As String, _
                                      ByRef i_lngExecuteKnd As Integer, _
                                      ByRef i_strMsgNo As String, _
                                      ByRef i_strExecuteMsg As String) As Boolean

        Dim intRtn As Integer


        On Error GoTo WriteSystemLogVB6_Err

        ' The program-name column is filled with the running assembly's name rather than a value
        ' from the caller. Each call opens the file, appends one line and closes it.
        intRtn = SLL_SysLog(i_lngExecuteKnd, _
                            i_strLogFileName, _
                            i_strMsgNo, _
                            My.Application.Info.AssemblyName(), _
                            i_strExecuteMsg)
        ' Both -1 (a kind outside 1 to 6) and -2 (a write failure) become False. An exception
        ' while opening the file is caught by the On Error handler and also gives False.
        If intRtn <> 0 Then
            GoTo WriteSystemLogVB6_Err
        End If

        ' ExitCode:0
        WriteSystemLogVB6 = True
        Exit Function

WriteSystemLogVB6_Err:
        WriteSystemLogVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：ファイル存在チェック
    '　引数：i_strChkFile(チェックファイル PATH名含む)
    '　戻値：o_strChkFlg(0:情報なし 1:存在)
    '  備考：相対パスを指定した場合は、絶対パスに変換します。
    '-------------------------------------------------------------------------------
    Public Function ChkExistFileVB6(ByRef i_strChkFile As String, _
                                    ByRef o_strChkFlg As String) As Boolean

        Dim strChkFile As String

        On Error GoTo ChkExistFileVB6_Err

        strChkFile = Trim(i_strChkFile)
        o_strChkFlg = String.Empty

        ' A blank or whitespace-only path fails with an empty flag, which is distinct from "0"
        ' (checked and not found).
        If String.Empty = strChkFile Then
            GoTo ChkExistFileVB6_Err
        End If

        Dim FullPath As String

        ' GetFullPath throws for a path it cannot parse, such as one with invalid characters. That
        ' error goes to the handler and gives False rather than a flag of "0".
        FullPath = System.IO.Path.GetFullPath(strChkFile)

        ' File.Exists resolves a relative path against the current directory and returns False for
        ' a directory, so a directory path gives "0".
        If Not System.IO.File.Exists(strChkFile) Then
            o_strChkFlg = "0"
        Else
            o_strChkFlg = "1"
        End If

        'ExitCode:0
        ChkExistFileVB6 = True
        Exit Function

ChkExistFileVB6_Err:
        o_strChkFlg = String.Empty
        ChkExistFileVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：ディレクトリの存在チェック
    '　引数：i_strChkDir(チェックディレクトリ PATH名含む)
    '　戻値：o_strChkFlg(0:情報なし 1:存在)
    '  備考：相対パスを指定した場合は、絶対パスに変換します。
    '-------------------------------------------------------------------------------
    Public Function ChkExistDirVB6(ByRef i_strChkDir As String, _
                                   ByRef o_strChkFlg As String) As Boolean

        Dim strChkDir As String

        On Error GoTo ChkExistDirVB6_Err

        strChkDir = Trim(i_strChkDir)
        o_strChkFlg = String.Empty

        ' This test uses the untrimmed input, so a spaces-only path passes it. Trimmed to "", that
        ' path then makes GetFullPath throw, and the result is still False with an empty flag.
        If String.Empty = i_strChkDir Then
            GoTo ChkExistDirVB6_Err
        End If

        Dim FullPath As String

        FullPath = System.IO.Path.GetFullPath(strChkDir)

        ' Directory.Exists returns False for a path that names a file, so a file path gives "0".
        If Not System.IO.Directory.Exists(strChkDir) Then
            o_strChkFlg = "0"
        Else
            o_strChkFlg = "1"
        End If

        'ExitCode:0
        ChkExistDirVB6 = True
        Exit Function

ChkExistDirVB6_Err:
        o_strChkFlg = String.Empty
        ChkExistDirVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：ファイルをオープンする
    '　引数：i_strFileName  (開きたいファイル名)
    '        i_strOpenMode  (0:読み取り 1:書き込み 2:追加書き込み)
    '　戻値：o_intFileNo    (ファイルNo)
    '　　　：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Private Function FileOpenVB6(ByRef i_strFileName As String, _
                                 ByRef o_intFileNo As Short, _
                                 ByRef i_strOpenMode As String) As Boolean

        Dim intFreeFileNo As Short

        On Error GoTo FileOpenVB6_Err

        ' FreeFile returns the next unused VB file number; the number is taken only once FileOpen
        ' succeeds with it.
        intFreeFileNo = CShort(FreeFile())

        ' Every mode locks out writers in other processes while the file is open. "1" creates or
        ' truncates the file, "2" creates it or appends to it, and an unknown mode opens nothing.
        Select Case i_strOpenMode
            Case "0"
                '読み取り
                FileOpen(intFreeFileNo, _
                         i_strFileName, _
                         OpenMode.Input, _
                         OpenAccess.Read, _
                         OpenShare.LockWrite)
            Case "1"
                '新規書き込み
                FileOpen(intFreeFileNo, _
                         i_strFileName, _
                         OpenMode.Output, _
                         OpenAccess.Write, _
                         OpenShare.LockWrite)
            Case "2"
                '追加書き込み
                FileOpen(intFreeFileNo, _
                         i_strFileName, _
                         OpenMode.Append, _
                         OpenAccess.Write, _
                         OpenShare.LockWrite)
            Case Else
                GoTo FileOpenVB6_Err
        End Select

        ' The caller owns the returned number and must pass it to FileCloseVB6. A value of 0 means
        ' no file was opened.
        o_intFileNo = intFreeFileNo

        FileOpenVB6 = True
        Exit Function

FileOpenVB6_Err:
        o_intFileNo = 0
        FileOpenVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：ファイルをクローズする
    '　引数：i_intFileNo  (ファイルNo)
    '　戻値：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Private Function FileCloseVB6(ByRef i_intFileNo As Short) As Boolean

        On Error GoTo FileCloseVB6_Err

        ' Any error from FileClose becomes False, and the caller's file number is not reset.
        FileClose(i_intFileNo)

        FileCloseVB6 = True
        Exit Function

FileCloseVB6_Err:
        FileCloseVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：テキストファイルを読み込み
    '　引数：i_strTextFile  (PATH FullNameでのファイル指定)
    '　戻値：o_strText      (テキスト)
    '　　　：True/False
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function GetTextFileVB6(ByRef i_strTextFile As String, _
                                   ByRef o_strText As String) As Boolean

        Dim strBuffer As String
        Dim intFileNo As Short
        Dim strText As String = String.Empty
        Dim blnRtn As Boolean

        On Error GoTo GetTextFileVB6_Err

        ' Mode "0" opens the file for reading and locks out other writers until the close below.
        blnRtn = FileOpenVB6(i_strTextFile, intFileNo, "0")
        If Not blnRtn Then GoTo GetTextFileVB6_Err

        ' LineInput drops each line's terminator and the loop appends vbCrLf. LF-only lines
        ' therefore come back as CRLF, the result ends with vbCrLf whenever the file has a line,
        ' and an empty file gives "".
        Do While Not EOF(intFileNo)
            strBuffer = LineInput(intFileNo)
            strText = strText & strBuffer & vbCrLf
        Loop

        blnRtn = FileCloseVB6(intFileNo)
        If Not blnRtn Then GoTo GetTextFileVB6_Err

        ' The output is set only after a successful close, so a failure never leaves partial text
        ' in o_strText.
        o_strText = strText

        GetTextFileVB6 = True
        Exit Function

GetTextFileVB6_Err:
        ' A file that was opened is closed again, so a read error leaves it neither open nor locked.
        If intFileNo > 0 Then FileCloseVB6(intFileNo)
        o_strText = String.Empty
        GetTextFileVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：システムメッセージ表示
    '　引数：i_strMsgTitle(メッセージボックスキャプション)
    '　　　：i_strLogFileName(無しは""ログ出力ファイル)
    '　　　：i_strMsgCd(エラーメッセージコード)
    '　　　：i_strMsgX(CVX)
    '　　　：i_strMsgY(CVY)
    '　　　：i_strMsgZ(CVZ)
    '　　　：i_lngMsgFileNum(構造体数)
    '　　　：i_udtSysMsgTbl(エラーメッセージ内容)
    '　戻値：True/False、o_intRtnCd(メッセージボックスの戻値)
    '  備考：
    '-------------------------------------------------------------------------------
    Public Function DispMsgBoxVB6(ByRef i_strMsgTitle As String, _
                                  ByRef i_strLogFileName As String, _
                                  ByRef i_strMsgCd As String, _
                                  ByRef i_strMsgX As String, _
                                  ByRef i_strMsgY As String, _
                                  ByRef i_strMsgZ As String, _
                                  ByRef i_lngMsgFileNum As Integer, _
                                  ByRef i_udtSysMsgTbl As gl_SLCommon32.ClsVariable.TBL_SYSMSG_INFO, _
                                  ByRef o_intRtnCd As Short) As Boolean

        Dim blnRtn As Boolean = False
        Dim strErrMsgBar As String = String.Empty
        Dim strErrMsgMBX As String
        Dim strErrMsgLOG As String
        Dim intMsgBtn As Short
        Dim intMsgUse As Short
        Dim lngArr As Integer
        Dim lngErr As Integer
        Dim blnLogError As Boolean = False

        On Error GoTo DispMsgBoxVB6_Err

        ' Only the title is checked up front; a blank title returns False without showing any
        ' dialog.
        If String.Empty = i_strMsgTitle Then GoTo DispMsgBoxVB6_Err

        '-- アプリケーション用のエラーメッセージ取得 --
        blnRtn = gl_SLT.SysMsgChg(i_strMsgCd, _
                                  i_lngMsgFileNum, _
                                  i_udtSysMsgTbl, _
                                  lngArr, _
                                  lngErr)
        ' SysMsgChg is given the code and table and hands back the entry index in lngArr, or -1 or
        ' -2 in lngErr on failure. Any other failure code leaves strErrMsgBar empty, so an empty
        ' dialog is shown.
        If blnRtn = False Then
            If lngErr = -1 Then
                strErrMsgBar = "エラーコード" & i_strMsgCd & "の内容にNULLが含まれてます。"
            ElseIf lngErr = -2 Then
                strErrMsgBar = "エラーコード" & i_strMsgCd & "は存在しません。"
            End If
            intMsgBtn = MsgBoxStyle.Exclamation

            Beep()
            intMsgUse = MsgBox(strErrMsgBar, intMsgBtn, i_strMsgTitle)

            ' A lookup failure returns False with o_intRtnCd set to 0, even though a dialog was
            ' shown.
            GoTo DispMsgBoxVB6_Err
        Else
            ' Each table field is cut at its first vbNullChar and trimmed. A field with no null
            ' makes InStr return 0, so Left raises an error for length -1 and the method returns
            ' False.
            strErrMsgBar = Trim(Left(i_udtSysMsgTbl.Msg(lngArr).Msg_Lbl, InStr(i_udtSysMsgTbl.Msg(lngArr).Msg_Lbl, vbNullChar) - 1))
            strErrMsgMBX = Trim(Left(i_udtSysMsgTbl.Msg(lngArr).Sys_Msg1, InStr(i_udtSysMsgTbl.Msg(lngArr).Sys_Msg1, vbNullChar) - 1))
            strErrMsgLOG = Trim(Left(i_udtSysMsgTbl.Msg(lngArr).Sys_Msg2, InStr(i_udtSysMsgTbl.Msg(lngArr).Sys_Msg2, vbNullChar) - 1))

            ' Placeholders are filled only when the entry has a label or box text. An entry with
            ' both empty gets the generic unknown-content text instead.
            If strErrMsgBar <> String.Empty Or strErrMsgMBX <> String.Empty Then
                ' Every occurrence of XXXX, YYYY and ZZZZ is replaced in both the box text and the
                ' log text. For example, "File XXXX is locked" with X set to "a.txt" becomes "File
                ' a.txt is locked". An empty value removes the placeholder.
                blnRtn = ReplaceStringVB6(strErrMsgMBX, "XXXX", i_strMsgX, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err
                blnRtn = ReplaceStringVB6(strErrMsgMBX, "YYYY", i_strMsgY, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err
                blnRtn = ReplaceStringVB6(strErrMsgMBX, "ZZZZ", i_strMsgZ, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err

                blnRtn = ReplaceStringVB6(strErrMsgLOG, "XXXX", i_strMsgX, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err
                blnRtn = ReplaceStringVB6(strErrMsgLOG, "YYYY", i_strMsgY, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err
                blnRtn = ReplaceStringVB6(strErrMsgLOG, "ZZZZ", i_strMsgZ, "1")
                If blnRtn = False Then GoTo DispMsgBoxVB6_Err


                ' The trimmed label code picks the icon and buttons. Only "01" offers Yes/No, so
                ' only then does o_intRtnCd tell the user's answer.
                Select Case strErrMsgBar
                    Case "01"
                        '確認、問い合わせメッセージ
                        intMsgBtn = MsgBoxStyle.Question Or MsgBoxStyle.YesNo
                    Case "02"
                        '警告メッセージ
                        intMsgBtn = MsgBoxStyle.Exclamation
                    Case "03"
                        'エラーメッセージ
                        intMsgBtn = MsgBoxStyle.Critical
                        ' Only error-level messages are logged, using the log text rather than the
                        ' box text, under kind 3.
                        blnRtn = WriteSystemLogVB6(i_strLogFileName, _
                                                   3, _
                                                   i_strMsgCd, _
                                                   strErrMsgLOG)
                        If Not blnRtn Then
                            ' A failed log write does not stop the dialog; it is remembered and
                            ' turned into a False result after the user closes the box.
                            blnLogError = True
                        End If
                    Case "04"
                        '情報メッセージ
                        intMsgBtn = MsgBoxStyle.Information
                    ' An unknown label code still shows the message, with a suffix marking that no
                    ' level was found.
                    Case Else
                        '章外コードのとき
                        intMsgBtn = MsgBoxStyle.Exclamation
                        strErrMsgMBX = strErrMsgMBX & "（エラーレベル未検出）"
                End Select
            Else
                strErrMsgMBX = "エラーコード" & i_strMsgCd & "の内容は不明です。"
                intMsgBtn = MsgBoxStyle.Exclamation
            End If

            Beep()
            intMsgUse = MsgBox(strErrMsgMBX, intMsgBtn, i_strMsgTitle)
            If blnLogError Then
                GoTo DispMsgBoxVB6_Err
            Else
                ' o_intRtnCd receives the MsgBox result, for example MsgBoxResult.Yes (6) or No
                ' (7) for "01" messages.
                o_intRtnCd = intMsgUse
            End If

        End If

        'ExitCode: 戻り値０
        DispMsgBoxVB6 = True
        Exit Function

' Every failure path sets o_intRtnCd to 0. MsgBox results start at 1, so 0 never matches a real
' button.
DispMsgBoxVB6_Err:
        o_intRtnCd = 0
        DispMsgBoxVB6 = False
        Exit Function

    End Function
    '-------------------------------------------------------------------------------
    '　機能：OSのバージョンを取得する
    '　引数：i_strLogFile(ログファイル名)
    '　戻値：
    '  備考：
    '-------------------------------------------------------------------------------
    Public Sub GetOSVerInfoVB6(ByRef i_strLogFile As String)

        ' The log path is set on a new gl_OsVersionLog before Output is called. As a Sub, this
        ' gives the caller no success or failure result.
        Dim GL_OSLog As New gl_OsVersionLog

        GL_OSLog.LogPath = i_strLogFile

        Call GL_OSLog.Output()

    End Sub
    '-------------------------------------------------------------------------------
    '　機能：文字列byte数を求める
    '　引数：strText: チェック値
    '　戻値：byte数
    '　備考：Unicodeコードでのbyte数
    '-------------------------------------------------------------------------------
    Public Function LenBVB6(ByVal strText As String) As Long
        ' Counts UTF-16 bytes at two per code unit, so "abc" and "あいう" both give 6, and a
        ' surrogate pair counts 4.
        Return System.Text.Encoding.Unicode.GetByteCount(strText)
    End Function
    '-------------------------------------------------------------------------------
    '　機能：文字列byte数を求める Change
    '　引数：strText: チェック値
    '　戻値：byte数(全角2byte)
    '　備考：VB6 LenB()の動作
    '         SJISコードで全角2byte、半角1byte
    '-------------------------------------------------------------------------------
    Public Function LenBStrConvVB6(ByVal strText As String) As Long
        ' Counts bytes in Encoding.Default, the machine's ANSI code page on .NET Framework. On a
        ' Shift-JIS system "あa" gives 3, and FillStringVB6 relies on this count for its widths.
        Return System.Text.Encoding.Default.GetBytes(strText).Length
    End Function
#End Region

End Class
