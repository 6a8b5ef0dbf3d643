' Declares the contract for a stop and a separate collector of stops. CalculateExit works on one
' trade from an entry record and entry value and reports back through the ByRef TypeExitInfo and
' advisor arrays. Plot draws onto an IOTSystemPlot using advisor arrays of the same shape. A block
' of settable options serves optimization. INSStopInfo takes plottables through AddStop and
' exposes their settings by stop index and parameter index.
Imports System.Runtime.InteropServices

<Guid("45FDD7C4-37D6-41B5-A222-4AA243630351")> _
Public Interface INSStops

    <Guid("E6FA0334-F129-4544-A660-110A9D4969AA")> _
    Enum enuEntryCalcOptions As Integer
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    <Guid("0A69849C-08F7-4D34-BEDD-8B48B59866E3")> _
    Structure TypeExitInfo

        Dim nExitBar As Integer
        Dim nSigExit As enuStops
        Dim fCurrentLossLevel As Single
        Dim fNextLossLevel As Single
        Dim fCurrentProfitLevel As Single
        Dim fNextProfitLevel As Single
        Dim fThreshold As Single
        Dim bActive As Boolean
        Dim nActiveBar As Integer
        Dim bDirection As Boolean
    End Structure

    ReadOnly Property StopLossType() As Boolean

    Sub CalculateExit( _
        ByVal bLong As Boolean, _
        ByVal oDP As INSDP, _
        ByVal oIndicators As INSIndicatorLib, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByRef anLongAdvisor() As Short, _
        ByRef anShortAdvisor() As Short, _
        ByRef tExitInfo As TypeExitInfo)

    Sub Plot( _
        ByVal oDP As INSDP, _
        ByVal oSignals As IOTSignals, _
        ByVal oIndicators As INSIndicatorLib, _
        ByVal oPlot As IOTSystemPlot, _
        ByRef anLongAdvisor() As Short, _
        ByRef anShortAdvisor() As Short)

    '*************************************
    ' Optimization properties and methods
    '************************************
    Property Term() As enuTerm
    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    ''' <summary>
    ''' TermUsed, CalcOptionUsed and ActiveOptionUsed are read-only flags that sit beside the
    ''' settable Term, EntryCalcOption and Active.
    ''' </summary>
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean

    ''' <summary>
    ''' The stop level comes back only through ByRef fStopLevel; every other argument is passed
    ''' ByVal.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

    ReadOnly Property PriceBased() As Boolean

    Property Active() As Boolean

    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface

<Guid("60FDBC11-4D95-40E7-8EFF-C8588DC1A6FC")> _
Public Interface INSStopInfo

    Function AddStop(ByVal oStop As INSPlottable) As Integer

    ReadOnly Property NumStops() As Integer
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ''' <summary>
    ''' ParamValue is addressed by a stop index and then a parameter index. UsesClose,
    ''' EntryCalcOption, Unit and NumParams take the same stop index.
    ''' </summary>
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface
