Imports System.Runtime.InteropServices

''' <summary>
''' Explicit numbers pin each member, so renumbering changes what any saved integer maps to;
''' Fibonacci is the 0 default.
''' </summary>
<Guid("7E90E1A3-530F-46A3-9A62-6594B2AA581B")> Public Enum enuTargetMethod
    enuTargetFibonacci = 0              ' Retracement with Reference Swings
    enuTargetTirone = 1                 ' Target based on buy- and sell-setups
    enuTargeFibExtensions = 2           ' Extension with three points (start/end of swing + retracement)
    enuTargetCustom = 3                 ' Target method implemented in Alchemy
End Enum
