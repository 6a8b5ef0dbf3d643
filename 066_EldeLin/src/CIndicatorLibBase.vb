' Declares an abstract indicator library that binds each INSIndicatorLib member to a MustOverride
' member, plus three enumerations that select market-breadth indicators, exchanges and a
' dynamic-trend method, and a block of further abstract routines with no Implements clause.
' Callers pass a start record, then either a record count or an end record, then input series as
' Single arrays, and usually get a Boolean status with results in output arrays. The money-zone
' signatures line up for chaining: the record-range Sub returns nStartRec and nEndRec ByRef, which
' the scale and data routines take ByVal. The price scale returned ByRef by indMoneyZoneScale is
' the same afTPOPriceScale type the two data routines take ByVal. Option Explicit On makes the
' compiler reject any variable used without a declaration.
Option Explicit On
''' <summary>
''' Every member is MustOverride, so a concrete library must implement the whole INSIndicatorLib
''' surface before it can be instantiated. Most routines take the source series as arrays and write
''' results into caller-supplied output arrays, returning a Boolean status.
''' </summary>
Public MustInherit Class CIndicatorLibBase
 Implements INSIndicatorLib


 ''' <summary>
 ''' Members take implicit values from 0 upward in declaration order, so enuGlobal is 0. Inserting
 ''' or reordering members shifts the numeric value of every later member. Only appending keeps
 ''' existing values stable wherever they are stored or compared as integers.
 ''' </summary>
 Public Enum enuMarketBreadthExchange
  ''' <summary>
  ''' enuGlobal is 0, the default of any field or argument of this enum type. A caller that never
  ''' assigns the exchange therefore gets this member rather than an error.
  ''' </summary>
  enuGlobal
  ''' <summary>
  ''' enuNYSE is 1, and the next two members, enuNASDAQ and enuAMEX, take 2 and 3.
  ''' </summary>
  enuNYSE
  enuNASDAQ
  enuAMEX
  ''' <summary>
  ''' enuCBOE is 4, and the three CBOE-prefixed members after it take 5, 6 and 7, so
  ''' enuCBOERussell2000 holds the highest value, 7.
  ''' </summary>
  enuCBOE
  enuCBOEMidCap
  enuCBOENASDAQ
  ''' <summary>
  ''' As the last member, this is where a new exchange would be appended; it would take the value 8
  ''' and leave every earlier value unchanged.
  ''' </summary>
  enuCBOERussell2000
 End Enum

 ''' <summary>
 ''' Values run from 0 (enuAbove50MA) to 13 (enuVIX) in declaration order. Add new indicators at
 ''' the end so values already passed to indMarketBreadth keep their meaning.
 ''' </summary>
 Public Enum enuMarketBreadthIndicator
  ''' <summary>
  ''' enuAbove50MA, enuAbove150MA and enuAbove200MA are 0, 1 and 2. The numbers in their names are
  ''' not their values, so no period length can be derived from the enum value.
  ''' </summary>
  enuAbove50MA
  enuAbove150MA
  enuAbove200MA
  ''' <summary>
  ''' enu2W and enu4W take 3 and 4.
  ''' </summary>
  enu2W
  enu4W
  ''' <summary>
  ''' enuAdvanceDecline is 5 and enuTRIN, right after it, is 6.
  ''' </summary>
  enuAdvanceDecline
  enuTRIN
  ''' <summary>
  ''' enuBullishPercentIndex is 7.
  ''' </summary>
  enuBullishPercentIndex
  ''' <summary>
  ''' The two McClellan members are adjacent at 8 (oscillator) and 9 (summation index). Swapping
  ''' their order would swap the meaning of any stored 8 or 9.
  ''' </summary>
  enuMcClellanOscillator
  enuMcClellanSummationIndex
  ''' <summary>
  ''' The three put/call ratio members run 10, 11 and 12 in the order equities, indexes, total,
  ''' which leaves enuVIX at 13.
  ''' </summary>
  enuPutCallRatioEquities
  enuPutCallRatioIndexes
  enuPutCallRatioTotal
  enuVIX
 End Enum

 ''' <summary>
 ''' The calculation method of a dynamic trend (IDynamicTrend.Method). No code of the suite names a
 ''' method, so only 0, the value an unset Method holds, is declared.
 ''' </summary>
 Public Enum enuDynamicTrendMethod
  enuDefault
 End Enum

 ''' <summary>
 ''' Read-only and mandatory; every derived library has to return a value, since the interface
 ''' exposes it.
 ''' </summary>
 Public MustOverride ReadOnly Property CustomerNumber() As Integer Implements INSIndicatorLib.CustomerNumber

 'Methods
 Public MustOverride Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean Implements INSIndicatorLib.indAccumDist
 ''' <summary>
 ''' Unlike indSwingIndex below, this variant also takes a period count, placed between the price
 ''' arrays and the limit move.
 ''' </summary>
 Public MustOverride Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean Implements INSIndicatorLib.indAccumulationSwingIndex
 ''' <summary>
 ''' One call fills four output arrays; implementations are expected to write all of them, so
 ''' callers must pass an array for each.
 ''' </summary>
 Public MustOverride Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean Implements INSIndicatorLib.indADX
 ''' <summary>
 ''' Reads one source series, afValues, rather than separate high and low arrays. It asks for three
 ''' output arrays in the fixed order up, down, oscillator.
 ''' </summary>
 Public MustOverride Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean Implements INSIndicatorLib.indAroonOscillator
 ''' <summary>
 ''' Takes the full open, high, low and close set before the period count. All four are Single
 ''' arrays, so passing two of them in the wrong order still compiles.
 ''' </summary>
 Public MustOverride Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean Implements INSIndicatorLib.indBalanceOfPower
 ''' <summary>
 ''' Uses only low and close. indBullPower below puts afHigh in the same position with an otherwise
 ''' identical layout.
 ''' </summary>
 Public MustOverride Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean Implements INSIndicatorLib.indBearPower
 ''' <summary>
 ''' Here the period count comes before the data arrays, unlike most routines in this block, which
 ''' place it after the inputs. Argument order must be checked per method rather than assumed.
 ''' </summary>
 Public MustOverride Function indBeta(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean Implements INSIndicatorLib.indBeta
 ''' <summary>
 ''' The four outputs have only positional names. Which band lands in which array is fixed by the
 ''' implementation, so callers depend on this argument order.
 ''' </summary>
 Public MustOverride Function indBollingerBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean Implements INSIndicatorLib.indBollingerBands
 ''' <summary>
 ''' Same layout as indBearPower with afHigh in place of afLow, so switching between the two needs
 ''' only the method name and the first price array changed.
 ''' </summary>
 Public MustOverride Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean Implements INSIndicatorLib.indBullPower
 ''' <summary>
 ''' indCCI and indCCIDalriza below have identical parameter types and order; only the prefix of the
 ''' period parameter differs. Either can be called with the same argument list.
 ''' </summary>
 Public MustOverride Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean Implements INSIndicatorLib.indCCI
 Public MustOverride Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean Implements INSIndicatorLib.indCCIDalriza
 ''' <summary>
 ''' Takes high, low, close and volume but no period count, so a caller cannot choose a window
 ''' length through this signature.
 ''' </summary>
 Public MustOverride Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean Implements INSIndicatorLib.indChaikinOsc
 ''' <summary>
 ''' Uses high and low only, with no close series, and one period count, lPeriod.
 ''' </summary>
 Public MustOverride Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean Implements INSIndicatorLib.indChaikinVolatility
 ''' <summary>
 ''' Uses n-prefixed names but keeps the count-style layout: nNumRec second and the period count
 ''' after the price arrays.
 ''' </summary>
 Public MustOverride Function indChoppiness(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afChoppiness() As Single) As Boolean Implements INSIndicatorLib.indChoppiness
 ''' <summary>
 ''' Margin and price factor are Double, the period count is Integer and the commission is Single,
 ''' in that order. Since the numeric slots differ only by type, argument position decides which
 ''' value is which.
 ''' </summary>
 Public MustOverride Function indCommoditySelectionIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal nPeriods As Integer, ByVal fCommision As Single, ByRef afCommSelIndex() As Single) As Boolean Implements INSIndicatorLib.indCommoditySelectionIndex
 ''' <summary>
 ''' Takes both a period count and an nOffset, and writes high and low channel values to two
 ''' separate arrays rather than one series.
 ''' </summary>
 Public MustOverride Function indDonchianChannels(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean Implements INSIndicatorLib.indDonchianChannels
 ''' <summary>
 ''' A single close series, one period count and one output, the same layout as indMomentum and
 ''' indPriceRateOfChange further down.
 ''' </summary>
 Public MustOverride Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean Implements INSIndicatorLib.indDetrendedPriceOscillator
 ''' <summary>
 ''' Volume is passed as afVol after high and low, and the period count is named lNumPeriods. The
 ''' routine takes no close array.
 ''' </summary>
 Public MustOverride Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean Implements INSIndicatorLib.indEaseOfMovement
 ''' <summary>
 ''' Shares its layout with indSimpleMovAvg and indWeightedMovAvg: source series, period count, then
 ''' result. Any of the three can be chosen without rearranging arguments.
 ''' </summary>
 Public MustOverride Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean Implements INSIndicatorLib.indExpMovAvg
 ''' <summary>
 ''' Takes peak and valley indexes as Integer arrays alongside the Single price arrays, and fills
 ''' five separate level arrays in one call.
 ''' </summary>
 Public MustOverride Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean Implements INSIndicatorLib.indFibonacciRetracements
 ''' <summary>
 ''' Takes close and volume with no period count.
 ''' </summary>
 Public MustOverride Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean Implements INSIndicatorLib.indForceIndex
 ''' <summary>
 ''' indHighestHigh and indLowestLow share one layout: a single series, a period count and a ByRef
 ''' output. indMovingMaximum and indMovingMinimum instead return a new array.
 ''' </summary>
 Public MustOverride Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean Implements INSIndicatorLib.indHighestHigh
 ''' <summary>
 ''' Besides the period count, this takes a unit selector, a separate ATR period count and two
 ''' switches choosing gap directions. The result array is Single even though it holds counts.
 ''' </summary>
 Public MustOverride Function indGapCounter(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean Implements INSIndicatorLib.indGapCounter
 ''' <summary>
 ''' nStdDevs is an Integer, while indBollingerBands takes its deviation count as the Single
 ''' fDeviations. A fractional deviation count cannot be passed here.
 ''' </summary>
 Public MustOverride Function indInertia(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean Implements INSIndicatorLib.indInertia
 ''' <summary>
 ''' One period count fills upper and lower arrays. indKeltnerChannelClassic near the end adds a
 ''' separate ATR period count and a Single width.
 ''' </summary>
 Public MustOverride Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean Implements INSIndicatorLib.indKeltnerChannel
 ''' <summary>
 ''' indLinearRegressionCurve and indLinearRegressionLine take the same argument types in the same
 ''' order, and both call their output afLinRegCurve. The Line variant's l-prefixed period is still
 ''' an Integer.
 ''' </summary>
 Public MustOverride Function indLinearRegressionCurve(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionCurve
 Public MustOverride Function indLinearRegressionLine(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionLine
 ''' <summary>
 ''' Adds a second period count, nMAPeriods, after the regression period count nPeriods. Both are
 ''' Integer, so reversing them compiles.
 ''' </summary>
 Public MustOverride Function indLinearRegressionMovingAverage(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionMovingAverage
 ''' <summary>
 ''' Three Integer period counts in fixed order: regression periods, then nMAPeriods1, then
 ''' nMAPeriods2.
 ''' </summary>
 Public MustOverride Function indLinearRegressionSlopeHistogram(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionSlopeHistogram
 Public MustOverride Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean Implements INSIndicatorLib.indLowestLow
 ''' <summary>
 ''' Takes a single input series and two period counts, and fills one output array.
 ''' </summary>
 Public MustOverride Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean Implements INSIndicatorLib.indMACD
 ''' <summary>
 ''' Takes three period counts where indMACD takes two. The input here is afValues, while indMACD
 ''' names its single series afHigh; both are one Single array.
 ''' </summary>
 Public MustOverride Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean Implements INSIndicatorLib.indMACDHistogram
 ''' <summary>
 ''' Uses high, low and volume with no period count.
 ''' </summary>
 Public MustOverride Function indMarketFacilitationIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean Implements INSIndicatorLib.indMarketFacilitationIndex
 ''' <summary>
 ''' Two period counts in the order moving-average periods, then mass-index periods.
 ''' </summary>
 Public MustOverride Function indMassIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean Implements INSIndicatorLib.indMassIndex
 ''' <summary>
 ''' indMax and indMin return the value directly as a Single instead of a Boolean status with an
 ''' output array. They have no way to signal failure other than the returned value.
 ''' </summary>
 Public MustOverride Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single Implements INSIndicatorLib.indMax
 ''' <summary>
 ''' Returns a new array rather than filling a ByRef output. Callers receive whatever length the
 ''' implementation allocates.
 ''' </summary>
 Public MustOverride Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single() Implements INSIndicatorLib.indMaxArray
 ''' <summary>
 ''' This routine has no Implements clause, so it is not part of INSIndicatorLib. It can be called
 ''' only through a CIndicatorLibBase reference, not through the interface.
 ''' </summary>
 Public MustOverride Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean Implements INSIndicatorLib.indMACrossOverCount
 ''' <summary>
 ''' The period count precedes the data here, and the result is returned as an array instead of
 ''' through an output parameter.
 ''' </summary>
 Public MustOverride Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afValues() As Single) As Single() Implements INSIndicatorLib.indMovingMaximum
 ''' <summary>
 ''' Combines high and low with no period count. indTypicalPrice and indWeightedClose further down
 ''' add afClose as a third input in the same pattern.
 ''' </summary>
 Public MustOverride Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean Implements INSIndicatorLib.indMedianPrice
 Public MustOverride Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single Implements INSIndicatorLib.indMin
 ''' <summary>
 ''' Same two-input, returned-array form as indMaxArray. A caller that needs the result in an
 ''' existing array has to copy it across itself.
 ''' </summary>
 Public MustOverride Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single() Implements INSIndicatorLib.indMinArray
 ''' <summary>
 ''' Same shape as indMovingMaximum: the period count comes before the data, and the result is
 ''' returned as an array.
 ''' </summary>
 Public MustOverride Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afValues() As Single) As Single() Implements INSIndicatorLib.indMovingMinimum
 Public MustOverride Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean Implements INSIndicatorLib.indMomentum
 ''' <summary>
 ''' Four inputs in high, low, close, volume order come before the period count.
 ''' indCalculateMoneyFlow near the end takes one data series plus volume instead.
 ''' </summary>
 Public MustOverride Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afMOneyFlow() As Single) As Boolean Implements INSIndicatorLib.indMoneyFlowIndex
 ''' <summary>
 ''' Three Integer period counts in the order fast, slow, efficiency. Because they share a type, a
 ''' misordered call still compiles.
 ''' </summary>
 Public MustOverride Function indMovingAverageAdaptive(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean Implements INSIndicatorLib.indMovingAverageAdaptive
 ''' <summary>
 ''' The percentages above and below are separate Single arguments, so the two envelope sides can
 ''' differ. indPriceEnvelopes takes one fPercent for both sides.
 ''' </summary>
 Public MustOverride Function indMovingAverageEnvelope(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean Implements INSIndicatorLib.indMovingAverageEnvelope
 ''' <summary>
 ''' Takes a record count second and the period count after the data. indSummation further down
 ''' takes a period and data too, but with an end record and the period first.
 ''' </summary>
 Public MustOverride Function indMovingSum(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afMovingSum() As Single) As Boolean Implements INSIndicatorLib.indMovingSum
 ''' <summary>
 ''' indNegVolumeIndex and indNegVolumeIndexExp take the same types in the same order; only the
 ''' parameter names differ (afVol/afVI versus afVolume/afNegVolume).
 ''' </summary>
 Public MustOverride Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean Implements INSIndicatorLib.indNegVolumeIndex
 Public MustOverride Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean Implements INSIndicatorLib.indNegVolumeIndexExp
 ''' <summary>
 ''' Takes close and volume with no period count.
 ''' </summary>
 Public MustOverride Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean Implements INSIndicatorLib.indOnBalanceVol
 ''' <summary>
 ''' Step and maximum are Single and come in that order after the three price arrays; no period
 ''' count is involved.
 ''' </summary>
 Public MustOverride Function indParabolicSAR(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean Implements INSIndicatorLib.indParabolicSAR
 ''' <summary>
 ''' Same layout as indVolOsc further down: one volume series, two period counts, one output.
 ''' </summary>
 Public MustOverride Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean Implements INSIndicatorLib.indPercentageVolumeOscillator
 ''' <summary>
 ''' Same layout as indNegVolumeIndex. Its Exp variant below names its output afNegVolume, as
 ''' indNegVolumeIndexExp does.
 ''' </summary>
 Public MustOverride Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean Implements INSIndicatorLib.indPosVolumeIndex
 Public MustOverride Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean Implements INSIndicatorLib.indPosVolumeIndexExp
 ''' <summary>
 ''' One fPercent serves both sides, with results written to separate high and low arrays.
 ''' </summary>
 Public MustOverride Function indPriceEnvelopes(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean Implements INSIndicatorLib.indPriceEnvelopes
 ''' <summary>
 ''' The short period comes before the long one. Both are Integer, so a reversed pair compiles.
 ''' </summary>
 Public MustOverride Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodsShort As Integer, ByVal lPeriodsLong As Integer, ByRef afPriceOscillator() As Single) As Boolean Implements INSIndicatorLib.indPriceOscillator
 Public MustOverride Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean Implements INSIndicatorLib.indPriceRateOfChange
 ''' <summary>
 ''' nLBMin and nLBMax give a lookback range rather than a single period. The three outputs come in
 ''' high, low, sum order.
 ''' </summary>
 Public MustOverride Function indRandomWalk(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nLBMin As Integer, ByVal nLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean Implements INSIndicatorLib.indRandomWalk
 ''' <summary>
 ''' Takes an Integer array, anTBO, before the close series, and writes slope and intercept to
 ''' separate arrays.
 ''' </summary>
 Public MustOverride Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean Implements INSIndicatorLib.indLeastSquaresFit
 ''' <summary>
 ''' The unit type is passed as an enuUnitType value, and the period count sits before the two
 ''' price series.
 ''' </summary>
 Public MustOverride Function indRelativeStrength(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean Implements INSIndicatorLib.indRelativeStrength
 ''' <summary>
 ''' Two period counts: the main count first, then the standard-deviation count lStdDevPeriods.
 ''' </summary>
 Public MustOverride Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean Implements INSIndicatorLib.indRelativeVolatilityIndex
 ''' <summary>
 ''' Takes one close series. indRelativeStrength above compares a target series with a reference
 ''' series.
 ''' </summary>
 Public MustOverride Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean Implements INSIndicatorLib.indRelStrengthIndex
 ''' <summary>
 ''' One input, one output and no period count.
 ''' </summary>
 Public MustOverride Function indRunningAveragePrice(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean Implements INSIndicatorLib.indRunningAveragePrice
 Public MustOverride Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean Implements INSIndicatorLib.indSimpleMovAvg
 ''' <summary>
 ''' The outputs are ordered lower, mid, upper, and nOffset follows the two period counts.
 ''' </summary>
 Public MustOverride Function indStandardErrorBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean Implements INSIndicatorLib.indStandardErrorBands
 ''' <summary>
 ''' indStdDev and indStdDevSample have identical signatures, so the compiler cannot catch a call to
 ''' the wrong one.
 ''' </summary>
 Public MustOverride Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean Implements INSIndicatorLib.indStdDev
 Public MustOverride Function indStdDevSample(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean Implements INSIndicatorLib.indStdDevSample
 ''' <summary>
 ''' Same series, period and output layout as indStdDev and indVariance.
 ''' </summary>
 Public MustOverride Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean Implements INSIndicatorLib.indStdErrReg
 ''' <summary>
 ''' Three separate period counts feed two output arrays; their order (K, slow K, D) is fixed by
 ''' position.
 ''' </summary>
 Public MustOverride Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean Implements INSIndicatorLib.indStochastic
 ''' <summary>
 ''' Takes no period count. The Single limit move comes after the four price arrays, just before the
 ''' output.
 ''' </summary>
 Public MustOverride Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean Implements INSIndicatorLib.indSwingIndex
 ''' <summary>
 ''' Two Integer period counts, lPeriod1 then lPeriod2, after the high, low and close arrays.
 ''' </summary>
 Public MustOverride Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean Implements INSIndicatorLib.indTradingChannelIndex
 ''' <summary>
 ''' indTradingRange and indTradingRangeToClose both write to a parameter named afTradingRange. The
 ''' second takes afClose as an extra third input.
 ''' </summary>
 Public MustOverride Function indTradingRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean Implements INSIndicatorLib.indTradingRange
 Public MustOverride Function indTradingRangeToClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean Implements INSIndicatorLib.indTradingRangeToClose
 ''' <summary>
 ''' The major period count precedes the minor one.
 ''' </summary>
 Public MustOverride Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean Implements INSIndicatorLib.indTrendIntensityIndex
 ''' <summary>
 ''' Uses the names afPrice and lPeriod, but the layout matches indExpMovAvg.
 ''' </summary>
 Public MustOverride Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean Implements INSIndicatorLib.indTriangularMovingAverage
 ''' <summary>
 ''' indTrix and indTrixMomentum below take identical argument lists.
 ''' </summary>
 Public MustOverride Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean Implements INSIndicatorLib.indTrix
 Public MustOverride Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean Implements INSIndicatorLib.indTrixMomentum
 ''' <summary>
 ''' Takes high, low and close with no period count.
 ''' </summary>
 Public MustOverride Function indTrueRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean Implements INSIndicatorLib.indTrueRange
 ''' <summary>
 ''' Same three-input, no-period layout as indTrueRange and indWeightedClose.
 ''' </summary>
 Public MustOverride Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean Implements INSIndicatorLib.indTypicalPrice
 ''' <summary>
 ''' Three Integer period counts in order lPeriod1, lPeriod2, lPeriod3.
 ''' </summary>
 Public MustOverride Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean Implements INSIndicatorLib.indUltimateOscillator
 ''' <summary>
 ''' Same layout as indStdDev: one series, a period count and one output.
 ''' </summary>
 Public MustOverride Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean Implements INSIndicatorLib.indVariance
 ''' <summary>
 ''' The two input series are passed ByVal here. The callee still sees and can modify the caller's
 ''' elements, but it cannot replace the caller's array reference. The ByRef arrays elsewhere allow
 ''' that replacement.
 ''' </summary>
 Public MustOverride Function indCoVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCoVariance() As Single) As Boolean Implements INSIndicatorLib.indCoVariance
 ''' <summary>
 ''' Same argument layout as indCoVariance: the two inputs are ByVal, the period count follows them
 ''' and the output is ByRef.
 ''' </summary>
 Public MustOverride Function indCorrelation(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean Implements INSIndicatorLib.indCorrelation
 ''' <summary>
 ''' Takes the same argument layout as indCorrelation, with ByVal input series and a ByRef output.
 ''' </summary>
 Public MustOverride Function indCorrelationNormalized(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afTargetClose() As Single, ByVal afReferenceClose() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean Implements INSIndicatorLib.indCorrelationNormalized
 ''' <summary>
 ''' One close series, one period count and one output.
 ''' </summary>
 Public MustOverride Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean Implements INSIndicatorLib.indVerticalHorizontalFilter
 ''' <summary>
 ''' lType is a plain Integer selector with no enumeration, so its accepted values are defined only
 ''' by the implementation.
 ''' </summary>
 Public MustOverride Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean Implements INSIndicatorLib.indVolAccumulation
 ''' <summary>
 ''' Takes all four price arrays. The ATR period count comes before the median period count.
 ''' </summary>
 Public MustOverride Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean Implements INSIndicatorLib.indVolatilityBreakout
 ''' <summary>
 ''' The Single fRange follows the period count. Three outputs are written in upper, lower, range
 ''' order.
 ''' </summary>
 Public MustOverride Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean Implements INSIndicatorLib.indVolatilityBreakoutRange
 ''' <summary>
 ''' The volatility period count precedes the moving-average period count.
 ''' </summary>
 Public MustOverride Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean Implements INSIndicatorLib.indVolatilityPriceRatio
 ''' <summary>
 ''' High, low and close with one period count, lPeriod.
 ''' </summary>
 Public MustOverride Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean Implements INSIndicatorLib.indVolatilityRatio
 ''' <summary>
 ''' Shares its layout with indPercentageVolumeOscillator. Its output is named afVariance, the same
 ''' name indVariance uses for its own output.
 ''' </summary>
 Public MustOverride Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVariance() As Single) As Boolean Implements INSIndicatorLib.indVolOsc
 ''' <summary>
 ''' As in indEaseOfMovement, volume is afVol and the period count is lNumPeriods. Here close
 ''' replaces the high and low pair.
 ''' </summary>
 Public MustOverride Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean Implements INSIndicatorLib.indVolumePriceTrend
 ''' <summary>
 ''' Three price inputs with no period count, the same shape as indTypicalPrice.
 ''' </summary>
 Public MustOverride Function indWeightedClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean Implements INSIndicatorLib.indWeightedClose
 Public MustOverride Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean Implements INSIndicatorLib.indWeightedMovAvg
 ''' <summary>
 ''' High, low and close with one period count, lPeriod.
 ''' </summary>
 Public MustOverride Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean Implements INSIndicatorLib.indWildersVolatility
 ''' <summary>
 ''' High, low and close, then the period count, then the output.
 ''' </summary>
 Public MustOverride Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean Implements INSIndicatorLib.indWillR
 ''' <summary>
 ''' Same shape as indTriangularMovingAverage: afPrice, lPeriod, then the result.
 ''' </summary>
 Public MustOverride Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean Implements INSIndicatorLib.indZeroLagExponentialMovingAverage
 ''' <summary>
 ''' Unlike indZigZagOld, this version takes a period count instead of a percentage and receives
 ''' the price arrays ByVal. Both fill peak and valley index arrays ByRef.
 ''' </summary>
 Public MustOverride Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean Implements INSIndicatorLib.indZigZag
 ''' <summary>
 ''' The peak and valley outputs are Integer arrays, the same type indFibonacciRetracements takes as
 ''' inputs, so either zig-zag routine's results can be passed straight to it.
 ''' </summary>
 Public MustOverride Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean Implements INSIndicatorLib.indZigZagOld
 ''' <summary>
 ''' The period count precedes the data here, and one call fills both a slope array and a
 ''' regression array.
 ''' </summary>
 Public MustOverride Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afData() As Single, ByRef afSlope() As Single, ByRef afLinRegression() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionSlope
 ''' <summary>
 ''' Still uses lNumRec as the count, yet puts nPeriods before the four price arrays, as
 ''' indLinearRegressionSlope does just above.
 ''' </summary>
 Public MustOverride Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean Implements INSIndicatorLib.indChaikinMoneyFlow
 ''' <summary>
 ''' From here on, the second argument is named lEndRec instead of lNumRec, and the period count,
 ''' where present, comes before the data arrays. Callers switching between the two groups must
 ''' check both the range argument and the argument order.
 ''' </summary>
 Public MustOverride Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean Implements INSIndicatorLib.indChandeMomentumOscillator
 ''' <summary>
 ''' indDirectionalIndexMinus and indDirectionalIndexPlus take identical layouts; only the output
 ''' name differs.
 ''' </summary>
 Public MustOverride Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean Implements INSIndicatorLib.indDirectionalIndexMinus
 Public MustOverride Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean Implements INSIndicatorLib.indDirectionalIndexPlus
 ''' <summary>
 ''' Fills both the oscillator and a trigger series in one call.
 ''' </summary>
 Public MustOverride Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean Implements INSIndicatorLib.indForecastOscillator
 ''' <summary>
 ''' Like indForecastOscillator, this fills a trigger series alongside the main output.
 ''' </summary>
 Public MustOverride Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean Implements INSIndicatorLib.indKlingerOscillator
 ''' <summary>
 ''' End record second, period count third, then the close series and its output.
 ''' </summary>
 Public MustOverride Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean Implements INSIndicatorLib.indTimeSeriesForecast
 ''' <summary>
 ''' Period count before the data, with an end record rather than a count. This differs from
 ''' indMovingSum, which takes a count and puts the period after the data.
 ''' </summary>
 Public MustOverride Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean Implements INSIndicatorLib.indSummation
 ''' <summary>
 ''' End record range with no period count; one input and one output.
 ''' </summary>
 Public MustOverride Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean Implements INSIndicatorLib.indCumulativeSum
 ''' <summary>
 ''' Same one-in, one-out element-wise layout as indCumulativeSum.
 ''' </summary>
 Public MustOverride Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean Implements INSIndicatorLib.indFracPortion
 ''' <summary>
 ''' The only element-wise routine whose output is an Integer array; the rest write Single.
 ''' </summary>
 Public MustOverride Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean Implements INSIndicatorLib.indInteger
 ''' <summary>
 ''' indLog, indExponential, indSquareRoot and the trigonometric routines share this one-in, one-out
 ''' layout over an end-record range.
 ''' </summary>
 Public MustOverride Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean Implements INSIndicatorLib.indLog
 Public MustOverride Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean Implements INSIndicatorLib.indAbsoluteValue
 Public MustOverride Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean Implements INSIndicatorLib.indExponential
 ''' <summary>
 ''' The exponent is a Double applied to Single data, and it precedes the arrays.
 ''' </summary>
 Public MustOverride Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean Implements INSIndicatorLib.indRaiseToPower
 ''' <summary>
 ''' Writes a Single array, whereas indInteger writes an Integer array.
 ''' </summary>
 Public MustOverride Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean Implements INSIndicatorLib.indRoundTheArray
 ''' <summary>
 ''' Like indSummation, takes the period count before the data.
 ''' </summary>
 Public MustOverride Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean Implements INSIndicatorLib.indMidPoint
 ''' <summary>
 ''' Element-wise one-in, one-out layout with no extra arguments.
 ''' </summary>
 Public MustOverride Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean Implements INSIndicatorLib.indNegateTheArray
 Public MustOverride Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean Implements INSIndicatorLib.indSquareRoot
 Public MustOverride Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean Implements INSIndicatorLib.indSine
 Public MustOverride Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean Implements INSIndicatorLib.indCoSine
 Public MustOverride Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean Implements INSIndicatorLib.indTan
 ''' <summary>
 ''' indAddArrays, indSubtractArrays and indMultiplyArrays share one layout: two Single inputs, then
 ''' the result, over an end-record range.
 ''' </summary>
 Public MustOverride Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean Implements INSIndicatorLib.indAddArrays
 Public MustOverride Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean Implements INSIndicatorLib.indSubtractArrays
 Public MustOverride Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean Implements INSIndicatorLib.indMultiplyArrays
 ''' <summary>
 ''' Element-wise over two input series into a third; the handling of zero divisors is left to the
 ''' implementation.
 ''' </summary>
 Public MustOverride Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean Implements INSIndicatorLib.indDivideArrays
 ''' <summary>
 ''' Same two-input layout as the arithmetic routines above, with the output named afMod.
 ''' </summary>
 Public MustOverride Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean Implements INSIndicatorLib.indRemainder
 ''' <summary>
 ''' nType is a plain Integer selector whose accepted values are defined only by the
 ''' implementation.
 ''' </summary>
 Public MustOverride Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal nPeriods As Integer, ByVal nType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean Implements INSIndicatorLib.indMode
 ''' <summary>
 ''' indACoSine, indASine and indATan share the one-in, one-out element-wise layout.
 ''' </summary>
 Public MustOverride Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean Implements INSIndicatorLib.indACoSine
 Public MustOverride Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean Implements INSIndicatorLib.indASine
 Public MustOverride Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean Implements INSIndicatorLib.indATan
 ''' <summary>
 ''' Takes two input series, unlike the single-argument trigonometric routines around it.
 ''' </summary>
 Public MustOverride Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean Implements INSIndicatorLib.indATan2
 ''' <summary>
 ''' The three hyperbolic routines use the same one-in, one-out layout as the plain trigonometric
 ''' ones.
 ''' </summary>
 Public MustOverride Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean Implements INSIndicatorLib.indCoSineH
 Public MustOverride Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean Implements INSIndicatorLib.indSineH
 Public MustOverride Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean Implements INSIndicatorLib.indTanH
 ''' <summary>
 ''' Same shape as indLog, with the output named afLogTen.
 ''' </summary>
 Public MustOverride Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean Implements INSIndicatorLib.indLog10

 'Market Breadth Indicators
 Public MustOverride Function indMarketBreadth(ByVal nMarketBreadth As enuMarketBreadthIndicator, ByVal nExchange As enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByRef nOffSet As Integer, ByRef nNumRec As Integer) As Boolean Implements INSIndicatorLib.indMarketBreadth

 'Money Zone Indicators
 Public MustOverride Function indMoneyZoneData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOCount() As Single, ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean Implements INSIndicatorLib.indMoneyZoneData
 ''' <summary>
 ''' Uses the same ByVal price scale as indMoneyZoneData and returns the busiest price level as a
 ''' price, an index and a volume.
 ''' </summary>
 Public MustOverride Function indMoneyZoneVolumeData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOVolume() As Single, ByRef fMaxVolumePrice As Single, ByRef nMVIndex As Integer, ByRef fMaxVolume As Single) As Boolean Implements INSIndicatorLib.indMoneyZoneVolumeData
 ''' <summary>
 ''' The only money-zone routine that takes the price scale ByRef. It can therefore build or
 ''' replace the caller's array, which the other two routines then read.
 ''' </summary>
 Public MustOverride Function indMoneyZoneScale(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit, ByRef afTPOPriceScale() As Single) As Boolean Implements INSIndicatorLib.indMoneyZoneScale
 ''' <summary>
 ''' A Sub that takes a COTDPBase rather than CNSDPBase. It reports the chosen record range only
 ''' through the ByRef nStartRec and nEndRec.
 ''' </summary>
 Public MustOverride Sub indDetermineMoneyZoneRecordRange(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByRef nStartRec As Integer, ByRef nEndRec As Integer) Implements INSIndicatorLib.indDetermineMoneyZoneRecordRange

    ' Members the indicator library (OSIndi CIndicatorLib) provides beyond INSIndicatorLib.
    Public MustOverride Sub indDetermineMoneyZoneRecordRange2(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
    ''' <summary>
    ''' From here to the end of the class, no member has an Implements clause. A derived class must
    ''' still override each one, but callers can reach them only through a CIndicatorLibBase or
    ''' derived reference.
    ''' </summary>
    Public MustOverride Function indCAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCAR() As Single) As Boolean
    ''' <summary>
    ''' Same layout as indCAR: a count-style range, one data series and one output.
    ''' </summary>
    Public MustOverride Function indMaxDrawDown(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afMaxDrawDown() As Single) As Boolean
    ''' <summary>
    ''' Same layout as indCAR and indMaxDrawDown.
    ''' </summary>
    Public MustOverride Function indCalmar(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCalmar() As Single) As Boolean
    ''' <summary>
    ''' Takes the data provider and a ByVal data array together. nMethod is a plain Integer
    ''' selector. The scaling arguments come in the order automatic flag, automatic bar count,
    ''' minimum, maximum, followed by nSegmentsBack.
    ''' </summary>
    Public MustOverride Function indTSA(ByVal oDP As CNSDPBase, ByVal afData() As Single, ByVal nPeriodicity As Integer, ByVal nSegments As Integer, ByVal nMethod As Integer, ByVal bAutomaticScaling As Boolean, ByVal nAutomaticBars As Integer, ByVal fMinimumScale As Single, ByVal fMaximumScale As Single, ByVal nSegmentsBack As Integer, ByRef afTSI() As Single) As Boolean
    ''' <summary>
    ''' The scalar pivot state (nPivotType, fNewPivot, nNewPivotBar, bSignalOK) is ByRef, so the
    ''' routine can set it in the caller's variables. The same state and the bar and pivot arrays
    ''' reappear as ByRef parameters of indWTPivots and indPercentPivots, so one set of caller
    ''' variables can be passed to all three.
    ''' </summary>
    Public MustOverride Function indInitializeWTPivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean
    ''' <summary>
    ''' Takes one bar's high, low and close as ByVal scalars plus the record index nRec. It also
    ''' takes afATR ByRef, which indPercentPivots lacks; otherwise the two share their parameter
    ''' order.
    ''' </summary>
    Public MustOverride Function indWTPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean
    ''' <summary>
    ''' Same parameters and order as indWTPivots without the trailing afATR array.
    ''' </summary>
    Public MustOverride Function indPercentPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean) As Boolean
    ''' <summary>
    ''' Takes one data series and volume, then the period count, unlike indMoneyFlowIndex with its
    ''' separate high, low and close arrays.
    ''' </summary>
    Public MustOverride Function indCalculateMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean
    ''' <summary>
    ''' The period count comes first, the close, high and low arrays are ByVal in that order, and
    ''' nNumRec follows them with no start record. Pivot records and directions are returned in
    ''' Integer arrays.
    ''' </summary>
    Public MustOverride Function indGuppyCBL(ByVal nPeriods As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nNumRec As Integer, ByRef afIndicator() As Single, ByRef anPivotRec() As Integer, ByRef anPivotDir() As Integer) As Boolean
    ''' <summary>
    ''' Takes only the data provider and a period count, so its input series come from oDP rather
    ''' than from caller arrays.
    ''' </summary>
    Public MustOverride Function indR2VRatio(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer, ByRef afR2V() As Single) As Boolean
    ''' <summary>
    ''' Orders the prices close, high, low, whereas indDonchianChannels takes high then low. In
    ''' both, nOffset follows the period count.
    ''' </summary>
    Public MustOverride Function indDonchianChannelDirection( ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afDirection() As Single ) As Boolean
    ''' <summary>
    ''' Takes an end record rather than a count, and no period count.
    ''' </summary>
    Public MustOverride Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
    ''' <summary>
    ''' Adds a separate ATR period count and a Single width to the indKeltnerChannel layout, and
    ''' fills the same upper and lower outputs.
    ''' </summary>
    Public MustOverride Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Takes the data provider, a count-style range and a scan name String, then a period count and
    ''' the output array.
    ''' </summary>
    Public MustOverride Function indScanCount(ByVal oDP As CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal sScanName As String, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean

End Class
