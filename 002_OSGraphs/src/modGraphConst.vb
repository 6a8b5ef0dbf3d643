Option Explicit On
Option Strict On

''' <summary>
''' Identifiers of this library: the base of application error numbers and this library's offset
''' in it (CDrawTironeLevels names its application with their sum).
''' </summary>
Friend Module modGraphConst
    Friend Const constAppId As Integer = vbObjectError
    Friend Const constNSGraphs As Integer = 2
End Module
