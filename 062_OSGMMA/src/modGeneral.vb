''' <summary>
''' Holds shared constants: a trace text file name, colour values packed as Integer, and a floor
''' value for Single data.
''' </summary>
Module modGeneral
    Public Const VBTRACETXTFILE As String = "GMMA.txt"

    ''' <summary>
    ''' These colours are plain Integer values, unlike the Drawing.Color values that CGMMAInd passes
    ''' to its display settings.
    ''' </summary>
    Public Const DARKGREY As Integer = &H808080    '8421504
    Public Const DARKRED As Integer = &HFF
    Public Const BRIGHTRED As Integer = &H80FF
    Public Const BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000
    Public Const WHITE As Integer = &HFFFFFF
    Public Const BLACK As Integer = &H0
    ''' <summary>
    ''' Equals Single.MinValue, the lowest finite Single value.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38
End Module
