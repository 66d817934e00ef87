''' <summary>
''' Checks the string, file and log helpers of GL_CommonVB6. Most of them hand back their result
''' through a ByRef argument as well as a Boolean, so each test asserts both. Each test gets a new
''' empty folder from TempFolderTest, so file checks start with nothing present. Log files are read
''' back with code page 932, and each log line is matched column by column.
''' </summary>
Public Class CommonTests
    Inherits TempFolderTest

    Private ReadOnly _common As New fentaRio.GL_CommonVB6

    ''' <summary>
    ''' The four flags after the key are kana, numeric, alphabet and mark, in that order. "5" passes
    ''' only while numeric is "1". "'" is refused even with mark "1". A space is accepted with every
    ''' flag at "0".
    ''' </summary>
    <Theory>
    <InlineData("5", "1", "1", "1", "1", True)>
    <InlineData("5", "1", "0", "1", "1", False)>
    <InlineData("a", "1", "1", "0", "1", False)>
    <InlineData("!", "1", "1", "1", "0", False)>
    <InlineData("'", "1", "1", "1", "1", False)>
    <InlineData(" ", "0", "0", "0", "0", True)>
    Public Sub ChkStringVB6_AcceptsOrRejectsKeyByClass(key As Char, kana As String, numeric As String, alphabet As String, mark As String, accepted As Boolean)
        Dim keyAscii As Short = AscW(key)
        Assert.Equal(accepted, _common.ChkStringVB6(keyAscii, kana, numeric, alphabet, mark))
        ' keyAscii is passed ByRef: an accepted key keeps its code and a refused key is set to 0,
        ' the way a key-press handler drops a keystroke.
        Assert.Equal(If(accepted, AscW(key), 0), keyAscii)
    End Sub

    <Fact>
    Public Sub ChkStringVB6_HalfWidthKanaFollowsKanaFlag()
        ' Code &HB1 counts as half-width kana: the kana flag alone decides, whatever the other
        ' three flags say.
        Assert.True(_common.ChkStringVB6(&HB1S, "1", "0", "0", "0"))
        Assert.False(_common.ChkStringVB6(&HB1S, "0", "1", "1", "1"))
    End Sub

    ''' <summary>
    ''' A type of "0" replaces only the first match, while "1" and "9" both replace all matches. The
    ''' search is case-sensitive, so "b" leaves "ABC" unchanged.
    ''' </summary>
    <Theory>
    <InlineData("a-b-c", "-", "1", "a+b+c")>
    <InlineData("a-b-c", "-", "0", "a+b-c")>
    <InlineData("a-b-c", "-", "9", "a+b+c")>
    <InlineData("a-b-c", " ", "1", "a-b-c")>
    <InlineData("ABC", "b", "1", "ABC")>
    Public Sub ReplaceStringVB6_ReplacesFirstOrAllMatches(text As String, find As String, type As String, expected As String)
        ' The text is changed in place through ByRef, and the result is True even when nothing
        ' matched.
        Assert.True(_common.ReplaceStringVB6(text, find, "+", type))
        Assert.Equal(expected, text)
    End Sub

    ''' <summary>
    ''' A place of "1" pads on the left and "2" pads on the right. Example: "12" at width 5 gets
    ''' three fill characters, giving "00012" or "12***". Data longer than the width, a multi-byte
    ''' fill character, or any other place value returns False and empties the data.
    ''' </summary>
    <Theory>
    <InlineData("12", "0", 5, "1", True, "00012")>
    <InlineData("12", "*", 5, "2", True, "12***")>
    <InlineData("12345", "0", 5, "1", True, "12345")>
    <InlineData("123456", "0", 5, "1", False, "")>
    <InlineData("12", "あ", 5, "1", False, "")>
    <InlineData("12", "0", 5, "3", False, "")>
    Public Sub FillStringVB6_PadsToByteWidth(data As String, fill As String, width As Short, place As String, ok As Boolean, expected As String)
        Assert.Equal(ok, _common.FillStringVB6(data, fill, width, place))
        Assert.Equal(expected, data)
    End Sub

    <Fact>
    Public Sub LenB_CountsUtf16AndAnsiBytes()
        ' LenBVB6 counts two UTF-16 bytes per character, so "AB" gives 4 and "あ" gives 2.
        Assert.Equal(4L, _common.LenBVB6("AB"))
        Assert.Equal(2L, _common.LenBVB6("あ"))
        Assert.Equal(2L, _common.LenBStrConvVB6("AB"))
        ' LenBStrConvVB6 counts bytes in the system's default encoding, so "あA" is the byte count
        ' of "あ" plus 1.
        Assert.Equal(CLng(Text.Encoding.Default.GetByteCount("あ") + 1), _common.LenBStrConvVB6("あA"))
    End Sub

    <Fact>
    Public Sub WriteSystemLogVB6_AppendsOneFormattedLine()
        Dim log As String = IO.Path.Combine(Folder, "system.log")
        Assert.True(_common.WriteSystemLogVB6(log, 4, "1100000000", "処理を開始しました"))
        Assert.True(_common.WriteSystemLogVB6(log, 2, "2100000000", "異常終了"))

        Dim lines As String() = IO.File.ReadAllLines(log, Text.Encoding.GetEncoding(932))
        Assert.Equal(2, lines.Length)
        ' Kind 4 writes "Start" and kind 2 writes "Unsuccessful". Both are padded to 13 columns,
        ' followed by the program name in 20 columns, then the code and the message with no space
        ' between them.
        Assert.Matches("^\d{4}-\d{2}-\d{2}\([A-Z][a-z]{2}\) .+  Start        fentaRio            1100000000処理を開始しました$", lines(0))
        Assert.EndsWith("  Unsuccessful fentaRio            2100000000異常終了", lines(1))
    End Sub

    <Fact>
    Public Sub WriteSystemLogVB6_RejectsUnknownKindAndMissingFolder()
        Dim log As String = IO.Path.Combine(Folder, "system.log")
        Assert.False(_common.WriteSystemLogVB6(log, 7, "1", "never written"))
        ' FileInfo.Length throws for a file that does not exist, so this also shows that the
        ' refused call left an empty file behind.
        Assert.Equal(0L, New IO.FileInfo(log).Length)
        ' A log folder that does not exist returns False instead of throwing.
        Assert.False(_common.WriteSystemLogVB6(IO.Path.Combine(Folder, "missing", "system.log"), 1, "1", "x"))
    End Sub

    <Fact>
    Public Sub ChkExistFileVB6_TellsPresentAbsentOrNoAnswer()
        Dim file As String = IO.Path.Combine(Folder, "present.txt")
        IO.File.WriteAllText(file, "x")
        Dim flag As String = Nothing

        Assert.True(_common.ChkExistFileVB6(file, flag))
        Assert.Equal("1", flag)
        Assert.True(_common.ChkExistFileVB6(IO.Path.Combine(Folder, "absent.txt"), flag))
        Assert.Equal("0", flag)
        ' True means an answer was found, not that the file exists. A blank path returns False and
        ' sets the flag to "".
        Assert.False(_common.ChkExistFileVB6("  ", flag))
        Assert.Equal("", flag)
    End Sub

    <Fact>
    Public Sub ChkExistDirVB6_TellsPresentAbsentOrNoAnswer()
        Dim flag As String = Nothing

        Assert.True(_common.ChkExistDirVB6(Folder, flag))
        Assert.Equal("1", flag)
        Assert.True(_common.ChkExistDirVB6(IO.Path.Combine(Folder, "absent"), flag))
        Assert.Equal("0", flag)
        Assert.False(_common.ChkExistDirVB6("", flag))
        Assert.False(_common.ChkExistDirVB6("  ", flag))
        Assert.Equal("", flag)
    End Sub

    <Fact>
    Public Sub GetTextFileVB6_ReadsLinesWithCrLf()
        Dim file As String = IO.Path.Combine(Folder, "text.txt")
        IO.File.WriteAllText(file, "first" & vbLf & "second")
        Dim text As String = Nothing

        Assert.True(_common.GetTextFileVB6(file, text))
        ' A file written with LF line breaks comes back with CrLf after every line, the last line
        ' included.
        Assert.Equal("first" & vbCrLf & "second" & vbCrLf, text)
        Assert.False(_common.GetTextFileVB6(IO.Path.Combine(Folder, "absent.txt"), text))
        ' A missing file returns False and sets the output text to "".
        Assert.Equal("", text)
    End Sub
End Class
