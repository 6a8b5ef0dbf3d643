' Holds a device tScale and a user tScale, flags for use, log scaling and whether this scale
' applies, and its chart zone.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("1EAE401D-245B-4C98-B28C-DD0B3B47A708")> Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As OTBase2017.enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure
