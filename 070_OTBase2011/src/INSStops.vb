Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Keep it and the member order unchanged, or COM
''' clients built against the current layout break.
''' </summary>
<Guid("0369AFD3-CA85-4800-ADFB-A73A85516E23")> _
Public Interface INSStops
    <Guid("B4D0D171-63A5-4DB0-AEAF-C6FBDF825274")> _
    Structure TypeExitInfo
        Dim nExitBar As Int32         'Exit barnumber
        Dim nSigExit As enuStops       'exit signal
        Dim fCurrentLossLevel As Single      'current loss level
        Dim fNextLossLevel As Single       'loss level for tomorrow
        Dim fCurrentProfitLevel As Single      'current Profit level
        Dim fNextProfitLevel As Single       'Profit level for tomorrow
        Dim fThreshold As Single       'threshold (= min number of points for a winning/profit trade)
        Dim bActive As Boolean 'if the stop is active
        Dim nActiveBar As Int32 'Bar when the stop become active
        Dim bDirection As Boolean 'direction of the trade
    End Structure
    <Guid("97EB6884-FE3F-4991-ACCE-D0A2BEBD4CB6")> _
    Enum enuEntryCalcOptions        'on which value is based the entry
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    ReadOnly Property StopLossType() As Boolean

    ''' <summary>
    ''' The advisor arrays are ByRef, so an implementation may reallocate them and the caller's
    ''' variables must be reread afterwards.
    ''' </summary>
    Sub CalculateExit( _
                        ByVal bLong As Boolean, _
                        ByVal oDP As INSDP, _
                        ByVal oIndicators As INSIndicatorLib, _
                        ByVal lEntryRec As Int32, _
                        ByVal fEntryValue As Single, _
                        ByVal bCloseThruStop As Boolean, _
                        ByRef anLongAdvisor() As Short, _
                        ByRef anShortAdvisor() As Short, _
                        ByRef tExitInfo As TypeExitInfo)

    Sub Plot(ByVal oDP As INSDP, _
                ByVal oSignals As IOTSignals, _
                ByVal oIndicators As INSIndicatorLib, _
                ByVal oPlot As IOTSystemPlot, _
                ByRef anLongAdvisor() As Short, _
                ByRef anShortAdvisor() As Short)

    'Property read from file
    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean


    ''' <summary>
    ''' fStopLevel is the only ByRef parameter here, so it is the only result this call returns.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, _
                        ByRef fStopLevel As Single, _
                        ByVal oDP As INSDP, _
                        ByVal oIndicators As INSIndicatorLib, _
                        ByVal lEntryRec As Int32, _
                        ByVal lEndRec As Int32, _
                        ByVal bLong As Boolean)

    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
End Interface
