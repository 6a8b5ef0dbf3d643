' Declares plotting records: a plot template that names a plot type, a ProgID, a plottable object
' and a chart zone; a pair of Double values; and a user scale that pairs device and user tScale
' values with usage and log flags.
Imports System.Runtime.InteropServices

#Region "TypePlotTemplate"
<Guid("5C70A691-D968-4C9E-9F43-935F3122C099")> Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String
    ''' <summary>
    ''' This is an interface reference, so copies of a template share one plottable object.
    ''' </summary>
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure
#End Region

#Region "TypePoint"
<Guid("71EC9797-D625-46F4-887A-827614DB3A54")> Public Structure TypePoint
    Dim dX As Double
    Dim dY As Double
End Structure
#End Region

#Region "TypeUserScale"
<Guid("65A8E2CA-3E23-462D-9D2C-51BBFB053EDC")> Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure
#End Region
