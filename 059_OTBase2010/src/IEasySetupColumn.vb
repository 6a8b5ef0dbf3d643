' One setup column with an ordinal and a timeframe; GetColor takes a data object and record,
' passes back a rule number and a colour index, and returns a Boolean.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Summary description for IEasySetupColumn.
''' </summary>
<Guid("DB148F4E-E644-40f3-A10C-32C1270D6CB7")> _
Public Interface IEasySetupColumn
  Property Ordinal() as Integer
  Property Timeframe() as Integer
  Function GetColor(oDP as COTDPBase, nRec as Integer, byRef nRuleTriggered as Integer, Byref nColorIndex as Integer) as Boolean
End Interface 'IEasySetupColumn
