Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices ' for COM Visibility attributes

''' <summary>
''' The Guid is this interface's COM identity. Keep it and the member order, or COM clients built
''' against the current layout will call the wrong members.
''' </summary>
<Guid("3D1A346F-090D-45F7-8D3E-351FC0312570")> _
Public Interface INSStops

    '   Exit input values
    <Guid("47E1628B-15C7-4570-BD6B-CF59223D5D17")> _
    Structure TypeExitInfo
        Dim nExitBar As Integer              ' Record number of exit (long exits + 0.5, short -0.5)
        Dim nSigExit As enuStops             ' signal that would exit the position
        Dim fCurrentLossLevel As Single      ' current loss exit level
        Dim fNextLossLevel As Single         ' next loss exit level (updated)
        Dim fCurrentProfitLevel As Single    ' current profit exit level
        Dim fNextProfitLevel As Single       ' next profit exit level (updated)
        Dim fThreshold As Single             ' threshold when applicable
        Dim bActive As Boolean         ' TRUE if active stop exit
        Dim nActiveBar As Integer            ' Record number when activated
        Dim bDirection As Boolean            ' Trade type (true means long, false means short)
    End Structure

    ''' <summary>
    ''' Members take the implicit values 0 to 3 in declaration order (enuHighLow 0, enuOpen 3). Add
    ''' new members only at the end so any saved or compared number keeps its meaning.
    ''' </summary>
    <Guid("1D94C24C-7EAF-45BE-933D-E26F31FC7D8F")> _
    Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    ReadOnly Property StopLossType() As Boolean

    ''' <summary>
    ''' TypeExitInfo is a structure, so it must stay ByRef for changes made by the call to reach the
    ''' caller. The advisor arrays are ByRef so the implementation can resize or replace them.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, _
                      ByVal oDP As INSDP, _
                      ByVal oIndicators As INSIndicatorLib, _
                      ByVal lEntryRec As Integer, _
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


    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm


    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    ''' <summary>
    ''' fStopLevel is the only ByRef argument here, so it is the only way the computed level comes
    ''' back to the caller.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, _
                       ByRef fStopLevel As Single, _
                       ByVal oDP As INSDP, _
                       ByVal oIndicators As INSIndicatorLib, _
                       ByVal lEntryRec As Integer, _
                       ByVal lEndRec As Integer, _
                       ByVal bLong As Boolean)

    ReadOnly Property PriceBased() As Boolean


    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface
