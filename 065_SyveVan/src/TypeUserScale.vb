' Pairs a deviation scale with an aligned scale for one chart zone, plus use and logarithmic
' flags.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("ADBD92C8-6AF3-48A2-A31A-2F73B2EE2129")>
Public Structure TypeUserScale
    Dim tDevScale As tScale 'deviation scale
    Dim tUserScale As tScale 'aligned scale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean

    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean

End Structure
