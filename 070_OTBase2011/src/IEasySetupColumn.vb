' A setup column with an ordinal and timeframe that reports, for one data record, a color index
' and the rule triggered.
Imports System.Runtime.InteropServices

<Guid("2301F8F3-27F3-4B28-9071-5D58FB813B5C")> Public Interface IEasySetupColumn
    Property Ordinal As Integer
    Property Timeframe As Integer

    Function GetColor(oDP As COTDPBase, nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
