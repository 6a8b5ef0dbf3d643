' Declares the COM-visible contract for a library of price-series calculations. Each member takes
' a record window, which is a start record plus either a count or an end record. It also takes
' Single input arrays passed ByRef, numeric period or option arguments, and ByRef output arrays.
' indMin and indMax return a Single, and indMinArray, indMaxArray, indMovingMinimum and
' indMovingMaximum return a Single array; every other member returns Boolean. Because outputs are
' ByRef, an implementation can assign a new array to the caller's variable, so results should be
' read from that variable after the call rather than through another reference taken earlier.
Imports System.Runtime.InteropServices
''' <summary>
''' Fixes the COM interface identifier. COM clients bind to this GUID and to the declaration order
''' of the members below, so renaming the GUID, reordering members or inserting one mid-list changes
''' the contract those clients were built against.
''' </summary>
<Guid("2960EFA2-0AC1-4AF4-9E43-CBC2C9E29127")> _
Public Interface INSIndicatorLib
   'Indicators that use price bars
   '====================================================================
   Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
   ''' <summary>
   ''' One lPeriods value drives four outputs from the same high/low/close window: afADX, afADXR,
   ''' afPlusDIp and afMinusDIp, in that order.
   ''' </summary>
   Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
   ''' <summary>
   ''' Uses only low and close, not high, with one period count; indBullPower below mirrors it with
   ''' afHigh in place of afLow.
   ''' </summary>
   Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
   ''' <summary>
   ''' Same argument order as indBearPower, so swapping the two only changes which price array is
   ''' passed first.
   ''' </summary>
   Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
   ''' <summary>
   ''' High, low and close plus one period count produce the single afCCI series.
   ''' </summary>
   Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean
   ''' <summary>
   ''' Has exactly the argument shape of indCCI, though its period is named nPeriods, so a call site
   ''' can switch between them without reordering arguments.
   ''' </summary>
   Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
   ''' <summary>
   ''' There is no period argument, so the caller cannot choose any window length for this output.
   ''' </summary>
   Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
   ''' <summary>
   ''' Works on any Single series passed as afValues, not only closes; indSimpleMovAvg and
   ''' indWeightedMovAvg share this exact argument order.
   ''' </summary>
   Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
   ''' <summary>
   ''' Takes one price array, named afHigh, and two periods, and fills one output; indMACDHistogram
   ''' is the variant that adds a third period.
   ''' </summary>
   Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
   ''' <summary>
   ''' Close series and one lookback count fill afMomentum.
   ''' </summary>
   Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
   ''' <summary>
   ''' Its output parameter is named afAccumDist, as in indAccumDist, although this member also
   ''' takes volume and a period count.
   ''' </summary>
   Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afAccumDist() As Single) As Boolean
   ''' <summary>
   ''' Close and volume with no period; indPosVolumeIndexExp on the next line has an identical
   ''' signature apart from the output name.
   ''' </summary>
   Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
   ''' <summary>
   ''' Counterpart of indNegVolumeIndexExp; the volume section below holds indPosVolumeIndex with
   ''' the same shape.
   ''' </summary>
   Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
   ''' <summary>
   ''' Close and volume only, with no period argument.
   ''' </summary>
   Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
   ''' <summary>
   ''' One lookback count over closes fills afROC.
   ''' </summary>
   Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
   ''' <summary>
   ''' Besides closes it takes an Integer array anTBO and fills two parallel outputs, afSlope and
   ''' afIntercept, from one lPeriods.
   ''' </summary>
   Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
   ''' <summary>
   ''' Close series and one period count fill afRSI.
   ''' </summary>
   Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
   ''' <summary>
   ''' Generic over afValues with the same (values, periods, output) order as indExpMovAvg and
   ''' indWeightedMovAvg.
   ''' </summary>
   Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean
   ''' <summary>
   ''' Shares the (values, periods, output) shape with indVariance and indStdErrReg, so a wrong
   ''' member name still compiles at a call site.
   ''' </summary>
   Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
   ''' <summary>
   ''' Same argument shape as indStdDev and indVariance; only the output name differs.
   ''' </summary>
   Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
   ''' <summary>
   ''' Three Integer periods in the order lPeriodK, lPeriodKSlow, lPeriodD, then outputs afKPerc and
   ''' afDPerc; swapped arguments of the same type compile without complaint.
   ''' </summary>
   Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean
   ''' <summary>
   ''' Close series and one period count fill afTrix.
   ''' </summary>
   Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
   ''' <summary>
   ''' Identical signature to indTrix apart from the output array name.
   ''' </summary>
   Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
   ''' <summary>
   ''' Same (values, periods, output) order as indStdDev.
   ''' </summary>
   Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
   ''' <summary>
   ''' Takes all five bar series plus an Integer lType selector; the signature places no limit on
   ''' which lType values are accepted.
   ''' </summary>
   Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
   ''' <summary>
   ''' Works on volume alone with two period counts, lPeriods1 then lPeriods2.
   ''' </summary>
   Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVolOsc() As Single) As Boolean
   ''' <summary>
   ''' Same argument order as indSimpleMovAvg and indExpMovAvg.
   ''' </summary>
   Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean
   ''' <summary>
   ''' High, low and close plus one period count fill afWILLR.
   ''' </summary>
   Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
   ''' <summary>
   ''' Outputs are Integer arrays anPeaks and anValleys rather than Single series, steered by the
   ''' Single fPercentAdjusted. They match the Integer inputs of indFibonacciRetracements.
   ''' </summary>
   Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
   ''' <summary>
   ''' Returns the Single result directly and fills no output array, so there is no Boolean success
   ''' flag to check.
   ''' </summary>
   Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
   ''' <summary>
   ''' Counterpart of indMin with the same window arguments and a direct Single result.
   ''' </summary>
   Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
   ''' <summary>
   ''' Takes two input series and hands back a new Single array as the function result instead of
   ''' writing a ByRef output.
   ''' </summary>
   Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
   ''' <summary>
   ''' Counterpart of indMinArray; the caller receives the result array from the return value.
   ''' </summary>
   Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()

   'Indicators that have a plotType of Values and Volume
   '===================================================================================
   Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
   ''' <summary>
   ''' Volume-section variant with the same close, volume and output shape as indNegVolumeIndexExp,
   ''' with volume named afVol.
   ''' </summary>
   Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
   ''' <summary>
   ''' Same shape as indNegVolumeIndex directly above.
   ''' </summary>
   Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
   ''' <summary>
   ''' Close and volume plus lNumPeriods fill afVPT.
   ''' </summary>
   Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
   
   'Indicators that have a plotType of Values and Values
   '===================================================================================
   Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
   ''' <summary>
   ''' Takes open, high, low and close, a period count and a Single fLimitMove; indSwingIndex takes
   ''' the same minus lPeriods.
   ''' </summary>
   Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
   ''' <summary>
   ''' Works from one afValues series and fills three outputs in order: afAroonUp, afAroonDown,
   ''' afAroonOsc.
   ''' </summary>
   Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
   ''' <summary>
   ''' All four prices plus one period count fill afBOP.
   ''' </summary>
   Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
   ''' <summary>
   ''' Uses high and low only, with no close.
   ''' </summary>
   Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
   ''' <summary>
   ''' Close series and one period count fill afDPO.
   ''' </summary>
   Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
   ''' <summary>
   ''' Close and volume with no period argument.
   ''' </summary>
   Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
   ''' <summary>
   ''' One period count produces two outputs, the up channel before the down channel.
   ''' </summary>
   Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
   ''' <summary>
   ''' Generic afValues input with three periods; the order lPeriod1, lPeriod2, lPeriod3 is
   ''' positional only.
   ''' </summary>
   Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
   ''' <summary>
   ''' High and low with no period argument.
   ''' </summary>
   Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
   ''' <summary>
   ''' Same argument shape as indVolOsc: volume, two periods, one output.
   ''' </summary>
   Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
   ''' <summary>
   ''' The short period comes before the long one; both are Integer, so reversed arguments still
   ''' compile.
   ''' </summary>
   Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
   ''' <summary>
   ''' Takes two counts, lPeriods then lStdDevPeriods, over closes.
   ''' </summary>
   Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
   ''' <summary>
   ''' Shares indAccumulationSwingIndex's inputs except for the period count.
   ''' </summary>
   Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
   ''' <summary>
   ''' High, low and close with two periods fill afTCI.
   ''' </summary>
   Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
   ''' <summary>
   ''' lMajorPeriod precedes lMinorPeriod.
   ''' </summary>
   Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
   ''' <summary>
   ''' One price series and one period count fill afTMA.
   ''' </summary>
   Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
   ''' <summary>
   ''' High, low and close with no period, the same shape as indWeightedClose and
   ''' indTradingRangeToClose.
   ''' </summary>
   Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
   ''' <summary>
   ''' Three Integer periods in positional order lPeriod1, lPeriod2, lPeriod3.
   ''' </summary>
   Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
   ''' <summary>
   ''' Close series and one period count fill afVHF.
   ''' </summary>
   Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
   ''' <summary>
   ''' High, low and close plus one period count.
   ''' </summary>
   Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
   ''' <summary>
   ''' Two counts, lVolPeriods then lMAPeriods.
   ''' </summary>
   Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
   ''' <summary>
   ''' High, low and close plus one period count fill afWVI.
   ''' </summary>
   Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
   ''' <summary>
   ''' One price series and one period count fill afZEMA.
   ''' </summary>
   Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
   ''' <summary>
   ''' Counterpart of indLowestLow, which takes afLow in the same position.
   ''' </summary>
   Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
   ''' <summary>
   ''' Has no period argument, and its window parameters carry the n prefix, as in
   ''' indMACrossOverCount.
   ''' </summary>
   Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
   ''' <summary>
   ''' Has the longest signature here: lPeriods, a Single fValue paired with nUnits of type
   ''' enuPriceUnit, and lATRPeriods. It also takes the Boolean flags bCountGapUp and bCountGapDown
   ''' and writes a Single count series.
   ''' </summary>
   Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
   ''' <summary>
   ''' Mirrors indHighestHigh on the low series.
   ''' </summary>
   Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
   ''' <summary>
   ''' lPeriods comes before the arrays here. A single lStartRec/lNumRec pair covers both
   ''' afTargetClose and afReferenceClose.
   ''' </summary>
   Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
   ''' <summary>
   ''' Four generic outputs, afDest1 through afDest4; the signature does not say which result lands
   ''' in which array.
   ''' </summary>
   Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
   ''' <summary>
   ''' High, low and close plus one period count fill afChoppiness.
   ''' </summary>
   Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
   ''' <summary>
   ''' Like indBeta, it puts lPeriods ahead of the two close series; nUnitType takes an enuUnitType
   ''' value.
   ''' </summary>
   Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
   ''' <summary>
   ''' Close series with no period argument.
   ''' </summary>
   Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
   ''' <summary>
   ''' Three Integer settings, then outputs in the order lower, mid, upper.
   ''' </summary>
   Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean

   'Indicators that plot a line of best fit
   '===================================================================================
   Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
   ''' <summary>
   ''' Same shape as indLinearRegressionCurve, and its output parameter is also named afLinRegCurve.
   ''' </summary>
   Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
   ''' <summary>
   ''' Two counts, lPeriods then lMAPeriods.
   ''' </summary>
   Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
   ''' <summary>
   ''' Three counts in the order lPeriods, lMAPeriods1, lMAPeriods2.
   ''' </summary>
   Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean

   'Indicators returning multiple indicator lines
   '====================================================================================
   Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                       ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
   ''' <summary>
   ''' Takes a period and an lOffset, and writes high and low results to separate arrays.
   ''' </summary>
   Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
   ''' <summary>
   ''' lStdDevs is an Integer, not a Single, and sits between the two other counts.
   ''' </summary>
   Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
   ''' <summary>
   ''' High, low and volume with no period argument.
   ''' </summary>
   Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
   ''' <summary>
   ''' Two counts, lMAPeriods then lMIPeriods.
   ''' </summary>
   Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
   ''' <summary>
   ''' Three counts in the order fast, slow, then lEffPeriods.
   ''' </summary>
   Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
   ''' <summary>
   ''' Separate Single percentages above and below, plus an Integer lOffset, feed two output arrays.
   ''' </summary>
   Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
   ''' <summary>
   ''' Similar in purpose to indSummation, but it keeps lNumRec and places lPeriods after the data.
   ''' </summary>
   Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
   ''' <summary>
   ''' Step and maximum are Singles, and both come after the three price arrays.
   ''' </summary>
   Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
   ''' <summary>
   ''' Two lookback bounds, lLBMin then lLBMax, feed three outputs.
   ''' </summary>
   Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
   ''' <summary>
   ''' High, low and close with no period argument.
   ''' </summary>
   Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
   ''' <summary>
   ''' A single fPercent serves both outputs, unlike indMovingAverageEnvelope's separate
   ''' percentages.
   ''' </summary>
   Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
   ''' <summary>
   ''' High and low only.
   ''' </summary>
   Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
   ''' <summary>
   ''' Adds close to indTradingRange's inputs.
   ''' </summary>
   Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
   ''' <summary>
   ''' Same shape as indTypicalPrice.
   ''' </summary>
   Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
   ''' <summary>
   ''' Takes anPeaks and anValleys in the same Integer form indZigZagOld writes, and fills five
   ''' level arrays.
   ''' </summary>
   Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean

   'New indicators for SDK V6.0
   '====================================================================================
   Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
   ''' <summary>
   ''' Keeps lNumRec but puts lPeriods ahead of the arrays, unlike the older members, so positional
   ''' callers must follow this order.
   ''' </summary>
   Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
   ''' <summary>
   ''' The second argument is lEndRec, not lNumRec, as it is through indTimeSeriesForecast.
   ''' </summary>
   Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
   ''' <summary>
   ''' Gives the minus line alone, whereas indADX returns both directional lines together.
   ''' </summary>
   Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
   ''' <summary>
   ''' Gives the plus line alone; its argument order matches indDirectionalIndexMinus.
   ''' </summary>
   Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
   ''' <summary>
   ''' Two counts produce two outputs, the oscillator and afTrigger.
   ''' </summary>
   Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
   ''' <summary>
   ''' One period count over four series produces the oscillator and an afTrigger series.
   ''' </summary>
   Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
   ''' <summary>
   ''' Close series and lPeriods, with an lEndRec window.
   ''' </summary>
   Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean

   'New indicators for SDK V7.0
   '===================================================================================
   Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
   ''' <summary>
   ''' Window parameters use lStartRec and nNumRec, followed by two counts, lPeriod and lLookBack.
   ''' </summary>
   Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
   ''' <summary>
   ''' Counterpart of indMovingMinimum. It takes lPeriods before afValues and returns the result
   ''' array instead of filling an output.
   ''' </summary>
   Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
   ''' <summary>
   ''' Uses lEndRec and puts lPeriods before the data, unlike indMovingSum.
   ''' </summary>
   Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
   ''' <summary>
   ''' No period argument; data in, running output out.
   ''' </summary>
   Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
   ''' <summary>
   ''' It is the only member that writes an Integer output array from Single input.
   ''' </summary>
   Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
   ''' <summary>
   ''' Element-wise transform with the same shape as indLog10 and indExponential.
   ''' </summary>
   Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
   ''' <summary>
   ''' The exponent dblPow is a Double passed ahead of the data, and it is the same for every
   ''' element.
   ''' </summary>
   Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
   ''' <summary>
   ''' It is the only member in this element-wise group that also takes a period count.
   ''' </summary>
   Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform; the same shape is used by indCoSine and indTan.
   ''' </summary>
   Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
   ''' <summary>
   ''' Combines afData1 and afData2 over one shared lEndRec window.
   ''' </summary>
   Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
   ''' <summary>
   ''' The order afData1 then afData2 is significant here, and swapped arrays still compile.
   ''' </summary>
   Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
   ''' <summary>
   ''' Combines two arrays over one shared window.
   ''' </summary>
   Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
   ''' <summary>
   ''' As with indSubtractArrays, the order afData1 then afData2 is significant.
   ''' </summary>
   Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
   ''' <summary>
   ''' Two-array operation whose operand order follows afData1, afData2.
   ''' </summary>
   Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
   ''' <summary>
   ''' Takes a period count and an Integer lType selector; the signature places no limit on which
   ''' lType values are accepted.
   ''' </summary>
   Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
   ''' <summary>
   ''' Single-array variant; indATan2 below takes two arrays.
   ''' </summary>
   Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
   ''' <summary>
   ''' Takes two arrays whose order matters, afData1 first.
   ''' </summary>
   Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
   ''' <summary>
   ''' Element-wise transform over an lEndRec window.
   ''' </summary>
   Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
   ''' <summary>
   ''' Same shape as indLog, with output named afLogTen.
   ''' </summary>
   Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
   ''' <summary>
   ''' Returns to lNumRec, takes a Single fRange, and fills upper, lower and range arrays in that
   ''' order.
   ''' </summary>
   Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean

End Interface
