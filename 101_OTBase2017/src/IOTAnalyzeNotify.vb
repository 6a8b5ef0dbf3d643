' Callback interface told about vote results and analysis changes for a periodicity and
' compression pair, with DSS variants of both calls. Each call passes the IAnalyze concerned.
Imports System.Runtime.InteropServices

<Guid("CA19A9DD-074C-46CA-967B-7D9E0272AEB3")> Public Interface IOTAnalyzeNotify

    ''' <summary>
    ''' Values are 0, 1 and 2 in declaration order.
    ''' </summary>
    <Guid("237CA58B-41E1-437A-8CC1-8CAC0C9C8E0D")> Enum enuAnalysisChangedType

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
