Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Represents a full run or partial run
''' </summary>
''' <remarks>This also can be represented as a boolean (0 or 1).  
''' Do not remove 1 since that would cause existing UIs to break</remarks>
<Guid("d43919bf-4b47-4256-b5c6-73a9cbd8a545")> _
Public Enum enumRunType
    ''' <summary>Run only last bar</summary>
    enuPartialRun = 1
    ''' <summary>Run all bars. Used at startup.</summary>
    enuFullRun
End Enum
