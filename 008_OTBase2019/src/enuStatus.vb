' Data status values from not loaded (0) to backtested (4).
Imports System.Runtime.InteropServices

<Guid("BE0C4D4B-42EA-424D-BA1E-06BBEB8F0261")> _
Public Enum enuStatus
    enuNotLoaded
    enuAvailable
    enuAnalyzed
    enuForwardTested
    enuBacktested
End Enum
