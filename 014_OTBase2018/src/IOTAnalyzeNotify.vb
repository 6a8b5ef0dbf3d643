' Receives notifications about an IAnalyze for one periodicity and compression pair. NotifyVote
' carries no message, while NotifyChange carries an enuAnalysisChangedType value. Each of the two
' has a DSS twin with identical arguments. Name identifies the receiver.
Imports System.Runtime.InteropServices

<Guid("D240B1F9-8E1A-42ED-9455-CBFC4FD00C2F")> _
Public Interface IOTAnalyzeNotify
    <Guid("73B48BE7-09F5-434F-A0E4-D177D9347038")> _
    Enum enuAnalysisChangedType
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
