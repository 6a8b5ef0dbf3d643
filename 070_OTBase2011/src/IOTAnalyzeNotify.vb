' Declares a listener that receives NotifyVote and NotifyChange calls carrying the IAnalyze and a
' timeframe; a change also carries one of three enuAnalysisChangedType values, and Name identifies
' the listener.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("2555BE78-5C6B-4C50-B188-2C6279802ACD")> _
Public Interface IOTAnalyzeNotify
    <Guid("0DC3C6AA-9120-4609-80AD-B534B711C936")> _
    Enum enuAnalysisChangedType
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged
    End Enum
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
End Interface
