' Declares the contract for a library of indicator calculations over bar data held as parallel
' Single arrays of open, high, low, close and volume. Most members take a starting record plus
' either a record count or an end record, read one or more input arrays, write their results into
' caller-supplied ByRef output arrays and report their outcome as a Boolean. A few return a scalar
' or a new Single array instead, and a final group works from data-provider objects to compute
' market breadth and money-zone figures. The money-zone members chain together: one finds a record
' range, the next builds a price scale over it, and the last two fill counts and volumes against
' that scale.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute gives the interface a fixed identifier for COM interop, so any COM client
''' bound to it depends on the member order and signatures below; add new members at the end rather
''' than reordering or changing existing ones.
''' </summary>
<Guid("5A01214B-08FE-480F-848A-7BBAA187D593")> _
Public Interface INSIndicatorLib

    'Start with the std set from INDICATE.DLL and
    'go through all TA style indicators.

    Overloads Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' One call fills four output series at once from a single period length, so every output array
    ''' passed in must be sized for the requested records.
    ''' </summary>
    Overloads Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
    ''' <summary>
    ''' Uses only the low and close arrays; it mirrors indBullPower, which takes high and close with
    ''' the same period and output layout.
    ''' </summary>
    Overloads Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
    ''' <summary>
    ''' Uses only high and close; it pairs with indBearPower, so swapping the two input arrays
    ''' between these members compiles without error.
    ''' </summary>
    Overloads Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
    ''' <summary>
    ''' Shares its exact parameter types and order with indCCIDalriza, so the two are
    ''' interchangeable at compile time and only the member name picks the calculation.
    ''' </summary>
    Overloads Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' Same shape as indCCI except the period parameter is named nPeriods; callers passing
    ''' arguments by name must use that spelling.
    ''' </summary>
    Overloads Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' Takes no period argument, so any look-back lengths it uses are fixed inside the implementing
    ''' class rather than chosen by the caller.
    ''' </summary>
    Overloads Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
    ''' <summary>
    ''' The input is a generic afValues array rather than a named price field, so any Single series,
    ''' including another indicator's output, can be smoothed.
    ''' </summary>
    Overloads Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
    ''' <summary>
    ''' Takes two period lengths and a single input array, the one named afHigh; the order of
    ''' lPeriod1 and lPeriod2 matters because both are plain Integers.
    ''' </summary>
    Overloads Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
    ''' <summary>
    ''' Single input series and a single period; the output array is written in place through ByRef.
    ''' </summary>
    Overloads Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
    ''' <summary>
    ''' Needs high, low, close and volume plus a period; its output parameter is named afAccumDist,
    ''' the same name used by indAccumDist.
    ''' </summary>
    Overloads Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' Has the same parameter types as indNegVolumeIndex further down; the two are separate
    ''' members, so the caller selects the variant by name alone.
    ''' </summary>
    Overloads Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
    ''' <summary>
    ''' Counterpart to indNegVolumeIndexExp with identical parameters, and likewise a separate
    ''' member from indPosVolumeIndex.
    ''' </summary>
    Overloads Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
    ''' <summary>
    ''' Close and volume in, one cumulative-style output series out, with no period parameter.
    ''' </summary>
    Overloads Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
    ''' <summary>
    ''' Close plus a period; the result lands in afROC.
    ''' </summary>
    Overloads Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
    ''' <summary>
    ''' Takes an Integer array anTBO as an extra input before the close series and produces two
    ''' outputs, slope and intercept, for the same records.
    ''' </summary>
    Overloads Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
    ''' <summary>
    ''' Close plus a period, single output series.
    ''' </summary>
    Overloads Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
    ''' <summary>
    ''' Generic afValues input, so it can average any Single series, like indExpMovAvg and
    ''' indWeightedMovAvg, which share this exact signature.
    ''' </summary>
    Overloads Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean
    ''' <summary>
    ''' Has the same signature as indStdDevSample; the two are distinct members and only the name
    ''' decides which calculation runs.
    ''' </summary>
    Overloads Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
    ''' <summary>
    ''' Generic input series and a period, written to afStdErr.
    ''' </summary>
    Overloads Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
    ''' <summary>
    ''' Three separate period lengths, all Integers in a fixed order, feed two outputs; passing them
    ''' out of order compiles but changes the result.
    ''' </summary>
    Overloads Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean
    ''' <summary>
    ''' Same parameters as indTrixMomentum, so the two differ only by name.
    ''' </summary>
    Overloads Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
    ''' <summary>
    ''' Mirrors indTrix exactly in parameter types and order.
    ''' </summary>
    Overloads Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
    ''' <summary>
    ''' Generic input series and a period, output in afVariance.
    ''' </summary>
    Overloads Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
    ''' <summary>
    ''' Takes the full open, high, low, close and volume set plus an Integer lType that selects a
    ''' mode inside the implementation.
    ''' </summary>
    Overloads Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
    ''' <summary>
    ''' Two volume periods in a fixed order produce one oscillator series.
    ''' </summary>
    Overloads Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVolOsc() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indSimpleMovAvg and indExpMovAvg, so only the member name chooses the
    ''' weighting.
    ''' </summary>
    Overloads Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean
    ''' <summary>
    ''' High, low and close plus a period, written to afWILLR.
    ''' </summary>
    Overloads Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
    ''' <summary>
    ''' Turns a percentage threshold into Integer peak and valley arrays rather than a price series;
    ''' indZigZag further down takes a period count instead of a percentage.
    ''' </summary>
    Overloads Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean

    'Newer custom indicators coded for Nightshift

    Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    ''' <summary>
    ''' Returns its answer as a Single scalar over the record range instead of filling an output
    ''' array, so there is no Boolean outcome to check.
    ''' </summary>
    Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    ''' <summary>
    ''' Combines two input arrays over the range and hands back a new Single array as the return
    ''' value rather than through a ByRef argument.
    ''' </summary>
    Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    ''' <summary>
    ''' Same shape as indMinArray, taking two inputs and returning a new array.
    ''' </summary>
    Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    ''' <summary>
    ''' High, low and volume plus a period, written to afEOM; no close array is used.
    ''' </summary>
    Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
    ''' <summary>
    ''' Close and volume in, afVI out; see the similarly shaped indNegVolumeIndexExp above.
    ''' </summary>
    Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    ''' <summary>
    ''' Same parameter layout as indNegVolumeIndex and separate from indPosVolumeIndexExp.
    ''' </summary>
    Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    ''' <summary>
    ''' Close and volume plus a period, output in afVPT.
    ''' </summary>
    Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
    ''' <summary>
    ''' Full OHLC input with two period lengths in a fixed order.
    ''' </summary>
    Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
    ''' <summary>
    ''' Adds a Single fLimitMove argument alongside the period; indSwingIndex takes the same limit
    ''' but no period.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' One generic input series and one period produce three outputs, up, down and oscillator, in
    ''' that order.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
    ''' <summary>
    ''' Full OHLC input with a period, output in afBOP.
    ''' </summary>
    Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
    ''' <summary>
    ''' Uses only high and low plus a period.
    ''' </summary>
    Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
    ''' <summary>
    ''' Close plus a period, output afDPO.
    ''' </summary>
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
    ''' <summary>
    ''' Close and volume with no period argument.
    ''' </summary>
    Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
    ''' <summary>
    ''' One call produces both channel edges, upper then lower.
    ''' </summary>
    Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Three Integer periods in a fixed order over a single input series.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
    ''' <summary>
    ''' High and low only, no period; each output record depends only on its own bar.
    ''' </summary>
    Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
    ''' <summary>
    ''' Two volume periods in order, output as a single series.
    ''' </summary>
    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
    ''' <summary>
    ''' Short period comes before long period; both are Integers, so reversing them still compiles.
    ''' </summary>
    Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
    ''' <summary>
    ''' Two periods, the main one and one for the deviation, over the close series.
    ''' </summary>
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
    ''' <summary>
    ''' Full OHLC plus fLimitMove; unlike indAccumulationSwingIndex it has no period argument.
    ''' </summary>
    Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' High, low and close with two periods in a fixed order.
    ''' </summary>
    Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
    ''' <summary>
    ''' Major period is passed before minor period.
    ''' </summary>
    Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
    ''' <summary>
    ''' Input array is named afPrice, so any Single series can be supplied.
    ''' </summary>
    Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
    ''' <summary>
    ''' High, low and close in, one series out, no period.
    ''' </summary>
    Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
    ''' <summary>
    ''' Three periods in order plus high, low and close.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
    ''' <summary>
    ''' Close plus a period, output afVHF.
    ''' </summary>
    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
    ''' <summary>
    ''' High, low and close plus a period.
    ''' </summary>
    Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
    ''' <summary>
    ''' Volatility period comes before moving-average period.
    ''' </summary>
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
    ''' <summary>
    ''' High, low and close plus a period, output afWVI.
    ''' </summary>
    Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
    ''' <summary>
    ''' Single input series named afPrice plus a period.
    ''' </summary>
    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
    ''' <summary>
    ''' Reads only the high array over a rolling period; indLowestLow is its mirror on the low
    ''' array.
    ''' </summary>
    Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
    ''' <summary>
    ''' The most heavily parameterised member: the price arrays, a period, a threshold fValue
    ''' interpreted through nUnits, a second period lATRPeriods, and two flags choosing which gap
    ''' directions are counted, all feeding a single afCount series.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
    ''' <summary>
    ''' Mirror of indHighestHigh for the low array.
    ''' </summary>
    Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
    ''' <summary>
    ''' Here the period is passed before the arrays, unlike most members, and target close precedes
    ''' reference close.
    ''' </summary>
    Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
    ''' <summary>
    ''' One call fills four output arrays, afDest1 to afDest4, from a period and a Single deviation
    ''' multiplier.
    ''' </summary>
    Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
    ''' <summary>
    ''' High, low and close plus a period.
    ''' </summary>
    Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
    ''' <summary>
    ''' Like indBeta, the period comes before the arrays, and an enuUnitType argument sets how the
    ''' comparison is expressed.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
    ''' <summary>
    ''' Close in and running result out, with no period.
    ''' </summary>
    Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
    ''' <summary>
    ''' Three Integer settings, regression period, smoothing period and offset, then three outputs
    ''' ordered lower, mid, upper.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean
    ''' <summary>
    ''' Has exactly the same signature as indLinearRegressionLine, including the output name
    ''' afLinRegCurve, so the two can be swapped without any compile error.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    ''' <summary>
    ''' Identical in parameters to indLinearRegressionCurve; only the name selects which one runs.
    ''' </summary>
    Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    ''' <summary>
    ''' A regression period and then a moving-average period over the input series.
    ''' </summary>
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
    ''' <summary>
    ''' One regression period and two moving-average periods, in that order.
    ''' </summary>
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean
    ''' <summary>
    ''' Mixes Double margin and price-factor arguments with a Single commission, so callers must
    ''' pass the matching numeric types under Option Strict.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
    ''' <summary>
    ''' Takes a period and an offset and fills separate high and low result arrays.
    ''' </summary>
    Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' Three Integer settings in fixed order over high and low only.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
    ''' <summary>
    ''' High, low and volume with no period.
    ''' </summary>
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
    ''' <summary>
    ''' Moving-average period first, then the second period.
    ''' </summary>
    Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
    ''' <summary>
    ''' Fast, slow and efficiency periods are passed in that order.
    ''' </summary>
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
    ''' <summary>
    ''' Period and offset, then separate percentages above and below, producing high and low
    ''' envelope arrays.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
    ''' <summary>
    ''' Generic input plus a period.
    ''' </summary>
    Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
    ''' <summary>
    ''' Step and maximum are Single values passed in that order.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
    ''' <summary>
    ''' Minimum and maximum look-back lengths feed three outputs: high, low and sum.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
    ''' <summary>
    ''' High, low and close in, one series out, no period.
    ''' </summary>
    Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
    ''' <summary>
    ''' One period and one percentage produce separate high and low result arrays.
    ''' </summary>
    Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean

    ''' <summary>
    ''' High and low only, no period.
    ''' </summary>
    Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
    ''' <summary>
    ''' Same as indTradingRange but with the close array added.
    ''' </summary>
    Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
    ''' <summary>
    ''' High, low and close in, weighted result out.
    ''' </summary>
    Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
    ''' <summary>
    ''' Takes Integer peak and valley arrays as input, matching the types produced by indZigZag and
    ''' indZigZagOld, and fills five level arrays.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean
    ''' <summary>
    ''' The period comes before the arrays, and two outputs, slope then regression, are filled.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
    ''' <summary>
    ''' Period first, then high, low, close and volume, then the output.
    ''' </summary>
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
    ''' <summary>
    ''' From here most members take an end record, lEndRec, instead of a record count, so callers
    ''' must pass the kind of value each signature names.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
    ''' <summary>
    ''' End-record based, with the period before the arrays; pairs with indDirectionalIndexPlus,
    ''' which has the same layout.
    ''' </summary>
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
    ''' <summary>
    ''' Same layout as indDirectionalIndexMinus, differing only in name.
    ''' </summary>
    Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
    ''' <summary>
    ''' Two periods, then close, then an oscillator output and a trigger output.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    ''' <summary>
    ''' One period, the four price and volume arrays, then oscillator and trigger outputs.
    ''' </summary>
    Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    ''' <summary>
    ''' End-record based, period first, one output.
    ''' </summary>
    Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean
    ''' <summary>
    ''' Returns a new Single array and takes the period before the input array, unlike indMinArray.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' Uses nNumRec as a count and takes a period plus a look-back length.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean

    ''' <summary>
    ''' Mirror of indMovingMinimum, returning a new array.
    ''' </summary>
    Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' End-record range with a rolling period.
    ''' </summary>
    Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
    ''' <summary>
    ''' End-record range with no period.
    ''' </summary>
    Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
    ''' <summary>
    ''' Input and output are both Single arrays over an end-record range.
    ''' </summary>
    Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
    ''' <summary>
    ''' The only member here whose output is an Integer array, so the caller must supply anInteger
    ''' rather than a Single buffer.
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
    ''' <summary>
    ''' The exponent is a Double passed before the arrays.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
    ''' <summary>
    ''' Rolling period over a generic input series.
    ''' </summary>
    Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
    ''' <summary>
    ''' Two input arrays combined record by record into a third.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
    ''' <summary>
    ''' The order of afData1 and afData2 matters for this member.
    ''' </summary>
    Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
    ''' <summary>
    ''' Two inputs combined record by record into afMultiply.
    ''' </summary>
    Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
    ''' <summary>
    ''' afData1 is the left operand and afData2 the right one.
    ''' </summary>
    Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
    ''' <summary>
    ''' Two inputs in a fixed order, output in afMod.
    ''' </summary>
    Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
    ''' <summary>
    ''' A rolling period and an Integer lType selector come before the data.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
    ''' <summary>
    ''' Single-input form; indATan2 takes two arrays.
    ''' </summary>
    Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
    ''' <summary>
    ''' Two inputs in a fixed order.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
    ''' <summary>
    ''' Element-wise transform over the range.
    ''' </summary>
    Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
    ''' <summary>
    ''' High, low and close, a period and a Single range factor fill three outputs: upper, lower and
    ''' range.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean

    ''' <summary>
    ''' Read-only Integer exposed alongside the calculation members.
    ''' </summary>
    ReadOnly Property CustomerNumber() As Integer
    ''' <summary>
    ''' Same signature as indStdDev; only the name selects between them.
    ''' </summary>
    Function indStdDevSample(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
    ''' <summary>
    ''' The input arrays are ByVal: the implementation can still change their elements, but it
    ''' cannot swap in a new array for the caller.
    ''' </summary>
    Function indCoVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCoVariance() As Single) As Boolean
    ''' <summary>
    ''' Same parameter shape as indCoVariance.
    ''' </summary>
    Function indCorrelation(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    ''' <summary>
    ''' Target series precedes reference series.
    ''' </summary>
    Function indCorrelationNormalized(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afTargetClose() As Single, ByVal afReferenceClose() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    ''' <summary>
    ''' Uses a period count where indZigZagOld used a percentage, and takes its arrays ByVal.
    ''' </summary>
    Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
    ''' <summary>
    ''' Pulls its data from a CNSDPBase provider rather than from caller arrays, and returns nOffSet
    ''' and nNumRec through ByRef so the caller learns where the filled part of afIndicator lies.
    ''' </summary>
    Function indMarketBreadth(ByVal nMarketBreadth As CIndicatorLibBase.enuMarketBreadthIndicator, ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByRef nOffSet As Integer, ByRef nNumRec As Integer) As Boolean
    ''' <summary>
    ''' Takes the price scale ByVal as input and fills per-level counts, plus the value-area low,
    ''' point of control and value-area high both as prices and as indexes into that scale.
    ''' </summary>
    Function indMoneyZoneData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOCount() As Single, ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean
    ''' <summary>
    ''' Uses the same price scale as input and fills per-level volume, plus the price, index and
    ''' size of the largest volume level.
    ''' </summary>
    Function indMoneyZoneVolumeData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOVolume() As Single, ByRef fMaxVolumePrice As Single, ByRef nMVIndex As Integer, ByRef fMaxVolume As Single) As Boolean
    ''' <summary>
    ''' Builds afTPOPriceScale between nStartRec and nEndRec from an increment and unit; its output
    ''' is the scale that indMoneyZoneData and indMoneyZoneVolumeData take as input.
    ''' </summary>
    Function indMoneyZoneScale(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit, ByRef afTPOPriceScale() As Single) As Boolean
    ''' <summary>
    ''' A Sub, not a Function, that takes a COTDPBase provider and writes the start and end records
    ''' through ByRef, giving the range used by the other money-zone members.
    ''' </summary>
    Sub indDetermineMoneyZoneRecordRange(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
End Interface
