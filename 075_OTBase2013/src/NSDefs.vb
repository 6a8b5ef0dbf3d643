''' <summary>
''' Declares six Guid-tagged interfaces. INSIndicatorLib catalogues indicator and element-wise array
''' functions over Single series; each takes a start record and then either a record count or an end
''' record, and returns results through ByRef arrays or as the function value. INSLoadSave describes
''' a data vendor: set-up and tear-down, symbol naming, paths, and bulk load and save of parallel
''' date, price, volume and open-interest arrays. INSMouse controls the pointer and pairs INSMouseCB
''' callbacks with string keys. INSMouseForm exposes a form's pointer and icon. INSStopInfo takes
''' stops as INSPlottable objects and answers per-stop, per-parameter queries.
''' </summary>
<System.Runtime.InteropServices.Guid("F082B3FF-61A6-44C6-A427-A472B510281B")> Public Interface INSIndicatorLib
''' <summary>
''' Every array argument in this interface is ByRef, so an implementation may ReDim or replace the
''' caller's array, and the caller sees that change. Passing an expression instead of a variable
''' still compiles, but anything the callee assigns then goes to a temporary and is lost. Outputs
''' such as afAccumDist come back this way, and the Boolean is the only other result.
''' </summary>
Function    indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                ByRef afAccumDist() As Single) As Boolean
''' <summary>
''' One call yields four arrays, afADX, afADXR, afPlusDIp and afMinusDIp, from the single lPeriods
''' argument. Each one must be a variable the caller keeps, or what the callee writes into it is
''' dropped.
''' </summary>
Function    indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, _
                ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, _
                ByRef afMinusDIp() As Single) As Boolean
''' <summary>
''' indBearPower and indBullPower share one shape and differ only in the first price array: afLow
''' here and afHigh there. Both are Single arrays, so passing the wrong one compiles without
''' complaint.
''' </summary>
Function    indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, _
                ByRef afBearPower() As Single) As Boolean
Function    indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, _
                ByRef afBullPower() As Single) As Boolean
Function    indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, _
                ByRef afCCI() As Single) As Boolean
''' <summary>
''' This has the same inputs and output as indCCI, with the period named nPeriods instead of
''' lPeriods, so a positional call can switch between the two unchanged.
''' </summary>
Function    indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
''' <summary>
''' There is no period argument, unlike indChaikinVolatility and indChaikinMoneyFlow, so a caller
''' cannot choose a window for this one through the interface.
''' </summary>
Function    indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                ByRef afChaikinOsc() As Single) As Boolean
''' <summary>
''' Any Single series can be passed as afValues, so the output array of another function here can go
''' straight back in as input.
''' </summary>
Function    indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
''' <summary>
''' This takes two periods and one output. indMACDHistogram below takes a third period and names its
''' input afValues, while this function's only price input is named afHigh.
''' </summary>
Function    indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, _
                ByRef afMACD() As Single) As Boolean
''' <summary>
''' indMomentum and indPriceRateOfChange have identical shapes, with one close series, one period
''' and one output, so only the function name selects between them.
''' </summary>
Function    indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
Function    indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByRef afVolume() As Single, ByVal lPeriods As Integer, _
                ByRef afAccumDist() As Single) As Boolean
''' <summary>
''' indNegVolumeIndexExp and indPosVolumeIndexExp take the same arguments as indNegVolumeIndex and
''' indPosVolumeIndex further down. The pairs differ only in the Exp suffix and in naming the volume
''' array afVolume rather than afVol.
''' </summary>
Function    indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
Function    indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
Function    indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVolume() As Single, _
                ByRef afOBVolume() As Single) As Boolean
Function    indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
''' <summary>
''' anTBO is an Integer array passed ahead of the close series. The result is split across two
''' outputs, afSlope and afIntercept.
''' </summary>
Function    indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, _
                ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
Function    indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
''' <summary>
''' indSimpleMovAvg, indWeightedMovAvg, indExpMovAvg, indTriangularMovingAverage and
''' indZeroLagExponentialMovingAverage each take one series, one period and one output, so any of
''' them can stand in for another at the call site.
''' </summary>
Function    indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, _
                ByRef afMovAvg() As Single) As Boolean
''' <summary>
''' indStdDev, indStdErrReg and indVariance have identical shapes, so nothing but the function name
''' distinguishes them at a call.
''' </summary>
Function    indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
Function    indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
''' <summary>
''' The three periods arrive in the order lPeriodK, lPeriodKSlow, lPeriodD. All are Integer, so a
''' transposition compiles. The two outputs are afKPerc and then afDPerc.
''' </summary>
Function    indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, _
                ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean
''' <summary>
''' indTrix and indTrixMomentum have the same shape, with one close series, one period and one
''' output.
''' </summary>
Function    indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
Function    indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
Function    indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
''' <summary>
''' This takes five price arrays plus lPeriods and a bare Integer lType. lType has no enumeration
''' type, so any Integer is accepted at compile time.
''' </summary>
Function    indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
''' <summary>
''' indVolOsc and indPercentageVolumeOscillator take the same volume array, two periods and one
''' output, in the same order.
''' </summary>
Function    indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, _
                ByRef afVolOsc() As Single) As Boolean
Function    indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single, ByVal lPeriods As Integer, _
                ByRef afWeightedMovAvg() As Single) As Boolean
Function    indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
''' <summary>
''' The Integer arrays anPeaks and anValleys have the same types and names as those
''' indFibonacciRetracements takes, so the same variables fit both calls. fPercentAdjusted is a
''' Single rather than a period.
''' </summary>
Function    indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, _
                ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
''' <summary>
''' indMin and indMax return the Single value itself rather than a Boolean, so there is no separate
''' status to test.
''' </summary>
Function    indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single) As Single
Function    indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues() As Single) As Single
''' <summary>
''' indMinArray and indMaxArray return a Single() as the function value rather than writing to a
''' ByRef output. The result is lost unless the caller assigns it.
''' </summary>
Function    indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
Function    indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()

''' <summary>
''' The period argument here is named lNumPeriods, as in indVolumePriceTrend, while most other
''' functions use lPeriods or lPeriod.
''' </summary>
Function    indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, _
                ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
Function    indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
Function    indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
Function    indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByRef afVol() As Single, _
                ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
''' <summary>
''' This takes two periods, lPeriodsATR and lPeriodsMedian, and gives one output.
''' indVolatilityBreakoutRange, the last function in this interface, takes a range value and returns
''' three arrays instead.
''' </summary>
Function    indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean

''' <summary>
''' This uses the same four price arrays and the Single fLimitMove as indSwingIndex, plus an
''' lPeriods placed before fLimitMove.
''' </summary>
Function    indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
''' <summary>
''' Three outputs, up, down and oscillator in that order, come from the single afValues series and
''' one lPeriod.
''' </summary>
Function    indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
Function    indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
Function    indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
Function    indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
Function    indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
''' <summary>
''' Outputs come upper first, afKeltnerChUp and then afKeltnerChDown. This matches the
''' upper-then-lower order of indDonchianChannels, indMovingAverageEnvelope and indPriceEnvelopes.
''' </summary>
Function    indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
''' <summary>
''' This takes three Integer periods ahead of its single output; indMACD above takes only two.
''' </summary>
Function    indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
Function    indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
Function    indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
Function    indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
Function    indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
Function    indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
Function    indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
Function    indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
Function    indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
Function    indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
''' <summary>
''' Three Integer periods sit between the price arrays and the output, and their order is not
''' checked by type.
''' </summary>
Function    indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
Function    indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
Function    indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
''' <summary>
''' lVolPeriods and lMAPeriods are separate windows. Both are Integer, so their order must be kept
''' by hand.
''' </summary>
Function    indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
Function    indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
Function    indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
Function    indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
''' <summary>
''' This is the only function here whose start argument is n-prefixed. It takes no period argument,
''' so no window is selectable through this interface.
''' </summary>
Function    indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
''' <summary>
''' After the four price arrays come lPeriods, then fValue with its enuPriceUnit nUnits, then a
''' separate lATRPeriods. Two independent Boolean flags for up and down gaps follow, all ahead of
''' the afCount output.
''' </summary>
Function    indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
Function    indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean

''' <summary>
''' lPeriods comes before the arrays here. The two Single inputs are the target close and then the
''' reference close, and swapping them compiles.
''' </summary>
Function    indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
''' <summary>
''' The four outputs have generic names, afDest1 to afDest4. fDeviations is a Single, so a
''' fractional multiple can be passed.
''' </summary>
Function    indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
Function    indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
''' <summary>
''' As in indBeta, the period precedes the arrays and the target precedes the reference. nUnitType,
''' an enuUnitType, sits between the period and the arrays.
''' </summary>
Function    indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
Function    indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
''' <summary>
''' Three Integer windows, lLRPeriods, lSmoothingPeriods and lOffSet, are followed by three outputs
''' in lower, mid, upper order. This is the reverse of the upper-first order used by
''' indVolatilityBreakoutRange.
''' </summary>
Function    indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean

''' <summary>
''' indLinearRegressionCurve and indLinearRegressionLine have identical signatures, even to the
''' output name afLinRegCurve, so only the function name chooses between them.
''' </summary>
Function    indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
Function    indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
Function    indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
''' <summary>
''' This takes three Integer windows: the regression lPeriods, then two moving-average periods.
''' Their order is unchecked by type.
''' </summary>
Function    indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean

''' <summary>
''' The numeric types are mixed: dMargin and dPriceFactor are Double, lPeriods is Integer and
''' fCommission is Single. A Single or Integer value passed for a Double argument is widened without
''' complaint.
''' </summary>
Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
''' <summary>
''' lStdDevs is an Integer, so only whole counts can be given, unlike the Single fDeviations of
''' indBollingerBands.
''' </summary>
Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean

Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
''' <summary>
''' This adds lOffset and two separate percentages, above and below, whereas indPriceEnvelopes takes
''' a single fPercent and no offset.
''' </summary>
Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
''' <summary>
''' This takes a minimum and a maximum look-back, lLBMin and lLBMax, and returns three arrays: high,
''' low and sum.
''' </summary>
Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
''' <summary>
''' Alongside high and low, this takes the Integer anPeaks and anValleys arrays and returns five
''' Single series.
''' </summary>
Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean

''' <summary>
''' indLinearRegressionSlope and indChaikinMoneyFlow place lPeriods ahead of the arrays, unlike most
''' functions above.
''' </summary>
Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
''' <summary>
''' indChandeMomentumOscillator through indTimeSeriesForecast name their second argument lEndRec
''' instead of lNumRec and put lPeriods before the arrays. A caller moving between groups must
''' adjust both the position of the period and the value passed second.
''' </summary>
Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
''' <summary>
''' This returns two outputs, and the second, afTrigger, shares its name with the second output of
''' indKlingerOscillator.
''' </summary>
Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, _
ByRef afTimeSeriesForecast() As Single) As Boolean

''' <summary>
''' indMovingMinimum and indMovingMaximum return their result as a Single() function value and take
''' lPeriods before afValues. They also go back to naming the second argument lNumRec.
''' </summary>
Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
''' <summary>
''' The count argument is named nNumRec here while the start stays lStartRec. lPeriod and lLookBack
''' are two distinct Integer windows.
''' </summary>
Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()

''' <summary>
''' indSummation and indMovingSum have matching roles but differing layouts. This one names its
''' second argument lEndRec and puts lPeriods before afData, while indMovingSum uses lNumRec and
''' puts lPeriods after. Reusing one call's argument list for the other compiles and passes the
''' wrong values.
''' </summary>
Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
''' <summary>
''' This takes no period argument, only the two record arguments, one input array and one output
''' array.
''' </summary>
Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
''' <summary>
''' The output is an Integer array, so it cannot be passed as any Single array parameter here
''' without first copying it into a Single array.
''' </summary>
Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean

''' <summary>
''' indLog and indLog10 further down share a shape, so only the function name tells them apart.
''' </summary>
Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
''' <summary>
''' The exponent is a Double and comes before afData, unlike the array-only arguments of the
''' neighbouring functions.
''' </summary>
Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean

Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
''' <summary>
''' Unlike its unary neighbours, indMidPoint takes an lPeriods argument, placed before afData.
''' </summary>
Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean

''' <summary>
''' The binary functions take two Single inputs, afData1 and afData2, so swapping them compiles
''' silently. For subtraction, division and remainder, that order is part of each call's meaning.
''' </summary>
Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean

''' <summary>
''' lPeriods and the Integer lType both come before afData. As with indVolAccumulation, lType
''' accepts any Integer.
''' </summary>
Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
           ByVal lPeriods As Integer, ByVal lType As Integer, _
           ByRef afData() As Single, ByRef afMode() As Single) As Boolean

Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
''' <summary>
''' Unlike the unary inverse-trigonometric functions around it, indATan2 takes two inputs, and their
''' order matters just as it does for indDivideArrays.
''' </summary>
Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
''' <summary>
''' This goes back to lNumRec and to placing the numeric arguments after the arrays. fRange is a
''' Single, and the three outputs come upper, lower and then range.
''' </summary>
Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, _
                ByRef afLower() As Single, ByRef afRange() As Single) As Boolean
End Interface
''' <summary>
''' VendorSymbol, FullPath, LoadData, SaveData and DeleteSymbol identify a symbol by the same four
''' values: symbol, country, exchange and an enuSymbolType. GetSymbolInfo takes only sPath and
''' sSymbol.
''' </summary>
<System.Runtime.InteropServices.Guid("EC8F5402-0E98-4F58-A0D4-637ACA8C9D9C")> Public Interface INSLoadSave
    Sub Initialize()
    Sub Terminate()
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' The brackets are needed because ReadOnly is a Visual Basic keyword.
    ''' </summary>
    ReadOnly Property [ReadOnly]() As Boolean
    ReadOnly Property DirectoryBased() As Boolean
    ''' <summary>
    ''' As the default property it can be reached as oLoadSave(nSymbolType, bFuzzyAnswer) without
    ''' naming IsInstalled, which is allowed because it takes parameters.
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function ValidPath(ByVal sPath As String) As Boolean
    ''' <summary>
    ''' FullPath, LoadData, SaveData and DeleteSymbol all carry the same nPeriodicity and Short
    ''' nCompression pair, so a path and a load for one series must be given matching values.
    ''' </summary>
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' Seven ByRef arrays, one Date and six Single, are handed over for the implementation to fill
    ''' or replace, and dLastUpdated is also returned by reference. lMaxNumRec and dMarketDate are
    ''' ByVal, so they are inputs only.
    ''' </summary>
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer
    ''' <summary>
    ''' The same seven arrays are ByRef here too, alongside lNumRec and bAppend. nBarsSaved is
    ''' ByVal, so no count comes back through it; the Integer return is the only result.
    ''' </summary>
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer
    ''' <summary>
    ''' bRefresh is a flag on this call, while Refresh below is a separate call that takes only a
    ''' symbol type.
    ''' </summary>
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)
    ''' <summary>
    ''' The count is a Short here but an Integer in GetLists and GetSymbols, so the caller's ByRef
    ''' variable must have the matching type for each call.
    ''' </summary>
    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' Alongside an Integer symbol count and a Short field count, this returns one-dimensional
    ''' caption and enuFieldType arrays and a two-dimensional Object grid, avInfo. Object elements
    ''' let mixed field types share that one array.
    ''' </summary>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)
    ''' <summary>
    ''' The TypeSymbolInfo argument is ByRef, so the implementation writes into the caller's
    ''' structure, and the Boolean is the only other result.
    ''' </summary>
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' This returns another INSLoadSave selected by a format name, so one vendor object can hand
    ''' out another.
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave
End Interface
''' <summary>
''' RemoveNotify takes only the key, so the string given to AddNotify is what identifies a
''' registration, and the caller must keep it in order to unregister.
''' </summary>
<System.Runtime.InteropServices.Guid("EC199846-263D-47C9-AC1F-925A67DD0146")> Public Interface INSMouse
    Sub Busy()
    Sub Done()
    Sub Reset()
    Sub HourGlass()
    Property DefaultMousePointer() As enuMousePointers
    ''' <summary>
    ''' This is a Windows Forms Cursor, while INSMouseForm's MouseIcon is a stdole.IPictureDisp, so
    ''' the two properties are not interchangeable.
    ''' </summary>
    Property MouseIcon() As System.Windows.Forms.Cursor
    Property Pointer() As enuMousePointers
    Property Dragging() As Boolean
    Property DropSupported() As Boolean
    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
    Sub RemoveNotify(ByVal sKey As String)
End Interface
''' <summary>
''' The single callback receives an enuMousePointers, the same type as INSMouse.Pointer and
''' DefaultMousePointer.
''' </summary>
<System.Runtime.InteropServices.Guid("362A93B9-8F58-4C3E-9E1C-67E5D47CC52A")> Public Interface INSMouseCB
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
''' <summary>
''' This is the only interface here marked CLSCompliant(False), and it carries the COM picture type
''' for its icon.
''' </summary>
<System.CLSCompliant(False)> <System.Runtime.InteropServices.Guid("4BC3182E-069C-4173-9F37-F64E07266EAF")> Public Interface INSMouseForm
    Property MousePointer() As enuMousePointers
    Property MouseIcon() As stdole.IPictureDisp
End Interface
''' <summary>
''' AddStop returns an Integer, and every other member is indexed by an Integer nStop; ParamValue
''' adds a second index, nParam.
''' </summary>
<System.Runtime.InteropServices.Guid("68B22EFA-B541-4832-8B9B-28435240205F")> Public Interface INSStopInfo
    Function AddStop(ByVal oStop As INSPlottable) As Integer
    ReadOnly Property NumStops() As Integer
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ''' <summary>
    ''' The return type is an enumeration nested in INSStops, so that type must be in scope for any
    ''' implementer.
    ''' </summary>
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
End Interface
