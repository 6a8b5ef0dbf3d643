' Starts a full analysis run, either directly or queued with a given symbol command.
Imports System.Runtime.InteropServices

<Guid("15E647ED-1E67-49D7-A70D-3BDBDB2E5A15")>
Public Interface IAnalyzeServer
    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
End Interface
