' Pairs a device scale with a user scale, plus use, log-scale and chart-zone settings.
Imports System.Runtime.InteropServices

<Guid("4411576B-C8AE-4D2C-9225-CCFE3D833EDD")> _
Public Structure TypeUserScale
    Public tDevScale As tScale
    Public tUserScale As tScale
    Public bUsed As Boolean
    Public bLogScale As Boolean
    Public nChartZone As enuPCDChartZone
    Public bUseThisScale As Boolean
End Structure
