Option Explicit On
Option Strict ON

Module modGeneral

    ''' <summary>
    ''' Colors are packed as &amp;HBBGGRR, with red in the low byte, unlike System.Drawing.Color.
    ''' </summary>
    Public Const DARKGREY As Integer = 8421504 ' In the form &HBBGGRR
    Public Const DARKRED As Integer = 255 ' In the form &HBBGGRR
    Public Const BRIGHTRED As Integer = 33023 ' In the form &HBBGGRR
    Public Const BRIGHTPURPLE As Integer = 16736480
    Public Const GREEN As Integer = 49152
    Public Const WHITE As Integer = 16777215
    Public Const BLACK As Integer = 0


    ''' <summary>
    ''' The most negative finite Single value.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38F

    Public Const LOGFILE As String = "ot.log"

End Module
