''' <summary>
''' Declares the stop-information contract as an abstract class: subclasses supply the stop list and
''' every per-stop property, while the interface's AddStop is routed through a private bridge to the
''' overridable AddStop that takes a CStopBase.
''' </summary>
Public MustInherit Class CStopInfoBase
    Implements OTBase2018.INSStopInfo

    ''' <summary>
    ''' Protected, so only derived classes can create an instance.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub
    Public MustOverride Sub Dispose()


#Region "INSStopInfo interface"
    Public MustOverride Sub AddStop(ByVal oStop As CStopBase)
    Public MustOverride ReadOnly Property NumStops() As Integer Implements OTBase2018.INSStopInfo.NumStops
    ''' <summary>
    ''' Passes the interface's plottable argument to the abstract AddStop, which needs it converted
    ''' to CStopBase when called.
    ''' </summary>
    Private Function oAddStop(ByVal oStop As OTBase2018.INSPlottable) As Integer Implements OTBase2018.INSStopInfo.AddStop
        AddStop(oStop)
    End Function
    Public MustOverride ReadOnly Property Unit(ByVal nStop As Integer) As OTBase2018.enuPriceUnit Implements OTBase2018.INSStopInfo.Unit
    Public MustOverride ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean Implements OTBase2018.INSStopInfo.UsesClose
    Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As OTBase2018.INSStops.enuEntryCalcOptions Implements OTBase2018.INSStopInfo.EntryCalcOption
    Public MustOverride ReadOnly Property NumParams(ByVal nStop As Integer) As Integer Implements OTBase2018.INSStopInfo.NumParams
    Public MustOverride ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single Implements OTBase2018.INSStopInfo.ParamValue

#End Region

End Class
