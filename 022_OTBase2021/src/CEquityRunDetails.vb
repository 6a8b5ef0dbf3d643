' Holds the running state and results of one equity simulation: current dates, cash, equity and
' buying power, position and win/loss counters, per-date equity series, entry details, optimized
' parameters and protection-trade bookkeeping. ToBinary and FromBinary write and read a fixed
' subset of these fields in one identical order, so the two methods must be changed together or
' saved data will be misread. The per-date arrays are written as one interleaved record per date.
' Entry details and optimized parameters go through their own ToBinary and FromBinary methods,
' which must consume exactly what they wrote.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("8DA864AE-6177-4FF8-9063-0D3E661B284A")> _
Public Class CEquityRunDetails
  Public dCurrentDate As Date
  Public dPreviousDate As Date
  Public dNextDate As Date
  Public dMargin As Double

  ' Cash retrieved from selling the BP usage (generally a fraction of AllocationAmount) of Short positions
  ' Only available if Security Type is Reg-T or 6.5
  Public dCurrentCash As Double
  Public dCurrentInvested As Double
  Public dCurrentEquity As Double
  Public dCurrentBP As Double
  Public dEquityAtLastOrder As Double
  Public dABSInvested As Double
  Public dAvgProfit As Double
  Public dAvgLoss As Double
  Public dMaximumLoss As Double
  Public dOptimalF As Double
  Public dPercentInvested As Double
  Public nNumOpenPositions As Integer
  Public nNumOpenPositionsLong As Integer
  Public nNumOpenPositionsShort As Integer
  Public nNumPositionsOpened As Integer
  Public nNumPositionsClosed As Integer
  Public nNumWinners As Integer
  Public nNumLosers As Integer
  Public nEquityIndex As Integer
  Public bConstraintsMet As Boolean
  Public tOptimizedParams As TypeSimulationParams
  Public oStats As CEquityStatistics
  Public nRunDetailIndex As Integer
  Public adSimDates() As Date
  Public afEquity() As Single
  Public afOptionHedge() As Single

  Public afPercentInvested() As Single

  Public aoEntryDetails() As CEntryDetails

  ' Sorted list of Protection Trades grouped by the tradeId
  ' eg. for US vs FTSE protection, SortedList will contain two set of protection trades against US and FTSE
  Public colProtectionTradesByTradeId As SortedList(Of Integer, CEquityOrder())
  ' Exchange rate of BaseSymbol (used for protection allocation of the currently iterating trade) at the last protection checkpoint
  Public fLastProtectionLevel As Single
  ' Current Price of the Symbol currently being iterated
  Public fLastProtectionSymbolPrice As Single
  Public dLastCheckedProtection As Date
  Public dLastProtectionExposure As Double
  Public bProtectionLevelViolated As Boolean


  ' Note: this amount will be in the Investor Portfolio Currency
  Public dInvestedExcludingProtection As Double
  Public bDisplayHedgeLevel As Boolean
  Public oAllocationMethodForProtection As CSimulationMethodBase

  ''' <summary>
  ''' Writes the scalars first, then the two counts, then the per-date records, the entry details
  ''' and the optimized parameters. dNextDate, nEquityIndex, nRunDetailIndex, oStats and the
  ''' protection fields are not written. Only exceptions for which FilterNativeException returns
  ''' True are caught and logged; any other exception propagates and leaves the stream partly
  ''' written.
  ''' </summary>
  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim s As String = String.Empty
    Try
      oBin.Write(dCurrentDate.ToOADate)
      oBin.Write(dPreviousDate.ToOADate)
      oBin.Write(dMargin)
      oBin.Write(dCurrentCash)
      oBin.Write(dCurrentInvested)
      oBin.Write(dCurrentEquity)
      oBin.Write(dCurrentBP)
      oBin.Write(dEquityAtLastOrder)
      oBin.Write(dABSInvested)
      oBin.Write(dAvgProfit)
      oBin.Write(dAvgLoss)
      oBin.Write(dMaximumLoss)
      oBin.Write(dOptimalF)
      oBin.Write(dPercentInvested)
      oBin.Write(nNumOpenPositions)
      oBin.Write(nNumOpenPositionsLong)
      oBin.Write(nNumOpenPositionsShort)
      oBin.Write(nNumPositionsOpened)
      oBin.Write(nNumPositionsClosed)
      oBin.Write(nNumWinners)
      oBin.Write(nNumLosers)
      oBin.Write(bConstraintsMet)

      Dim nTotalDates As Integer
      Dim nTotalEntryDetails As Integer
      ' A Nothing or empty array is written as count 0, so no per-date records follow it.
      If Not adSimDates Is Nothing AndAlso adSimDates.Length > 0 Then
        nTotalDates = adSimDates.Length
      End If
      oBin.Write(nTotalDates)
      If Not aoEntryDetails Is Nothing AndAlso aoEntryDetails.Length > 0 Then
        nTotalEntryDetails = aoEntryDetails.Length
      End If
      oBin.Write(nTotalEntryDetails)

      Dim i As Integer
      ' Each date is written with the equity, percent-invested and option-hedge values at the same
      ' index, so those three arrays must hold at least as many items as adSimDates.
      For i = 0 To nTotalDates - 1
        oBin.Write(adSimDates(i).ToOADate)
        oBin.Write(afEquity(i))
        oBin.Write(afPercentInvested(i))
        oBin.Write(afOptionHedge(i))
      Next

      For i = 0 To nTotalEntryDetails - 1
        aoEntryDetails(i).ToBinary(oBin)
      Next

      tOptimizedParams.ToBinary(oBin)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

  ''' <summary>
  ''' Reads back in exactly the order ToBinary wrote. Fields that ToBinary skips keep whatever
  ''' values this instance already had.
  ''' </summary>
  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim s As String = String.Empty
    Try

      dCurrentDate = Date.FromOADate(oBin.ReadDouble)
      dPreviousDate = Date.FromOADate(oBin.ReadDouble)
      dMargin = oBin.ReadDouble
      dCurrentCash = oBin.ReadDouble
      dCurrentInvested = oBin.ReadDouble
      dCurrentEquity = oBin.ReadDouble
      dCurrentBP = oBin.ReadDouble
      dEquityAtLastOrder = oBin.ReadDouble
      dABSInvested = oBin.ReadDouble
      dAvgProfit = oBin.ReadDouble
      dAvgLoss = oBin.ReadDouble
      dMaximumLoss = oBin.ReadDouble
      dOptimalF = oBin.ReadDouble
      dPercentInvested = oBin.ReadDouble
      nNumOpenPositions = oBin.ReadInt32
      nNumOpenPositionsLong = oBin.ReadInt32
      nNumOpenPositionsShort = oBin.ReadInt32
      nNumPositionsOpened = oBin.ReadInt32
      nNumPositionsClosed = oBin.ReadInt32
      nNumWinners = oBin.ReadInt32
      nNumLosers = oBin.ReadInt32
      bConstraintsMet = oBin.ReadBoolean

      Dim nTotalDates As Integer
      Dim nTotalEntryDetails As Integer

      nTotalDates = oBin.ReadInt32
      nTotalEntryDetails = oBin.ReadInt32

      ' A count of 3 gives bounds 0 to 2. A count of 0 gives an upper bound of -1, which yields an
      ' empty array rather than Nothing.
      ReDim adSimDates(nTotalDates - 1)
      ReDim afEquity(nTotalDates - 1)
      ReDim afPercentInvested(nTotalDates - 1)
      ReDim afOptionHedge(nTotalDates - 1)
      Dim i As Integer
      For i = 0 To nTotalDates - 1
        adSimDates(i) = Date.FromOADate(oBin.ReadDouble)
        afEquity(i) = oBin.ReadSingle
        afPercentInvested(i) = oBin.ReadSingle
        afOptionHedge(i) = oBin.ReadSingle
      Next

      ReDim aoEntryDetails(nTotalEntryDetails - 1)
      For i = 0 To nTotalEntryDetails - 1
        ' A new CEntryDetails is created for each slot because ReDim leaves the slots as Nothing.
        aoEntryDetails(i) = New CEntryDetails
        aoEntryDetails(i).FromBinary(oBin)
      Next

      tOptimizedParams.FromBinary(oBin)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

End Class
