' Declares the COM-visible contract for a stop rule. CalculateExit takes a position's direction,
' entry record, entry value, price data and indicators, and it reports back through ByRef advisor
' arrays and a TypeExitInfo record. Plot receives the same kind of advisor arrays for drawing.
' Settings such as Unit, Term, EntryCalcOption and Active sit beside read-only flags such as
' TermUsed, CalcOptionUsed and ActiveOptionUsed. The Guid attributes fix the COM identities of the
' interface, the structure and the enum, so changing them breaks existing COM bindings.
Imports System.Runtime.InteropServices

<Guid("FFEEAAE0-5B35-4F05-9056-1307A223612E")> Public Interface INSStops

    ''' <summary>
    ''' CalculateExit receives this structure ByRef, so the implementation updates the caller's copy
    ''' in place; any copy the caller made earlier does not see those updates.
    ''' </summary>
    <Guid("8F9B8CC1-3F95-4A93-9667-F3366E8EF30E")> Structure TypeExitInfo
        Dim nExitBar As Integer
        Dim nSigExit As enuStops
        Dim fCurrentLossLevel As Single
        Dim fNextLossLevel As Single
        Dim fCurrentProfitLevel As Single
        Dim fNextProfitLevel As Single

        Dim fThreshold As Single
        Dim bActive As Boolean          '1st bar stop become active and starts tracking
        Dim nActiveBar As Integer       'First bar recognized by FT
        Dim bDirection As Boolean       'FT direction (Long=True, Short=False)
    End Structure

    ReadOnly Property StopLossType() As Boolean

    ''' <summary>
    ''' The advisor arrays are ByRef, so the implementation can ReDim or replace them, and the
    ''' caller then holds the new arrays.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)

    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    ''' <summary>
    ''' Members take implicit values 0 to 3 in declaration order, so inserting or reordering them
    ''' changes the numbers that are stored or passed over COM.
    ''' </summary>
    <Guid("B01C5B28-A1BB-49BC-A00C-33878372D16F")> Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    ''' <summary>
    ''' fStopLevel is the only ByRef argument, so the computed level is written back into the
    ''' caller's variable.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface
