' Contract with two ways to run every analysis: directly, or queued under an enuSymbolCommand.
Imports System.Runtime.InteropServices

<Guid("4366D79F-6F4D-4BA9-A09E-FFCDF61BF128")> _
Public Interface IAnalyzeServer
    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
End Interface
