' Describes a pluggable stop rule. CalculateExit and CalculateParam work out exit and stop levels
' for a long or short position from a series, indicators and the entry record, and Plot draws
' them. Option Strict Off permits late binding and implicit narrowing in this file, while Option
' Explicit On still requires every variable to be declared.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("22E77486-EFB4-42F3-B3CD-3EA7178AB474")> Public Interface INSStops

    ''' <summary>
    ''' Members take the default values 0 to 3 in declaration order, so enuOpen is 3. Inserting or
    ''' reordering entries changes the number each name stands for.
    ''' </summary>
    <Guid("C85CD9CA-43DA-4457-9908-5E629CF13D76")> Enum enuEntryCalcOptions

        enuHighLow
        enuClose
        enuEntry
        enuOpen

    End Enum

    ''' <summary>
    ''' A value type whose Dim fields are public. CalculateExit takes it ByRef, so the caller's own
    ''' copy receives the results instead of a discarded copy.
    ''' </summary>
    <Guid("10047C4B-5F33-4613-A842-C9DFDEAB4E70")> Structure TypeExitInfo

        Dim nExitBar As Integer 'n exit bar
        Dim nSigExit As enuStops 'n type exit signal
        Dim fCurrentLossLevel As Single 'f current loss level
        Dim fNextLossLevel As Single 'f next loss level
        Dim fCurrentProfitLevel As Single 'f current profit level
        Dim fNextProfitLevel As Single 'f next profit level
        Dim fThreshold As Single 'f threshold;
        Dim bActive As Boolean 'b active
        Dim nActiveBar As Integer 'n active bar
        Dim bDirection As Boolean
    End Structure
    ReadOnly Property StopLossType() As Boolean 'Y/N - Days held stop is a Mechanical Stop
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)

    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)
    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface
