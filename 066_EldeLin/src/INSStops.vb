'***************************************************************************************************************************
'*  InsStops.vbc- Interface for the stops system
'***************************************************************************************************************************
Option Strict On
Imports System.Math

<Runtime.InteropServices.Guid("BC129B19-667E-4B5B-ADF9-E5DD2A71B6FD")> Public Interface INSStops

  ReadOnly Property StopLossType As Boolean

  ''' <summary>
  ''' The advisor arrays are ByRef, so the implementation may resize or replace the caller's arrays.
  ''' tExitInfo is ByRef so that fields written to this value-type structure reach the caller
  ''' instead of a copy.
  ''' </summary>
  Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                    ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                    ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, _
                    ByRef tExitInfo As TypeExitInfo)

  Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, _
           ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

  Property UseClosePrice() As Boolean
  Property Unit() As enuPriceUnit
  Property EntryCalcOption() As enuEntryCalcOptions
  Property Term() As enuTerm
  ReadOnly Property TermUsed As Boolean
  ReadOnly Property CalcOptionUsed As Boolean

  ''' <summary>
  ''' The values are implicit, so enuHighLow is 0, enuClose 1, enuEntry 2 and enuOpen 3. Reordering
  ''' these members changes the meaning of any stored number.
  ''' </summary>
  <Runtime.InteropServices.Guid("B2E5BB97-C0B5-485B-AEA7-6A452F4C5057")> Enum enuEntryCalcOptions
    enuHighLow
    enuClose
    enuEntry
    enuOpen
  End Enum

  ''' <summary>
  ''' fStopLevel is ByRef, so the result reaches the caller through that argument rather than a
  ''' return value. The record span is given by lEntryRec and lEndRec.
  ''' </summary>
  Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, _
                                            ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, _
                                            ByVal bLong As Boolean)

  ReadOnly Property PriceBased() As Boolean
  ReadOnly Property ActiveOptionUsed() As Boolean

  ''' <summary>
  ''' Fields declared with Dim in a Structure are Public, so callers read and write each exit field
  ''' directly. Because it is a value type, it is passed ByRef wherever changes must come back.
  ''' </summary>
  <Runtime.InteropServices.Guid("99C4B446-330E-449D-83C6-82953920CCD2")> Structure TypeExitInfo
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

  Property Active() As Boolean
  ReadOnly Property AlwaysBelow() As Boolean
  ReadOnly Property AlwaysAbove() As Boolean

End Interface
