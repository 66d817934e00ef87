''' <summary>
''' Checks the error and message dialogs and the message table lookup. DialogAnswer presses a chosen
''' button on whatever dialog each call opens, and records its caption. Some tests also read back
''' the log line a call writes. The message table has four rows, but the tests search only the first
''' 3, so the fourth row is never reached.
''' </summary>
Public Class DialogTests
    Inherits TempFolderTest

    Private ReadOnly _common As New fentaRio.GL_CommonVB6

    ''' <summary>
    ''' Every field gets a trailing NULL because SysMsgChg compares the code only up to the first
    ''' NULL.
    ''' </summary>
    Private Shared Function Message(code As String, label As String, box As String, log As String) As ClsVariable.TBL_CLS_SYSMSG
        Return New ClsVariable.TBL_CLS_SYSMSG With {.Msg_Cd = code & vbNullChar, .Msg_Lbl = label & vbNullChar, .Sys_Msg1 = box & vbNullChar, .Sys_Msg2 = log & vbNullChar}
    End Function

    ''' <summary>
    ''' N001 has no Sys_Msg2, so the lookup reports -1 for it. X001 is the fourth row and lies
    ''' beyond the count of 3, so it reports -2.
    ''' </summary>
    Private ReadOnly _messages As New ClsVariable.TBL_SYSMSG_INFO With {.Msg = {
        Message("Q001", "01", "XXXXを削除しますか？", "削除確認"),
        Message("E001", "03", "XXXXのYYYYでZZZZが発生しました。", "XXXX/YYYY/ZZZZ"),
        New ClsVariable.TBL_CLS_SYSMSG With {.Msg_Cd = "N001" & vbNullChar, .Msg_Lbl = "04" & vbNullChar, .Sys_Msg1 = "no log text" & vbNullChar},
        Message("X001", "01", "beyond the count", "")}}

    <Fact>
    Public Sub DispVbErrorVB6_ShowsDialogUntilOk()
        Using answer As New DialogAnswer("OK")
            Assert.True(_common.DispVbErrorVB6("Menu", "Form1.Load", "起動", "初期化", 13, "型が一致しません。"))
            ' The caption is the program name followed by " - システムエラー発生".
            Assert.Equal("Menu - システムエラー発生", answer.Caption)
        End Using
        Using answer As New DialogAnswer("OK")
            ' An empty procedure name returns False before any dialog opens, so Caption stays
            ' Nothing.
            Assert.False(_common.DispVbErrorVB6("Menu", "", "起動", "初期化", 13, "型が一致しません。"))
            Assert.Null(answer.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub VbErrorVB6_LogsWarningAfterDialog()
        Dim log As String = IO.Path.Combine(Folder, "system.log")
        Using New DialogAnswer("OK")
            Assert.True(_common.VbErrorVB6("Menu", log, "Form1.Load", "起動", "初期化", 13, "型が一致しません。"))
        End Using

        Dim line As String = IO.File.ReadAllLines(log, Text.Encoding.GetEncoding(932)).Single()
        ' The log line has the Warning tag, then error number 13 padded to 9 columns, then the
        ' description.
        Assert.EndsWith("  Warning      fentaRio            13       型が一致しません。", line)
    End Sub

    <Theory>
    <InlineData("Yes", 6)>
    <InlineData("No", 7)>
    Public Sub DispMsgBoxVB6_QuestionReturnsButtonPressed(button As String, expected As Short)
        Dim rtnCd As Short
        Using answer As New DialogAnswer(button)
            Assert.True(_common.DispMsgBoxVB6("Menu", "", "Q001", "顧客", "", "", 3, _messages, rtnCd))
            Assert.Equal("Menu", answer.Caption)
        End Using
        ' The result is the button's MsgBoxResult value: 6 for Yes and 7 for No.
        Assert.Equal(expected, rtnCd)
    End Sub

    <Fact>
    Public Sub DispMsgBoxVB6_ErrorMessageLogsFilledText()
        Dim log As String = IO.Path.Combine(Folder, "system.log")
        Dim rtnCd As Short
        Using New DialogAnswer("OK")
            Assert.True(_common.DispMsgBoxVB6("Menu", log, "E001", "顧客", "登録", "エラー", 3, _messages, rtnCd))
        End Using

        Assert.Equal(CShort(MsgBoxResult.Ok), rtnCd)
        Dim line As String = IO.File.ReadAllLines(log, Text.Encoding.GetEncoding(932)).Single()
        ' XXXX, YYYY and ZZZZ in the log text are replaced by the three fill arguments in order.
        ' The code E001 is padded to 9 columns.
        Assert.EndsWith("  Warning      fentaRio            E001     顧客/登録/エラー", line)
    End Sub

    <Theory>
    <InlineData("Z999")>
    <InlineData("N001")>
    Public Sub DispMsgBoxVB6_LookupFailureWarnsAndReturnsFalse(code As String)
        Dim rtnCd As Short = 99
        Using answer As New DialogAnswer("OK")
            ' A failed lookup still shows a warning dialog under the program name, then returns
            ' False with rtnCd set to 0.
            Assert.False(_common.DispMsgBoxVB6("Menu", "", code, "", "", "", 3, _messages, rtnCd))
            Assert.Equal("Menu", answer.Caption)
        End Using
        Assert.Equal(0S, rtnCd)
    End Sub

    <Theory>
    <InlineData("E001", True, 1, 0)>
    <InlineData("N001", False, 0, -1)>
    <InlineData("X001", False, 0, -2)>
    <InlineData("Z999", False, 0, -2)>
    Public Sub SysMsgChg_FindsCodeAmongFirstEntries(code As String, found As Boolean, index As Integer, err As Integer)
        ' Both outputs start at 99 to show that every path writes them. When the code is not
        ' found, the index stays 0.
        Dim arr As Integer = 99
        Dim errCd As Integer = 99

        Assert.Equal(found, New GL_SLTable().SysMsgChg(code, 3, _messages, arr, errCd))
        Assert.Equal(index, arr)
        Assert.Equal(err, errCd)
    End Sub
End Class
