Imports System.Runtime.InteropServices

<Guid("E4890AE6-319B-4B5D-95C1-AB6A2E441578")> _
Public Interface INSStops
    ReadOnly Property StopLossType() As Boolean   ' True => stops are for loss management, False => stops are for profit taking

    ''' <summary>
    ''' The structure is nested in the interface and has its own Guid. CalculateExit takes it ByRef,
    ''' so the implementation writes its results into the caller's copy.
    ''' </summary>
    <Guid("47FE0B2F-4B2A-48A9-935E-A6D5401A343D")> _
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

    ' EntryCalcOption determines how the stop uses the entry bar.
    ' A loss stop can use enuHighLow, enuClose or enuEntry
    ' A profit stop can use enuClose or enuEntry.
    ' Use the EntryCalcOptionUsed property to determine whether the option is used or not.
    <Guid("22BB6C31-A18E-434B-9A3B-E2298EC2A2CB")> _
    Enum enuEntryCalcOptions
        ''' <summary>
        ''' Values are implicit, numbered 0 to 3 in declaration order. Inserting or reordering
        ''' members changes the numbers stored or marshalled for existing options.
        ''' </summary>
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    ' *********************************************************
    ' A P P L I E S   T O   B O T H   L O S S A N D   P R O F I T   S T O P S
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                      ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                      ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)
    ''' <summary>
    ''' The advisor arrays are ByRef here as in CalculateExit, so either call may replace them.
    ''' </summary>
    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, _
              ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    ' *************************************************************************
    ' A P P L I E S   T O   T R A C K I N G   A N D   T A K E   P R O F I T   S T O P S

    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    ''' <summary>
    ''' The enum type is qualified with INSStops because it is nested inside this interface.
    ''' </summary>
    Property EntryCalcOption() As INSStops.enuEntryCalcOptions
    Property Term() As enuTerm
    ''' <summary>
    ''' Reports whether Term applies to this stop.
    ''' </summary>
    ReadOnly Property TermUsed() As Boolean

    ''' <summary>
    ''' Reports whether EntryCalcOption applies to this stop.
    ''' </summary>
    ReadOnly Property CalcOptionUsed() As Boolean

    ' this calculates the stop level at the BarOfLastEntry given an entry price.
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                       ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)


    ' *************************************************************************
    ' A P P L I E S   T O   T A K E   P R O F I T   S T O P S

    ' misc property
    ReadOnly Property PriceBased() As Boolean

    ' Active Profit Takers
    ReadOnly Property ActiveOptionUsed() As Boolean
    ''' <summary>
    ''' Settable, but per the warning below callers keep it enabled.
    ''' </summary>
    Property Active() As Boolean

    ' WARNING!  PLEASE IGNORE THE ABOVE FLAG (ALWAYS ENABLE)
    ' THE USER INTERFACE SHOULD HIDE THIS OPTION
    ' A Profit Taker can be always applied either Above or Below the Entry Bar Value.
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface
