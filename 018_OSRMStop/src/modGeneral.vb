Module modGeneral
    ''' <summary>
    ''' Colors are plain packed Integer values, and the constant names are the only label they
    ''' carry.
    ''' </summary>
    Public Const DARKGREY As Integer = 8421504
    Public Const DARKRED As Integer = 255
    Public Const BRIGHTRED As Integer = 33023
    Public Const BRIGHTPURPLE As Integer = 16736480
    Public Const GREEN As Integer = 49152
    Public Const YELLOW As Integer = 65535
    Public Const WHITE As Integer = 16777215
    Public Const BLACK As Integer = 0

    ''' <summary>
    ''' Bare file name with no folder part.
    ''' </summary>
    Public Const LOGFILE As String = "VisualTrader.log"

    ' Visible constant used in Optimization to indicate no target value has been set
    Public Const FLT_FLOOR As Single = -3.4028235E+38
End Module
