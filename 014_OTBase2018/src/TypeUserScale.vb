' Pairs a device scale with a user scale for a chart zone, plus used, log and use-this-scale
' flags.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("6054B8AD-59A1-48BD-A07C-E8D4A568526F")> _
Public Structure TypeUserScale
    Public tDevScale As tScale
    Public tUserScale As tScale
    Public bUsed As Boolean
    Public bLogScale As Boolean
    Public nChartZone As enuPCDChartZone
    Public bUseThisScale As Boolean
End Structure
