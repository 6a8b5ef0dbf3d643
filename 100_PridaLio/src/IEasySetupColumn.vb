' Column of a setup with ordinal and timeframe; GetColor takes a data provider and record and
' returns rule and color index through ByRef.
Imports System.Runtime.InteropServices

<GuidAttribute("9FA115E7-2459-4070-8D9A-310416E864D2")> _
Public Interface IEasySetupColumn
#Region "Properties"
    Property Ordinal() As Integer
    Property Timeframe() As Integer
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

#End Region

End Interface
