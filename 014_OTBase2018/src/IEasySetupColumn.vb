' One setup column at an ordinal and timeframe; GetColor evaluates a record and returns rule and
' color index by reference.
Imports System.Runtime.InteropServices

<Guid("88DA67C2-A278-4AEB-9EEC-083287885336")> _
Public Interface IEasySetupColumn

    Property Ordinal() As Integer
    Property Timeframe() As Integer
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
