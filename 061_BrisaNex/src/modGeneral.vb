Option Explicit On
Option Strict On

''' <summary>
''' Unnamed-modifier module is Friend, so goMouse starts as Nothing and stays assembly-only.
''' </summary>
Module modGeneral

    '   Publicly available global variables:
    Friend goMouse As EldeLin.INSMouse
    Public Const VBTRACETXTFILE As String = "MoneyZone.txt"

End Module
