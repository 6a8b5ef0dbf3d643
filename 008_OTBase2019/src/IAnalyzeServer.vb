''' <summary>
''' Runs all analysis, either directly or queued with a symbol command.
''' </summary>
<Runtime.InteropServices.Guid("26FA7A27-A971-4F43-8EE2-8E5AE1D5C1BA")> Public Interface IAnalyzeServer
    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
End Interface
