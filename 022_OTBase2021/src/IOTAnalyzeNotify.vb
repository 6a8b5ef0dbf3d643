' Declares a listener that an analysis, passed as IAnalyze, reports to for a periodicity and
' compression pair. There are plain and DSS variants of a vote notice and of a change notice, and
' the change notice carries an enuAnalysisChangedType.
Imports System.Runtime.InteropServices
<Guid("249879EA-4315-4208-A190-2EDAE0BF3179")> _
Public Interface IOTAnalyzeNotify

    <Guid("6233E8DA-6597-4746-8BEB-09DFD11C4048")> _
    Enum enuAnalysisChangedType As Integer
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged
    End Enum

    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyVoteDSS(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChangeDSS(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String

End Interface
