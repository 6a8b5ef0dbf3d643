' Declares the COM-visible callback a listener implements to hear from an IAnalyze. NotifyVote
' reports a vote on a timeframe, NotifyChange carries an enuAnalysisChangedType reason, and Name
' identifies the listener.
Imports System.Runtime.InteropServices

<Guid("9475288B-975C-449E-8F28-3CDA4593F952")> Public Interface IOTAnalyzeNotify
    ''' <summary>
    ''' Members take implicit values 0 to 2 in declaration order, so reordering them changes what
    ''' COM callers receive.
    ''' </summary>
    <Guid("38B81F46-5DEC-4845-9D05-677E1302ADD8")> Enum enuAnalysisChangedType
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged

    End Enum

    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
End Interface
