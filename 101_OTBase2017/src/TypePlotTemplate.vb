' Describes a plot by its type, the ProgID of its study, a plottable object and the chart zone it
' goes in.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C8F980ED-B758-4BD9-ACC7-06ED764FD469")> Public Structure TypePlotTemplate
    Dim nType As OTBase2017.enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String 'progid for study
    Public oPlottable As OTBase2017.INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure
