' One setup column with an ordinal and a timeframe; GetColor passes back the rule triggered and
' the colour index for one record.
Imports System.Runtime.InteropServices

<GuidAttribute("2FE6ACA5-6DAD-47DA-8C35-F86E4698F658")> _
Public Interface IEasySetupColumn

    Property Ordinal() As Integer
    Property Timeframe() As Integer

    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
