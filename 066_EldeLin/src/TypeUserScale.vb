' Pairs a device scale with a user scale for one chart zone, with used, log-scale and use-this
' flags.
Imports System.Runtime.InteropServices

<Guid("F1155677-EF16-47E0-9CB8-F62FDA9D5D79")> _
Public Structure TypeUserScale
    Public tDevScale As tScale
    Public tUserScale As tScale
    Public bUsed As Boolean
    Public bLogScale As Boolean
    Public nChartZone As enuPCDChartZone
    Public bUseThisScale As Boolean
End Structure
