''' <summary>
''' Looks up entries of the tables that the caller hands in.
''' </summary>
Public Class GL_SLTable

    ''' <summary>
    ''' 【使用関数】
    ''' </summary>
    ''' <param name="i_strMsgCd">[IN]メッセージコード</param>
    ''' <param name="i_lngMsgFileNum">[IN]メッセージテーブル数</param>
    ''' <param name="i_udtSysMsgTbl">[IN]メッセージテーブル</param>
    ''' <param name="o_lngArr">[OUT]該当する要素番号</param>
    ''' <param name="o_lngErr">[OUT]-1:内容にNULLあり -2:コードなし</param>
    ''' <returns>成否(TRUE:該当あり FALSE:該当なし)</returns>
    ''' <remarks>システムメッセージ検索。コードは最初のNULLまでで比較する</remarks>
    Public Function SysMsgChg(ByRef i_strMsgCd As String, ByRef i_lngMsgFileNum As Integer, ByRef i_udtSysMsgTbl As ClsVariable.TBL_SYSMSG_INFO, _
                              ByRef o_lngArr As Integer, ByRef o_lngErr As Integer) As Boolean
        SysMsgChg = False
        o_lngArr = 0
        o_lngErr = -2

        For i As Integer = 0 To i_lngMsgFileNum - 1
            With i_udtSysMsgTbl.Msg(i)
                Dim strCd As String = .Msg_Cd & vbNullChar
                If Left(strCd, InStr(strCd, vbNullChar) - 1) = i_strMsgCd Then
                    If .Msg_Lbl Is Nothing OrElse .Sys_Msg1 Is Nothing OrElse .Sys_Msg2 Is Nothing Then
                        o_lngErr = -1
                        Exit Function
                    End If
                    o_lngArr = i
                    o_lngErr = 0
                    SysMsgChg = True
                    Exit Function
                End If
            End With
        Next
    End Function

End Class
