' Declares chart templates that fill a ByRef color array for a record range, and a manager that
' looks templates up by name.
Option Strict On


Public Interface IChartTemplate
    Function GetColorArray(oDP As COTDPBase, nChartZone As enuPCDChartZone, sArea As String, nStartRec As Integer, nEndRec As Integer, ByRef anColor() As Integer) As Boolean
End Interface

Public Interface IChartTemplateManager
    Function GetTemplate(sName As String, bCreateIfMissing As Boolean) As IChartTemplate
End Interface
