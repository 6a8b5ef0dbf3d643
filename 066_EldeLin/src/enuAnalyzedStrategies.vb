' Which strategies to analyze: none, all, or only specified ones. Zero is none.
Imports System.Runtime.InteropServices

<Guid("AF9485DD-8D82-464E-95CB-235D91C89FBB")> _
    Public Enum enuAnalyzedStrategies As Integer
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum
