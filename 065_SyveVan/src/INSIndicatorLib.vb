' Declares a COM-identified contract of numeric routines over Single series held in arrays, whose
' names stand for open, high, low, close and volume. Nearly every routine takes a record window,
' one or more input arrays, Integer period counts and one or more output arrays, and returns a
' Boolean rather than the computed value. A few routines instead return a single Single or a new
' Single array. Every array is passed ByRef, so an implementation may replace or resize any of
' them and the caller then holds the new array. The second argument is a record count in most
' routines but an end record in the lEndRec group.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
''' The fixed Guid gives the interface a stable COM identity. Changing it, or adding or reordering
''' members, changes the binary contract that COM clients built against it rely on, and every
''' implementing class must implement any member added here.
''' </summary>
<Guid("5981673F-D097-4044-B9D8-60761AD33BA0")>
Public Interface INSIndicatorLib

    ''' <summary>
    ''' Takes four parallel input series and one output but no period argument, so a caller cannot
    ''' pass a window length through this call.
    ''' </summary>
    Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' One lPeriods value feeds four output arrays, and the caller must pass all four. They are
    ''' bare Single() values matched only by position, so passing afADX, afADXR, afPlusDIp and
    ''' afMinusDIp in another order still compiles.
    ''' </summary>
    Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
    ''' <summary>
    ''' Mirrors indBullPower below, with the low series in place of the high one; both take close
    ''' and one period and fill one output.
    ''' </summary>
    Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
    Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
    Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean

    ''' <summary>
    ''' Has exactly the parameter types and order of indCCI, so the two can be swapped at a call
    ''' site without a compile error; only the period parameter's name, nPeriods, differs.
    ''' </summary>
    Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean

    ''' <summary>
    ''' Takes the same four inputs as indAccumDist and likewise has no period argument.
    ''' </summary>
    Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
    ''' <summary>
    ''' The input is a generic afValues series, so any array can be smoothed, including the output
    ''' of another routine here. indSimpleMovAvg and indWeightedMovAvg have this exact shape.
    ''' </summary>
    Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
    ''' <summary>
    ''' Its only input is named afHigh, but any single series can be passed. lPeriod1 and lPeriod2
    ''' are both Integer, so swapping them compiles and quietly changes the call.
    ''' </summary>
    Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
    Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
    ''' <summary>
    ''' The output is the last array, named afAccumDist as in indAccumDist; only its position
    ''' separates it from the inputs.
    ''' </summary>
    Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afAccumDist() As Single) As Boolean

    ''' <summary>
    ''' indNegVolumeIndexExp and indPosVolumeIndexExp have the same close, volume and output shape
    ''' as indNegVolumeIndex and indPosVolumeIndex further down, so the compiler does not catch the
    ''' wrong variant being called.
    ''' </summary>
    Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
    Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
    Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
    Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
    ''' <summary>
    ''' Unlike its neighbours, it also takes an Integer array, anTBO, ahead of the close series, and
    ''' fills two outputs, afSlope and afIntercept, for one period value.
    ''' </summary>
    Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
    Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
    Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean

    ''' <summary>
    ''' indStdDev, indStdErrReg and indVariance share one shape: a single generic series, one period
    ''' and one output.
    ''' </summary>
    Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean

    Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
    ''' <summary>
    ''' Three Integer periods come before two outputs and are matched only by position, so every
    ''' call must keep the order lPeriodK, lPeriodKSlow, lPeriodD.
    ''' </summary>
    Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean

    ''' <summary>
    ''' indTrix and indTrixMomentum have identical signatures: a close series, one period and one
    ''' output.
    ''' </summary>
    Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
    Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
    Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
    ''' <summary>
    ''' lType is a plain Integer selector whose accepted values the contract does not list. It
    ''' follows lPeriods, and because both are Integer a swap compiles.
    ''' </summary>
    Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
    ''' <summary>
    ''' lPeriods1 and lPeriods2 are both Integer, and only their position tells them apart.
    ''' </summary>
    Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVolOsc() As Single) As Boolean
    Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean

    Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
    ''' <summary>
    ''' The outputs are Integer arrays, anPeaks and anValleys, not Single, and the threshold
    ''' fPercentAdjusted is a Single. indFibonacciRetracements takes arrays with these same names
    ''' and types.
    ''' </summary>
    Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
    ''' <summary>
    ''' indMin and indMax return the Single result directly, with no Boolean, so they give the
    ''' caller no failure flag.
    ''' </summary>
    Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    ''' <summary>
    ''' indMinArray and indMaxArray combine two input series and return a Single array as the
    ''' function value instead of filling a ByRef output.
    ''' </summary>
    Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    ''' <summary>
    ''' Here the period is lNumPeriods and volume is afVol; indVolumePriceTrend uses the same
    ''' naming.
    ''' </summary>
    Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
    Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
    ''' <summary>
    ''' Takes all four price series and two separate Integer periods, lPeriodsATR and then
    ''' lPeriodsMedian.
    ''' </summary>
    Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
    ''' <summary>
    ''' fLimitMove is a Single, not an Integer. indSwingIndex takes the same value but has no
    ''' period.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' One period fills three outputs, afAroonUp, afAroonDown and afAroonOsc, from a single generic
    ''' series.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
    Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
    Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
    Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
    Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Three Integer periods and one output. Only position distinguishes lPeriod1, lPeriod2 and
    ''' lPeriod3, so their order must be kept.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
    Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
    Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
    Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
    Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean

    Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
    Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
    Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
    ''' <summary>
    ''' Follows the same three-period pattern as indMACDHistogram, here over high, low and close.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean

    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
    Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
    Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean

    Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
    ''' <summary>
    ''' Uses the n-prefixed names nStartRec and nNumRec and takes no period, so a caller cannot pass
    ''' a window length.
    ''' </summary>
    Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
    ''' <summary>
    ''' This is the widest signature here. fValue is paired with nUnits, an enuPriceUnit, and
    ''' lATRPeriods is a second Integer period after lPeriods. Two Boolean flags, named for gap up
    ''' and gap down, come before the output.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
    Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
    ''' <summary>
    ''' lPeriods comes before the arrays here, unlike in most routines. The target and reference
    ''' series are both Single() and are matched only by position.
    ''' </summary>
    Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
    ''' <summary>
    ''' The four outputs are named only afDest1 to afDest4, so the implementation alone decides
    ''' which result goes into which array; fDeviations is a Single.
    ''' </summary>
    Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
    Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
    ''' <summary>
    ''' nUnitType is an enuUnitType. As in indBeta, lPeriods comes before the two close series.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
    Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
    ''' <summary>
    ''' lOffSet is a third Integer after the two period arguments, followed by three outputs in the
    ''' order lower, mid, upper.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean
    ''' <summary>
    ''' indLinearRegressionCurve and indLinearRegressionLine have identical signatures, output name
    ''' included, so the compiler cannot catch one being called in place of the other.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean
    ''' <summary>
    ''' This is the only routine that takes Double arguments, dMargin and dPriceFactor, next to a
    ''' Single fCommission; a Single passed for either Double widens silently.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
    Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' lStdDevs is an Integer here, whereas the deviation count in indBollingerBands, fDeviations,
    ''' is a Single.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
    Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
    ''' <summary>
    ''' fPctAbove and fPctBelow are separate Single values followed by two separate outputs; lOffset
    ''' is an Integer between the period and the percentages.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
    Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
    ''' <summary>
    ''' fSARStep and fSARMax are both Single and are matched only by position.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
    ''' <summary>
    ''' Two Integer limits, lLBMin then lLBMax, are followed by three outputs: high, low and sum.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
    Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
    Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
    Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
    Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
    ''' <summary>
    ''' Takes peak and valley arrays of the Integer type that indZigZagOld fills, together with high
    ''' and low, and fills five level arrays.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean
    ''' <summary>
    ''' lPeriods comes before the arrays, and two outputs are filled, afSLope and afLinRegression.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
    ''' <summary>
    ''' From here through indTimeSeriesForecast the second argument is lEndRec, not lNumRec, and
    ''' lPeriods comes before the arrays. Passing a count where an end record is expected shifts the
    ''' window.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
    Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
    ''' <summary>
    ''' Fills two outputs, the oscillator and afTrigger; indKlingerOscillator fills the same kind of
    ''' pair.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean
    ''' <summary>
    ''' indMovingMinimum and indMovingMaximum go back to lNumRec, put lPeriods before the series and
    ''' return the result array as the function value.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' The count parameter here is spelled nNumRec, and lLookBack is a second Integer after
    ''' lPeriod.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
    Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' From indSummation through indLog10 every routine takes lStartRec and lEndRec rather than a
    ''' count.
    ''' </summary>
    Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
    Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
    Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
    ''' <summary>
    ''' This is the only element-wise routine whose output is Integer(); the others fill Single
    ''' arrays.
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
    Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
    Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
    Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
    ''' <summary>
    ''' dblPow is a Double exponent passed before the arrays, unlike the other element-wise
    ''' routines, which take only arrays.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
    Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
    Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
    Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
    Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
    Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
    Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
    Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
    ''' <summary>
    ''' indAddArrays through indRemainder take two input series and one output. Which operand comes
    ''' first is fixed only by position, and that matters for subtract, divide and remainder.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
    Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
    Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
    Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
    Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
    ''' <summary>
    ''' As in indVolAccumulation, lType is a bare Integer selector with no listed values; it follows
    ''' lPeriods.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
    Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
    Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
    Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
    ''' <summary>
    ''' The contract does not say which of afData1 and afData2 is the vertical component, so the
    ''' argument order must match the implementation.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
    Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
    Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
    Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
    Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
    ''' <summary>
    ''' Goes back to the lNumRec convention. fRange is a Single, and three outputs are filled:
    ''' afUpper, afLower and afRange.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean

End Interface
