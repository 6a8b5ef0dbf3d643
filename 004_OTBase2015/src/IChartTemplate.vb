' Fills anColor ByRef with colors for records nStartRec to nEndRec of a chart zone and area.
Option Explicit On

Imports OpenTickDMS.Common

Public Interface IChartTemplate
	Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String,
			ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean
End Interface
