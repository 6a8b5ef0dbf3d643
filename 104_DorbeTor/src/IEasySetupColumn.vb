' A setup column has an ordinal and a timeframe. GetColor evaluates it at one record of a data
' object and returns the triggered rule and colour index through ByRef outputs.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("F97F4E3E-640C-4F2A-8E45-7C055DAB7413")>
Public Interface IEasySetupColumn
    Property Ordinal() As Integer

    Property Timeframe() As Integer

    'Returns the color at the latest signal
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer,
                      ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
