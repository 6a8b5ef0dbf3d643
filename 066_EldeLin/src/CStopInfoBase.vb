''' <summary>
''' Declares the abstract contract for a collection of stops exposed through INSStopInfo. Subclasses
''' store the stops and answer per-index queries for name, unit, use of the close, entry option and
''' parameter values. Stops added through the interface are cast to CStopBase before they reach the
''' abstract AddStop.
''' </summary>
Public MustInherit Class CStopInfoBase
    Implements INSStopInfo

    Sub New()
    End Sub

#Region " Overriden Base Class Methods Here "
#End Region

    Public MustOverride Sub Dispose()

    Public MustOverride Sub AddStop(ByVal oStop As CStopBase)

    Private Function INSStopInfo_AddStop(ByVal oStop As INSPlottable) As Integer Implements EldeLin.INSStopInfo.AddStop
        ' CType throws InvalidCastException if the plottable is not a CStopBase.
        Call AddStop(CType(oStop, CStopBase))
    End Function

    Public MustOverride ReadOnly Property NumStops() As Integer Implements EldeLin.INSStopInfo.NumStops
    Default Public MustOverride ReadOnly Property Name(ByVal nStop As Integer) As String
    Public MustOverride ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit Implements EldeLin.INSStopInfo.Unit
    Public MustOverride ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean Implements EldeLin.INSStopInfo.UsesClose
    Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As EldeLin.INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption
    Public MustOverride ReadOnly Property NumParams(ByVal nStop As Integer) As Integer Implements INSStopInfo.NumParams
    Public MustOverride ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single Implements INSStopInfo.ParamValue

End Class
