''' <summary>
''' VB6-style record types that the date and message helpers pass ByRef. Every field is a String;
''' the caller builds and fills the tables.
''' </summary>
Public Class ClsVariable

    ''' <summary>
    ''' 元号テーブル
    ''' </summary>
    Public Structure TBL_MAS_CALENDER_INFO
        Public era() As TBL_CLS_ERA
    End Structure

    ''' <summary>
    ''' 元号情報(開始・終了年月日はyyyymmdd、chg_yearは元年の前年の西暦年)
    ''' </summary>
    Public Structure TBL_CLS_ERA
        Public start_date As String
        Public end_date As String
        Public chg_year As String
        Public output_cd As String
        Public era_name As String
    End Structure

    ''' <summary>
    ''' 和暦情報
    ''' </summary>
    Public Structure ERA_DATA_INFO
        Public era_cd As String
        Public jp_year As String
        Public month_Renamed As String
        Public day_Renamed As String
        Public era_dat As String
        Public reserved1 As String
    End Structure

    ''' <summary>
    ''' 西暦情報
    ''' </summary>
    Public Structure YEAR_DATA_INFO
        Public year_Renamed As String
        Public month_Renamed As String
        Public day_Renamed As String
        Public year_dat As String
        Public reserved1 As String
    End Structure

    ''' <summary>
    ''' システムメッセージテーブル
    ''' </summary>
    Public Structure TBL_SYSMSG_INFO
        Public Msg() As TBL_CLS_SYSMSG
    End Structure

    ''' <summary>
    ''' システムメッセージ(各項目はNULL終端)
    ''' </summary>
    Public Structure TBL_CLS_SYSMSG
        Public Msg_Cd As String
        Public Msg_Lbl As String
        Public Sys_Msg1 As String
        Public Sys_Msg2 As String
    End Structure

End Class
