' Describes one plot: its type, ProgID, INSPlottable object, and the chart zone it is drawn in.
Imports System.Runtime.InteropServices

<Guid("4B5B5656-067F-4109-B4F6-4A64E7F93BB7")> _
    Public Structure TypePlotTemplate
    Public nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone
End Structure
