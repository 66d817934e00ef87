''' <summary>
''' Holds one title's text, center point, font settings and vertical-writing flag, with separate
''' start positions for vertical and horizontal text; it contains no logic.
''' </summary>
Public Class clsTitleData
    Public Property Value As String
    Public Property CenterX As Single
    Public Property CenterY As Single
    Public Property FontName As String
    Public Property FontSize As Single

    ''' <summary>
    ''' System.Drawing.FontStyle is a flags enum, so styles such as Bold and Italic can be combined
    ''' with Or.
    ''' </summary>
    Public Property FontStyle As Drawing.FontStyle

    ''' <summary>
    ''' 縦書き有効=true/無効=false
    ''' </summary>
    Public Property VerticalWriting As Boolean

    ''' <summary>
    ''' 縦書きテキストの位置
    ''' </summary>
    Public Property StartPoint_Ver As Single
    ''' <summary>
    ''' 横書きテキストの位置
    ''' </summary>
    Public Property StartPoint_Hor As Single

End Class
