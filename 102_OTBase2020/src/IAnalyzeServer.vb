''' <summary>
''' Runs all analysis at once, or queued under a given symbol command.
''' </summary>
<System.Runtime.InteropServices.Guid("8BBBE6AB-94D5-4D13-89AA-A57D28DC8CBD")> Public Interface IAnalyzeServer

    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)

End Interface
