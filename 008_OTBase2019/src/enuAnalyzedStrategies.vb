Imports System.Runtime.InteropServices

''' <summary>
''' types of analyzed strategies
''' </summary>
<Guid("CD187FCE-2690-45DD-82E2-015D6580C86A")> _
Public Enum enuAnalyzedStrategies
    ''' <summary>
    ''' No explicit values, so enuNone is 0 and the default.
    ''' </summary>
    enuNone
    enuAll
    enuSpecified
End Enum
