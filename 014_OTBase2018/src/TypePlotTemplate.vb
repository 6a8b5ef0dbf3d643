' Ties a plot type, ProgID and plottable object to the chart zone it draws in.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("16C2B2ED-9304-4092-AEC7-0390B641C9F6")> _
Public Structure TypePlotTemplate
    Public nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone
End Structure
