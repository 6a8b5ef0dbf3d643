'***************************************************************************************************************************
'*  IOTAnalyzeNotify.vbc-handle the various classes that perform the analysis
'***************************************************************************************************************************
Option Strict On
Imports System.Math

<Runtime.InteropServices.Guid("C03A9F6C-FAB5-4C3C-A68B-AA96823E9C5A")> Public Interface IOTAnalyzeNotify

  ''' <summary>
  ''' The values are implicit: enuAnalysis_SeizePtrUsage is 0, enuAnalysis_PtrChanged 1 and
  ''' enuAnalysis_StatusChanged 2. New members added at the end keep the existing numbers.
  ''' </summary>
  <Runtime.InteropServices.Guid("49449049-072D-4E4C-A271-701ABD158D8E")> Enum enuAnalysisChangedType
    enuAnalysis_SeizePtrUsage
    enuAnalysis_PtrChanged
    enuAnalysis_StatusChanged
  End Enum

  ''' <summary>
  ''' Each notification has a DSS twin with the same parameters. The change pair adds an
  ''' enuAnalysisChangedType message, and all of them name the timeframe.
  ''' </summary>
  Sub NotifyVote(oAnalysis As IAnalyze, nPeriodicity As enuPeriodicity, nCompression As Short)
  Sub NotifyVoteDSS(oAnalysis As IAnalyze, nPeriodicity As enuPeriodicity, nCompression As Short)
  Sub NotifyChange(oAnalysis As IAnalyze, nMessage As enuAnalysisChangedType, nPeriodicity As enuPeriodicity, nCompression As Short)
  Sub NotifyChangeDSS(oAnalysis As IAnalyze, nMessage As enuAnalysisChangedType, nPeriodicity As enuPeriodicity, nCompression As Short)
  ReadOnly Property Name() As String

End Interface
