' Values for TypeAnalyzeSettings.nAnalyzedStrategies: none, all or specified, numbered 0 to 2.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("FD018112-B69A-4066-B063-524E2F60112F")> _
Public Enum enuAnalyzedStrategies
    enuNone
    enuAll
    enuSpecified
End Enum
