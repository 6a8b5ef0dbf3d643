' Describes a plot: its type, a ProgID string, an INSPlottable object and its chart zone.
Imports System.Runtime.InteropServices

<Guid("6305179F-C452-4099-83CA-5B921F7C9643")> _
Public Structure TypePlotTemplate
    Public nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone      ' comes in handy to build chartwindows
End Structure
