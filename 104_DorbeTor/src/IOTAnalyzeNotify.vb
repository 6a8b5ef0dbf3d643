' Callback contract for listeners of an analysis: it is told when a vote completes and when
' analysis data changes, each time with the periodicity and compression involved. Every
' notification has a DSS twin with identical parameters, and the nested enum lists the kinds of
' change.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("FE1DA913-E480-4084-94DE-4DD9D4798245")> _
   Public Interface IOTAnalyzeNotify
       ' Analysis change notification
       <Runtime.InteropServices.Guid("322C00C5-F51D-4A3C-9BDF-60995FD9E73E")> _
       Enum enuAnalysisChangedType As Integer
           ''' <summary>
           ''' Only the first member is given an explicit value of 0; the rest follow as 1 and 2 by
           ''' declaration order.
           ''' </summary>
           enuAnalysis_SeizePtrUsage = 0
           enuAnalysis_PtrChanged
           enuAnalysis_StatusChanged
       End Enum

       ' Analysis vote completed
       Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
       Sub NotifyVoteDSS(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

       ' Analysis data changed
       Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
       Sub NotifyChangeDSS(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

       ReadOnly Property Name() As String
   End Interface
