' Declares the contract for a library of technical-indicator calculations over price and volume
' series, exposed to COM under the interface ID set by the Guid attribute. COM clients bind to
' that ID and to the member layout, so renaming, reordering or inserting members affects them, and
' every implementing class must supply every member. All but six members take a record range and
' input arrays, write results into ByRef output arrays, and return a Boolean, which the indBeta
' and indBollingerBands documentation describes as success or failure. Ranges come in two forms: a
' start record with a count (lNumRec or nNumRec), or a start record with lEndRec, the latter used
' from indChandeMomentumOscillator onward except for indMACrossOverCount, indMovingMinimum,
' indMovingMaximum and indVolatilityBreakoutRange. INSMeasure.Transform receives an instance of
' this interface to do its calculations.
Imports System.Runtime.InteropServices

''' <summary>
''' An interface for indicator calculations
''' </summary>
<Guid("0D01AD4B-B0DB-4B58-B5A5-C16DC785EB6C")>
Public Interface INSIndicatorLib

    ''' <summary>
    ''' Every array here is ByRef, so an implementation may replace or ReDim the caller's array
    ''' variable instead of only writing its elements; another reference kept to the old array would
    ''' then not see the results. This member has no period parameter, so a caller cannot choose a
    ''' window length for it.
    ''' </summary>
    Function indAccumDist(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afHigh As Single(),
                          ByRef afLow As Single(),
                          ByRef afClose As Single(),
                          ByRef afVolume As Single(),
                          ByRef afAccumDist As Single()) As Boolean

    ''' <summary>
    ''' One lPeriods value drives four outputs, and all four ByRef arrays must be supplied even when
    ''' a caller only wants afADX.
    ''' </summary>
    Function indADX(ByVal lStartRec As Integer,
                    ByVal lNumRec As Integer,
                    ByRef afHigh As Single(),
                    ByRef afLow As Single(),
                    ByRef afClose As Single(),
                    ByVal lPeriods As Integer,
                    ByRef afADX As Single(),
                    ByRef afADXR As Single(),
                    ByRef afPlusDIp As Single(),
                    ByRef afMinusDIp As Single()) As Boolean

    ''' <summary>
    ''' Uses the low and close series only; indBullPower has the same parameter order with the high
    ''' series in place of the low, so switching between them means changing the first price array.
    ''' </summary>
    Function indBearPower(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afLow As Single(),
                          ByRef afClose As Single(),
                          ByVal lPeriods As Integer,
                          ByRef afBearPower As Single()) As Boolean

    ''' <summary>
    ''' The first price array here is the high series, the counterpart of indBearPower's low series.
    ''' </summary>
    Function indBullPower(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afHigh As Single(),
                          ByRef afClose As Single(),
                          ByVal lPeriods As Integer,
                          ByRef afBullPower As Single()) As Boolean

    ''' <summary>
    ''' Has the same inputs and output name as indCCIDalriza, except the period is named lPeriods
    ''' here and nPeriods there; both are Integer, so the same value can be passed to either.
    ''' </summary>
    Function indCCI(ByVal lStartRec As Integer,
                    ByVal lNumRec As Integer,
                    ByRef afHigh As Single(),
                    ByRef afLow As Single(),
                    ByRef afClose As Single(),
                    ByVal lPeriods As Integer,
                    ByRef afCCI As Single()) As Boolean

    Function indCCIDalriza(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afHigh As Single(),
                           ByRef afLow As Single(),
                           ByRef afClose As Single(),
                           ByVal nPeriods As Integer,
                           ByRef afCCI As Single()) As Boolean

    ''' <summary>
    ''' Takes the same four input series as indAccumDist and, like it, has no period argument;
    ''' indChaikinMoneyFlow is the member that accepts lPeriods.
    ''' </summary>
    Function indChaikinOsc(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afHigh As Single(),
                           ByRef afLow As Single(),
                           ByRef afClose As Single(),
                           ByRef afVolume As Single(),
                           ByRef afChaikinOsc As Single()) As Boolean

    ''' <summary>
    ''' The generic afValues input lets any series be smoothed: price, volume or another indicator's
    ''' output. indSimpleMovAvg, indWeightedMovAvg, indStdDev, indStdErrReg and indVariance share
    ''' this exact five-argument shape.
    ''' </summary>
    Function indExpMovAvg(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afValues As Single(),
                         ByVal lPeriods As Integer,
                          ByRef afExpMovAvg As Single()) As Boolean

    ''' <summary>
    ''' Takes two period lengths and one input series; indMACDHistogram adds a third period and
    ''' writes into afMACDValues.
    ''' </summary>
    Function indMACD(ByVal lStartRec As Integer,
                    ByVal lNumRec As Integer,
                    ByRef afHigh As Single(),
                    ByVal lPeriod1 As Integer,
                    ByVal lPeriod2 As Integer,
                    ByRef afMACD As Single()) As Boolean

    ''' <summary>
    ''' A close-only member with one period, a shape shared with indPriceRateOfChange,
    ''' indRelStrengthIndex, indTrix and indTrixMomentum, so callers can swap among them by changing
    ''' only the method name.
    ''' </summary>
    Function indMomentum(ByVal lStartRec As Integer,
                         ByVal lNumRec As Integer,
                         ByRef afClose As Single(),
                         ByVal lPeriods As Integer,
                         ByRef afMomentum As Single()) As Boolean

    ''' <summary>
    ''' Needs high, low, close and volume plus lPeriods, and its output parameter is named
    ''' afAccumDist, like indAccumDist's; callers using named arguments must use that name.
    ''' </summary>
    Function indMoneyFlowIndex(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afHigh As Single(),
                               ByRef afLow As Single(),
                               ByRef afClose As Single(),
                               ByRef afVolume As Single(),
                               ByVal lPeriods As Integer,
                               ByRef afAccumDist As Single()) As Boolean

    ''' <summary>
    ''' Takes close and volume with no period, the same parameter order as indPosVolumeIndexExp and
    ''' the non-Exp indNegVolumeIndex and indPosVolumeIndex, so the choice among the four rests on
    ''' the method name alone.
    ''' </summary>
    Function indNegVolumeIndexExp(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afClose As Single(),
                               ByRef afVolume As Single(),
                               ByRef afNegVolume As Single()) As Boolean

    ''' <summary>
    ''' The positive-volume counterpart of indNegVolumeIndexExp, with an identical parameter order.
    ''' </summary>
    Function indPosVolumeIndexExp(ByVal lStartRec As Integer,
                                  ByVal lNumRec As Integer,
                                  ByRef afClose As Single(),
                                  ByRef afVolume As Single(),
                                  ByRef afPosVolume As Single()) As Boolean


    ''' <summary>
    ''' Takes close and volume only, with no period, so the record range is the only setting a
    ''' caller controls.
    ''' </summary>
    Function indOnBalanceVol(ByVal lStartRec As Integer,
                             ByVal lNumRec As Integer,
                             ByRef afClose As Single(),
                             ByRef afVolume As Single(),
                             ByRef afOBVolume As Single()) As Boolean

    ''' <summary>
    ''' Has the same five-argument close-only shape as indMomentum, with its output named afROC.
    ''' </summary>
    Function indPriceRateOfChange(ByVal lStartRec As Integer,
                                  ByVal lNumRec As Integer,
                                  ByRef afClose As Single(),
                                  ByVal lPeriods As Integer,
                                  ByRef afROC As Single()) As Boolean

    ''' <summary>
    ''' The only member that takes an Integer array, anTBO, ahead of the close series; because that
    ''' parameter is typed Integer(), a Single series cannot be passed there. Each call produces
    ''' both a slope and an intercept.
    ''' </summary>
    Function indLeastSquaresFit(ByVal lStartRec As Integer,
                                ByVal lNumRec As Integer,
                                ByRef anTBO As Integer(),
                                ByRef afClose As Single(),
                                ByVal lPeriods As Integer,
                                ByRef afSlope As Single(),
                                ByRef afIntercept As Single()) As Boolean

    Function indRelStrengthIndex(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afClose As Single(),
                                 ByVal lPeriods As Integer,
                                 ByRef afRSI As Single()) As Boolean

    ''' <summary>
    ''' Takes the generic afValues input, like indExpMovAvg, and writes to afMovAvg.
    ''' </summary>
    Function indSimpleMovAvg(ByVal lStartRec As Integer,
                             ByVal lNumRec As Integer,
                             ByRef afValues As Single(),
                             ByVal lPeriods As Integer,
                             ByRef afMovAvg As Single()) As Boolean

    ''' <summary>
    ''' indStdDev, indStdErrReg and indVariance have identical signatures, so a caller can switch
    ''' between them by name without changing any argument.
    ''' </summary>
    Function indStdDev(ByVal lStartRec As Integer,
                       ByVal lNumRec As Integer,
                       ByRef afValues As Single(),
                       ByVal lPeriods As Integer,
                       ByRef afStdDev As Single()) As Boolean

    Function indStdErrReg(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afValues As Single(),
                          ByVal lPeriods As Integer,
                          ByRef afStdErr As Single()) As Boolean

    ''' <summary>
    ''' Three Integer periods come in the order K, slow K, then D; because all three share a type,
    ''' passing them in another order still compiles, so the positional order must be kept.
    ''' </summary>
    Function indStochastic(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afHigh As Single(),
                           ByRef afLow As Single(),
                           ByRef afClose As Single(),
                           ByVal lPeriodK As Integer,
                           ByVal lPeriodKSlow As Integer,
                           ByVal lPeriodD As Integer,
                           ByRef afKPerc As Single(),
                           ByRef afDPerc As Single()) As Boolean


    ''' <summary>
    ''' indTrix and indTrixMomentum share their signature and differ only in the name of the output
    ''' array.
    ''' </summary>
    Function indTrix(ByVal lStartRec As Integer,
                     ByVal lNumRec As Integer,
                      ByRef afClose As Single(),
                     ByVal lPeriods As Integer,
                     ByRef afTrix As Single()) As Boolean

    Function indTrixMomentum(ByVal lStartRec As Integer,
                             ByVal lNumRec As Integer,
                             ByRef afClose As Single(),
                             ByVal lPeriods As Integer,
                             ByRef afTrixMomentum As Single()) As Boolean

    Function indVariance(ByVal lStartRec As Integer,
                         ByVal lNumRec As Integer,
                         ByRef afValues As Single(),
                         ByVal lPeriods As Integer,
                         ByRef afVariance As Single()) As Boolean


    ''' <summary>
    ''' Takes all five bar series plus lPeriods and an Integer lType; since lType is a plain Integer
    ''' rather than an enumeration, the interface places no limit on the values a caller can pass.
    ''' </summary>
    Function indVolAccumulation(ByVal lStartRec As Integer,
                                ByVal lNumRec As Integer,
                                ByRef afOpen As Single(),
                                ByRef afHigh As Single(),
                                ByRef afLow As Single(),
                                ByRef afClose As Single(),
                                ByRef afVolume As Single(),
                                ByVal lPeriods As Integer,
                                ByVal lType As Integer,
                                ByRef afVolAccumulation As Single()) As Boolean

    ''' <summary>
    ''' A volume-only member with two periods; indPercentageVolumeOscillator takes the same inputs
    ''' in the same order.
    ''' </summary>
    Function indVolOsc(ByVal lStartRec As Integer,
                       ByVal lNumRec As Integer,
                       ByRef afVolume As Single(),
                       ByVal lPeriods1 As Integer,
                       ByVal lPeriods2 As Integer,
                       ByRef afVolOsc As Single()) As Boolean

    Function indWeightedMovAvg(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afValues As Single(),
                               ByVal lPeriods As Integer,
                               ByRef afWeightedMovAvg As Single()) As Boolean

    ''' <summary>
    ''' Uses the same high, low, close and lPeriods layout as indCCI, with the output named afWILLR.
    ''' </summary>
    Function indWillR(ByVal lStartRec As Integer,
                      ByVal lNumRec As Integer,
                      ByRef afHigh As Single(),
                      ByRef afLow As Single(),
                      ByRef afClose As Single(),
                      ByVal lPeriods As Integer,
                      ByRef afWILLR As Single()) As Boolean

    ''' <summary>
    ''' Takes a Single percentage and hands back turning points through two Integer arrays;
    ''' indFibonacciRetracements takes Integer arrays under the same names, anPeaks and anValleys.
    ''' </summary>
    Function indZigZagOld(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afHigh As Single(),
                          ByRef afLow As Single(),
                          ByVal fPercentAdjusted As Single,
                          ByRef anPeaks As Integer(),
                          ByRef anValleys As Integer()) As Boolean

    ''' <summary>
    ''' Returns a Single directly instead of a Boolean status and takes no output array, so it has
    ''' no return flag to signal failure; indMax follows the same pattern.
    ''' </summary>
    Function indMin(ByVal lStartRec As Integer,
                    ByVal lNumRec As Integer,
                    ByRef afValues As Single()) As Single

    Function indMax(ByVal lStartRec As Integer,
                    ByVal lNumRec As Integer,
                    ByRef afValues As Single()) As Single

    ''' <summary>
    ''' Returns a Single array directly from two input series instead of filling a ByRef output, and
    ''' indMaxArray mirrors it.
    ''' </summary>
    Function indMinArray(ByVal lStartRec As Integer,
                         ByVal lNumRec As Integer,
                         ByRef afValues1 As Single(),
                         ByRef afValues2 As Single()) As Single()

    Function indMaxArray(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afValues1 As Single(),
                          ByRef afValues2 As Single()) As Single()

    ''' <summary>
    ''' Takes high, low and volume but no close series, and names its period lNumPeriods, as
    ''' indVolumePriceTrend does.
    ''' </summary>
    Function indEaseOfMovement(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afHigh As Single(),
                              ByRef afLow As Single(),
                              ByRef afVol As Single(),
                              ByVal lNumPeriods As Integer,
                              ByRef afEOM As Single()) As Boolean

    ''' <summary>
    ''' Its parameter names afVol and afVI differ from those of indNegVolumeIndexExp, but the types
    ''' and their order match.
    ''' </summary>
    Function indNegVolumeIndex(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afClose As Single(),
                                 ByRef afVol As Single(),
                                 ByRef afVI As Single()) As Boolean


    Function indPosVolumeIndex(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afClose As Single(),
                                 ByRef afVol As Single(),
                                 ByRef afVI As Single()) As Boolean

    ''' <summary>
    ''' Takes close and volume like indOnBalanceVol, but unlike it also accepts a period,
    ''' lNumPeriods.
    ''' </summary>
    Function indVolumePriceTrend(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afClose As Single(),
                              ByRef afVol As Single(),
                              ByVal lNumPeriods As Integer,
                              ByRef afVPT As Single()) As Boolean


    ''' <summary>
    ''' Needs open, high, low and close plus two separate Integer periods, one named for ATR and one
    ''' for a median. indVolatilityBreakoutRange, the last member, is a distinct call that takes a
    ''' Single range factor and fills three outputs.
    ''' </summary>
    Function indVolatilityBreakout(ByVal lStartRec As Integer,
                                   ByVal lNumRec As Integer,
                                   ByRef afOpen As Single(),
                                   ByRef afHigh As Single(),
                                   ByRef afLow As Single(),
                                   ByRef afClose As Single(),
                                   ByVal lPeriodsATR As Integer,
                                   ByVal lPeriodsMedian As Integer,
                                   ByRef afVolatilityBreak As Single()) As Boolean

    ''' <summary>
    ''' Both swing members take a Single fLimitMove; this accumulation form adds lPeriods, which
    ''' indSwingIndex lacks.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer,
                                       ByVal lNumRec As Integer,
                                       ByRef afOpen As Single(),
                                       ByRef afHigh As Single(),
                                       ByRef afLow As Single(),
                                       ByRef afClose As Single(),
                                       ByVal lPeriods As Integer,
                                       ByVal fLimitMove As Single,
                                       ByRef afAccSwingIndex As Single()) As Boolean

    ''' <summary>
    ''' One input series and one period fill three outputs: up, down and the oscillator, and all
    ''' three arrays must be passed.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer,
                                ByVal lNumRec As Integer,
                                ByRef afValues As Single(),
                                ByVal lPeriod As Integer,
                                ByRef afAroonUp As Single(),
                                ByRef afAroonDown As Single(),
                                ByRef afAroonOsc As Single()) As Boolean

    ''' <summary>
    ''' Takes the open, high, low and close series plus lPeriods and writes a single output.
    ''' </summary>
    Function indBalanceOfPower(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afOpen As Single(),
                               ByRef afHigh As Single(),
                               ByRef afLow As Single(),
                               ByRef afClose As Single(),
                               ByVal lPeriods As Integer,
                               ByRef afBOP As Single()) As Boolean

    ''' <summary>
    ''' Uses only the high and low series, with a single period named lPeriod.
    ''' </summary>
    Function indChaikinVolatility(ByVal lStartRec As Integer,
                                  ByVal lNumRec As Integer,
                                  ByRef afHigh As Single(),
                                  ByRef afLow As Single(),
                                  ByVal lPeriod As Integer,
                                  ByRef afChaikinVolatility As Single()) As Boolean

    ''' <summary>
    ''' A close-only member with a singular lPeriod, the same form used by
    ''' indVerticalHorizontalFilter.
    ''' </summary>
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afClose As Single(),
                                         ByVal lPeriod As Integer,
                                         ByRef afDPO As Single()) As Boolean

    ''' <summary>
    ''' Has no period parameter, so its window is not under the caller's control.
    ''' </summary>
    Function indForceIndex(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afClose As Single(),
                           ByRef afVolume As Single(),
                           ByRef afForceIndex As Single()) As Boolean


    ''' <summary>
    ''' One lPeriods value drives two band outputs, upper then lower. indKeltnerChannelClassic adds
    ''' a separate ATR period and a Single width, and keeps the outputs in the same order.
    ''' </summary>
    Function indKeltnerChannel(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afHigh As Single(),
                              ByRef afLow As Single(),
                              ByRef afClose As Single(),
                              ByVal lPeriods As Integer,
                              ByRef afKeltnerChUp As Single(),
                              ByRef afKeltnerChDown As Single()) As Boolean

    Function indKeltnerChannelClassic(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afHigh As Single(),
                                         ByRef afLow As Single(),
                                         ByRef afClose As Single(),
                                         ByVal lPeriods As Integer,
                                          ByVal lATRPeriods As Integer,
                                          ByVal fWidth As Single,
                                         ByRef afKeltnerChUp As Single(),
                                         ByRef afKeltnerChDown As Single()) As Boolean


    ''' <summary>
    ''' Takes three Integer periods over the generic afValues input, so any series can be passed.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afValues As Single(),
                              ByVal lPeriod1 As Integer,
                              ByVal lPeriod2 As Integer,
                              ByVal lPeriod3 As Integer,
                              ByRef afMACDValues As Single()) As Boolean

    ''' <summary>
    ''' indMedianPrice, indTypicalPrice and indWeightedClose take no period; this one uses high and
    ''' low only, while the other two add the close series.
    ''' </summary>
    Function indMedianPrice(ByVal lStartRec As Integer,
                            ByVal lNumRec As Integer,
                            ByRef afHigh As Single(),
                            ByRef afLow As Single(),
                            ByRef afMedianPrice As Single()) As Boolean

    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer,
                                           ByVal lNumRec As Integer,
                                           ByRef afVolume As Single(),
                                           ByVal lPeriod1 As Integer,
                                           ByVal lPeriod2 As Integer,
                                           ByRef afPercentageVolOsc As Single()) As Boolean

    ''' <summary>
    ''' The periods are named short and then long; passing them reversed still compiles, because
    ''' both are Integer.
    ''' </summary>
    Function indPriceOscillator(ByVal lStartRec As Integer,
                                ByVal lNumRec As Integer,
                                ByRef afClose As Single(),
                                ByVal lPeriodShort As Integer,
                                ByVal lPeriodLong As Integer,
                                ByRef afPriceOscillator As Single()) As Boolean


    ''' <summary>
    ''' Takes a second Integer period, lStdDevPeriods, alongside lPeriods, and callers must keep the
    ''' two in this order.
    ''' </summary>
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer,
                                        ByVal lNumRec As Integer,
                                        ByRef afClose As Single(),
                                        ByVal lPeriods As Integer,
                                        ByVal lStdDevPeriods As Integer,
                                        ByRef afRVI As Single()) As Boolean

    Function indSwingIndex(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afOpen As Single(),
                           ByRef afHigh As Single(),
                           ByRef afLow As Single(),
                           ByRef afClose As Single(),
                           ByVal fLimitMove As Single,
                           ByRef afSwingIndex As Single()) As Boolean

    ''' <summary>
    ''' Takes high, low and close with two Integer periods, and the two must be passed in order.
    ''' </summary>
    Function indTradingChannelIndex(ByVal lStartRec As Integer,
                                    ByVal lNumRec As Integer,
                                    ByRef afHigh As Single(),
                                    ByRef afLow As Single(),
                                    ByRef afClose As Single(),
                                    ByVal lPeriod1 As Integer,
                                    ByVal lPeriod2 As Integer,
                                    ByRef afTCI As Single()) As Boolean

    ''' <summary>
    ''' The major period comes before the minor period, and both are Integer, so the compiler does
    ''' not catch them being swapped.
    ''' </summary>
    Function indTrendIntensityIndex(ByVal lStartRec As Integer,
                                    ByVal lNumRec As Integer,
                                    ByRef afClose As Single(),
                                    ByVal lMajorPeriod As Integer,
                                    ByVal lMinorPeriod As Integer,
                                    ByRef afTII As Single()) As Boolean


    ''' <summary>
    ''' Names its input afPrice, as indZeroLagExponentialMovingAverage and indStandardErrorBands
    ''' also do.
    ''' </summary>
    Function indTriangularMovingAverage(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afPrice As Single(),
                                         ByVal lPeriod As Integer,
                                         ByRef afTMA As Single()) As Boolean

    Function indTypicalPrice(ByVal lStartRec As Integer,
                             ByVal lNumRec As Integer,
                             ByRef afHigh As Single(),
                             ByRef afLow As Single(),
                             ByRef afClose As Single(),
                             ByRef afTypicalPrice As Single()) As Boolean

    ''' <summary>
    ''' Three Integer periods, in the order lPeriod1, lPeriod2, lPeriod3, feed one output array.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer,
                                   ByVal lNumRec As Integer,
                                   ByRef afHigh As Single(),
                                   ByRef afLow As Single(),
                                   ByRef afClose As Single(),
                                   ByVal lPeriod1 As Integer,
                                   ByVal lPeriod2 As Integer,
                                   ByVal lPeriod3 As Integer,
                                   ByRef afUltimateOsc As Single()) As Boolean

    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afClose As Single(),
                                         ByVal lPeriod As Integer,
                                         ByRef afVHF As Single()) As Boolean

    ''' <summary>
    ''' Takes high, low and close with one lPeriod; indWildersVolatility has the identical
    ''' signature.
    ''' </summary>
    Function indVolatilityRatio(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afHigh As Single(),
                                 ByRef afLow As Single(),
                                 ByRef afClose As Single(),
                                 ByVal lPeriod As Integer,
                                 ByRef afVolatilityRatio As Single()) As Boolean

    ''' <summary>
    ''' Takes a volatility period and then a moving-average period, both Integer, ahead of the
    ''' single output.
    ''' </summary>
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer,
                                     ByVal lNumRec As Integer,
                                     ByRef afHigh As Single(),
                                     ByRef afLow As Single(),
                                     ByRef afClose As Single(),
                                     ByVal lVolPeriods As Integer,
                                     ByVal lMAPeriods As Integer,
                                     ByRef afVolatilityPriceRatio As Single()) As Boolean

    Function indWildersVolatility(ByVal lStartRec As Integer,
                                   ByVal lNumRec As Integer,
                                   ByRef afHigh As Single(),
                                   ByRef afLow As Single(),
                                   ByRef afClose As Single(),
                                   ByVal lPeriod As Integer,
                                   ByRef afWVI As Single()) As Boolean

    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer,
                                                ByVal lNumRec As Integer,
                                                ByRef afPrice As Single(),
                                                ByVal lPeriod As Integer,
                                                ByRef afZEMA As Single()) As Boolean


    ''' <summary>
    ''' indHighestHigh and indLowestLow each take one price series and a period, return a status and
    ''' fill an array, whereas indMovingMaximum and indMovingMinimum return their array directly.
    ''' </summary>
    Function indHighestHigh(ByVal lStartRec As Integer,
                            ByVal lNumRec As Integer,
                           ByRef afHigh As Single(),
                            ByVal lPeriods As Integer,
                            ByRef afHighestHigh As Single()) As Boolean

    ''' <summary>
    ''' Uses n-prefixed range parameters and takes no period argument at all.
    ''' </summary>
    Function indHistoricalVolatility(ByVal nStartRec As Integer,
                        ByVal nNumRec As Integer,
                        ByRef afClose As Single(),
                        ByRef afHistoricalVolatility As Single()) As Boolean


    ''' <summary>
    ''' Has the longest signature among the count-based members: lPeriods, a Single fValue paired
    ''' with an enuPriceUnit, an ATR period, and two independent Boolean flags for up gaps and down
    ''' gaps, which a caller may set in any combination.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer,
                           ByVal lNumRec As Integer,
                           ByRef afOpen As Single(),
                           ByRef afHigh As Single(),
                           ByRef afLow As Single(),
                           ByRef afClose As Single(),
                           ByVal lPeriods As Integer,
                           ByVal fValue As Single,
                           ByVal nUnits As enuPriceUnit,
                           ByVal lATRPeriods As Integer,
                           ByVal bCountGapUp As Boolean,
                           ByVal bCountGapDown As Boolean,
                           ByRef afCount As Single()) As Boolean

    Function indLowestLow(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afLow As Single(),
                              ByVal lPeriods As Integer,
                              ByRef afLowestLow As Single()) As Boolean

    ''' <summary>
    ''' The Beta indicator compares price changes of a single target security to price changes of a single
    ''' reference security. If the target symbol rises 1% when the reference symbol rises 1%, then there
    ''' is a good price correlation between the security and the index. A security that rises and falls more
    ''' steeply than the overall market will have a Beta greater than 1.0; a security that has less price change
    ''' than the market will have a Beta less than 1.0.
    ''' </summary>
    ''' <param name="lStartRec">Starting record to calculate</param>
    ''' <param name="lNumRec">Number of records to calculate</param>
    ''' <param name="lPeriods">Time periods to check</param>
    ''' <param name="afTargetClose">Array of target closing prices</param>
    ''' <param name="afReferenceClose">Array of reference closing prices</param>
    ''' <param name="afBeta">Results array (returned to caller)</param>
    ''' <returns>SUCCESS/FAILURE</returns>
    Function indBeta(ByVal lStartRec As Integer,
                       ByVal lNumRec As Integer,
                       ByVal lPeriods As Integer,
                       ByRef afTargetClose As Single(),
                       ByRef afReferenceClose As Single(),
                       ByRef afBeta As Single()) As Boolean

    ''' <summary>
    ''' Add two Bollinger Bands to your price chart: the first (dest1) is the simple moving average as a mid point
    ''' the second (dest2), above the SMA, is the mid point offset above the SMA by a multiplier time the standard
    ''' deviation. The third band (dest3) is the same as the second except lying beneath the SMA. Standard deviation is
    ''' a measure of the tendancy for values in a dataset to vary from an average level. BBands are usually based off of a 20-period
    ''' SMA with an upper and lower offset of 2 * standard deviation for that period.
    ''' </summary>
    ''' <param name="lStartRec">First point to be calculated.</param>
    ''' <param name="lNumRec">Number of points to be calculated.</param>
    ''' <param name="afClose">Price values.</param>
    ''' <param name="lPeriods">Time periods for Simple Moving Average and Standard Deviation.</param>
    ''' <param name="fDeviations">Multiplier for the upper and lower BBands wrt, typically 2.0.</param>
    ''' <param name="afDest1">The mid value (typically an SMA of lPeriods).</param>
    ''' <param name="afDest2">The upper plot of the mid value (typically SMA + StdDev * 2).</param>
    ''' <param name="afDest3">The lower plot of the mid value (typically SMA - StdDev * 2).</param>
    ''' <param name="afDest4">The width beteen the upper and lower BBands.</param>
    ''' <returns>SUCCESS/FAILURE</returns>
    Function indBollingerBands(ByVal lStartRec As Integer,
                                        ByVal lNumRec As Integer,
                                        ByRef afClose As Single(),
                                        ByVal lPeriods As Integer,
                                        ByVal fDeviations As Single,
                                        ByRef afDest1 As Single(),
                                        ByRef afDest2 As Single(),
                                        ByRef afDest3 As Single(),
                                        ByRef afDest4 As Single()) As Boolean


    ''' <summary>
    ''' Uses the same high, low, close and lPeriods layout as indWillR.
    ''' </summary>
    Function indChoppiness(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afHigh As Single(),
                               ByRef afLow As Single(),
                               ByRef afClose As Single(),
                               ByVal lPeriods As Integer,
                               ByRef afChoppiness As Single()) As Boolean

    ''' <summary>
    ''' As in indBeta, lPeriods comes before the arrays and the target series precedes the reference
    ''' series; nUnitType adds an enuUnitType choice that indBeta does not take.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByVal lPeriods As Integer,
                                 ByVal nUnitType As enuUnitType,
                                 ByRef afTargetClose As Single(),
                                 ByRef afReferenceClose As Single(),
                                 ByRef afRelativeStrength As Single()) As Boolean

    ''' <summary>
    ''' A close-only member with no period, so only the record range varies.
    ''' </summary>
    Function indRunningAveragePrice(ByVal lStartRec As Integer,
           ByVal lNumRec As Integer,
           ByRef afClose As Single(),
           ByRef afRunAvgPrice As Single()) As Boolean


    ''' <summary>
    ''' Its three Integer parameters are the regression period, the smoothing period and the offset.
    ''' Its outputs run lower, mid, upper, the reverse of the upper-then-lower order used by the
    ''' Keltner members.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer,
                                        ByVal lNumRec As Integer,
                                        ByRef afPrice As Single(),
                                        ByVal lLRPeriods As Integer,
                                        ByVal lSmoothingPeriods As Integer,
                                        ByVal lOffSet As Integer,
                                        ByRef afLower As Single(),
                                        ByRef afMid As Single(),
                                        ByRef afUpper As Single()) As Boolean

    ''' <summary>
    ''' indLinearRegressionCurve and indLinearRegressionLine have identical signatures and both name
    ''' their output afLinRegCurve, so a named-argument call reads the same for either.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer,
                                      ByVal lNumRec As Integer,
                                      ByRef afData As Single(),
                                      ByVal lPeriods As Integer,
                                      ByRef afLinRegCurve As Single()) As Boolean

    Function indLinearRegressionLine(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afData As Single(),
                                         ByVal lPeriods As Integer,
                                         ByRef afLinRegCurve As Single()) As Boolean

    ''' <summary>
    ''' Adds a moving-average period after the regression period.
    ''' </summary>
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer,
                                      ByVal lNumRec As Integer,
                                      ByRef afData As Single(),
                                      ByVal lPeriods As Integer,
                                      ByVal lMAPeriods As Integer,
                                      ByRef afLinRegMA As Single()) As Boolean

    ''' <summary>
    ''' Takes three Integer periods: the regression period and two moving-average periods, in that
    ''' order.
    ''' </summary>
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer,
                                               ByVal lNumRec As Integer,
                                               ByRef afData As Single(),
                                               ByVal lPeriods As Integer,
                                               ByVal lMAPeriods1 As Integer,
                                               ByVal lMAPeriods2 As Integer,
                                               ByRef afLinRegSlopeHist As Single()) As Boolean


    ''' <summary>
    ''' Mixes the Doubles dMargin and dPriceFactor with Integer lPeriods and a Single fCommission,
    ''' so the margin and price factor are carried at greater precision than the Single price
    ''' arrays.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afHigh As Single(),
                                         ByRef afLow As Single(),
                                         ByRef afClose As Single(),
                                         ByVal dMargin As Double,
                                         ByVal dPriceFactor As Double,
                                         ByVal lPeriods As Integer,
                                         ByVal fCommission As Single,
                                         ByRef afCommSelIndex As Single()) As Boolean


    ''' <summary>
    ''' lOffset follows lPeriods, and the outputs run high then low.
    ''' </summary>
    Function indDonchianChannels(ByVal lStartRec As Integer,
                                         ByVal lNumRec As Integer,
                                         ByRef afHigh As Single(),
                                         ByRef afLow As Single(),
                                         ByVal lPeriods As Integer,
                                         ByVal lOffset As Integer,
                                         ByRef afHighResult As Single(),
                                         ByRef afLowResult As Single()) As Boolean


    ''' <summary>
    ''' lStdDevs is an Integer here, whereas indBollingerBands takes its deviation multiplier as a
    ''' Single.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer,
                                  ByVal lNumRec As Integer,
                                  ByRef afHigh As Single(),
                                  ByRef afLow As Single(),
                                  ByVal lRVIPeriods As Integer,
                                  ByVal lStdDevs As Integer,
                                  ByVal lMovAvgPeriods As Integer,
                                  ByRef afInertia As Single()) As Boolean


    ''' <summary>
    ''' Takes high, low and volume, with no period.
    ''' </summary>
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer,
                                  ByVal lNumRec As Integer,
                                  ByRef afHigh As Single(),
                                  ByRef afLow As Single(),
                                  ByRef afVolume As Single(),
                                  ByRef afMarketFacIndex As Single()) As Boolean


    ''' <summary>
    ''' The moving-average period comes before the mass-index period.
    ''' </summary>
    Function indMassIndex(ByVal lStartRec As Integer,
                        ByVal lNumRec As Integer,
                        ByRef afHigh As Single(),
                        ByRef afLow As Single(),
                        ByVal lMAPeriods As Integer,
                        ByVal lMIPeriods As Integer,
                        ByRef afMassIndex As Single()) As Boolean


    ''' <summary>
    ''' Takes three Integer periods, in the order fast, slow, then efficiency.
    ''' </summary>
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer,
                                      ByVal lNumRec As Integer,
                                      ByRef afPrice As Single(),
                                      ByVal lFastPeriods As Integer,
                                      ByVal lSlowPeriods As Integer,
                                      ByVal lEffPeriods As Integer,
                                      ByRef afMovAvgAdapt As Single()) As Boolean

    ''' <summary>
    ''' The above and below percentages are separate Singles, so the two bands can be set
    ''' independently; indPriceEnvelopes takes a single fPercent instead.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer,
                                          ByVal lNumRec As Integer,
                                          ByRef afHigh As Single(),
                                          ByRef afLow As Single(),
                                          ByVal lMAPeriods As Integer,
                                          ByVal lOffset As Integer,
                                          ByVal fPctAbove As Single,
                                          ByVal fPctBelow As Single,
                                          ByRef afEnvHigh As Single(),
                                          ByRef afEnvLow As Single()) As Boolean

    ''' <summary>
    ''' The count-based counterpart of indSummation, which takes lEndRec and places lPeriods before
    ''' the data.
    ''' </summary>
    Function indMovingSum(ByVal lStartRec As Integer,
               ByVal lNumRec As Integer,
               ByRef afData As Single(),
               ByVal lPeriods As Integer,
               ByRef afMovingSum As Single()) As Boolean

    ''' <summary>
    ''' fSARStep and fSARMax are adjacent Singles, so passing them swapped still compiles.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer,
               ByVal lNumRec As Integer,
               ByRef afHigh As Single(),
               ByRef afLow As Single(),
               ByRef afClose As Single(),
               ByVal fSARStep As Single,
               ByVal fSARMax As Single,
               ByRef afParabolicSAR As Single()) As Boolean

    ''' <summary>
    ''' The look-back is bounded by lLBMin and lLBMax, and each call fills three outputs.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer,
           ByVal lNumRec As Integer,
           ByRef afHigh As Single(),
           ByRef afLow As Single(),
           ByRef afClose As Single(),
           ByVal lLBMin As Integer,
           ByVal lLBMax As Integer,
           ByRef afRWIHigh As Single(),
           ByRef afRWILow As Single(),
           ByRef afRWISum As Single()) As Boolean

    ''' <summary>
    ''' Takes high, low and close with no period argument.
    ''' </summary>
    Function indTrueRange(ByVal lStartRec As Integer,
           ByVal lNumRec As Integer,
           ByRef afHigh As Single(),
           ByRef afLow As Single(),
           ByRef afClose As Single(),
           ByRef afTrueRange As Single()) As Boolean

    ''' <summary>
    ''' Applies one fPercent to both outputs, unlike indMovingAverageEnvelope, which takes separate
    ''' above and below values.
    ''' </summary>
    Function indPriceEnvelopes(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByRef afHigh As Single(),
                               ByRef afLow As Single(),
                               ByVal lPeriods As Integer,
                               ByVal fPercent As Single,
                               ByRef afHighResult As Single(),
                               ByRef afLowResult As Single()) As Boolean

    ''' <summary>
    ''' indTradingRangeToClose takes the same arguments plus a close series between the low and the
    ''' output.
    ''' </summary>
    Function indTradingRange(ByVal lStartRec As Integer,
                             ByVal lNumRec As Integer,
                             ByRef afHigh As Single(),
                             ByRef afLow As Single(),
                             ByRef afTradingRange As Single()) As Boolean

    Function indTradingRangeToClose(ByVal lStartRec As Integer,
                                    ByVal lNumRec As Integer,
                                    ByRef afHigh As Single(),
                                    ByRef afLow As Single(),
                                    ByRef afClose As Single(),
                                    ByRef afTradingRange As Single()) As Boolean

    Function indWeightedClose(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByRef afHigh As Single(),
                              ByRef afLow As Single(),
                              ByRef afClose As Single(),
                              ByRef afWeightedClose As Single()) As Boolean

    ''' <summary>
    ''' The member has eleven parameters: high and low, the Integer anPeaks and anValleys, then five
    ''' Single outputs, all of which must be supplied.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer,
                                      ByVal lNumRec As Integer,
                                      ByRef afHigh As Single(),
                                      ByRef afLow As Single(),
                                      ByRef anPeaks As Integer(),
                                      ByRef anValleys As Integer(),
                                      ByRef afUpperLevel As Single(),
                                      ByRef afLowerLevel As Single(),
                                      ByRef afThreeEights As Single(),
                                      ByRef afFourEights As Single(),
                                      ByRef afFiveEights As Single()) As Boolean

    ''' <summary>
    ''' lPeriods comes before the arrays, and each call fills two outputs.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer,
                                          ByVal lNumRec As Integer,
                                          ByVal lPeriods As Integer,
                                          ByRef afClose As Single(),
                                          ByRef afSLope As Single(),
                                          ByRef afLinRegression As Single()) As Boolean


    ''' <summary>
    ''' lPeriods comes before the four input series, unlike indChaikinOsc, which has no period.
    ''' </summary>
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByVal lPeriods As Integer,
                                 ByRef afHigh As Single(),
                                 ByRef afLow As Single(),
                                 ByRef afClose As Single(),
                                 ByRef afVol As Single(),
                                 ByRef afChaikinMoney As Single()) As Boolean


    ''' <summary>
    ''' From here on, most members take lEndRec instead of a count; passing a count where an end
    ''' record is expected changes the range covered.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer,
                                         ByVal lEndRec As Integer,
                                         ByVal lPeriods As Integer,
                                         ByRef afClose As Single(),
                                         ByRef afChandeMomentumOscillator As Single()) As Boolean

    ''' <summary>
    ''' indDirectionalIndexMinus and indDirectionalIndexPlus have identical signatures, whereas
    ''' indADX fills both directional arrays in a single call.
    ''' </summary>
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer,
                                 ByVal lEndRec As Integer,
                                 ByVal lPeriods As Integer,
                                 ByRef afHigh As Single(),
                                 ByRef afLow As Single(),
                                 ByRef afClose As Single(),
                                 ByRef afMinusDI As Single()) As Boolean

    Function indDirectionalIndexPlus(ByVal lStartRec As Integer,
                                 ByVal lEndRec As Integer,
                                 ByVal lPeriods As Integer,
                                 ByRef afHigh As Single(),
                                 ByRef afLow As Single(),
                                 ByRef afClose As Single(),
                                 ByRef afPlusDI As Single()) As Boolean

    ''' <summary>
    ''' Takes two periods and two outputs, the second named afTrigger, as in indKlingerOscillator.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer,
                                      ByVal lEndRec As Integer,
                                      ByVal lPeriods1 As Integer,
                                      ByVal lPeriods2 As Integer,
                                      ByRef afClose As Single(),
                                      ByRef afForecastOscillator As Single(),
                                      ByRef afTrigger As Single()) As Boolean


    ''' <summary>
    ''' One period, four input series and two outputs, the last being afTrigger.
    ''' </summary>
    Function indKlingerOscillator(ByVal lStartRec As Integer,
                                  ByVal lEndRec As Integer,
                                  ByVal lPeriods As Integer,
                                  ByRef afHigh As Single(),
                                  ByRef afLow As Single(),
                                  ByRef afClose As Single(),
                                  ByRef afVolume As Single(),
                                  ByRef afKlingerOscillator As Single(),
                 ByRef afTrigger As Single()) As Boolean

    ''' <summary>
    ''' Uses the end-record form with lPeriods placed before the close series.
    ''' </summary>
    Function indTimeSeriesForecast(ByVal lStartRec As Integer,
                                      ByVal lEndRec As Integer,
                                      ByVal lPeriods As Integer,
                                      ByRef afClose As Single(),
                                      ByRef afTimeSeriesForecast As Single()) As Boolean

    ''' <summary>
    ''' Count-based, and returns its array directly; lPeriods comes before the input array, the
    ''' reverse of indHighestHigh.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByVal lPeriods As Integer,
                               ByRef afValues As Single()) As Single()

    ''' <summary>
    ''' Uses an n-prefixed count, and lLookBack is separate from the moving-average lPeriod.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer,
                                 ByVal nNumRec As Integer,
                                 ByRef afClose As Single(),
                                 ByVal lPeriod As Integer,
                                 ByVal lLookBack As Integer,
                                 ByRef afMAXOverCountValues As Single()) As Boolean

    Function indMovingMaximum(ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByVal lPeriods As Integer,
                              ByRef afValues As Single()) As Single()

    ''' <summary>
    ''' The end-record counterpart of indMovingSum, with lPeriods placed before the data.
    ''' </summary>
    Function indSummation(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByVal lPeriods As Integer,
                           ByRef afData As Single(),
                           ByRef afSummation As Single()) As Boolean


    ''' <summary>
    ''' Takes no period; only the end-record range bounds it.
    ''' </summary>
    Function indCumulativeSum(ByVal lStartRec As Integer,
                               ByVal lEndRec As Integer,
                               ByRef afData As Single(),
                               ByRef afCumuSum As Single()) As Boolean

    Function indFracPortion(ByVal lStartRec As Integer,
                             ByVal lEndRec As Integer,
                             ByRef afData As Single(),
                             ByRef afFraction As Single()) As Boolean

    ''' <summary>
    ''' The only end-record member whose output is an Integer array, so a Single array cannot
    ''' receive its result.
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer,
                         ByVal lEndRec As Integer,
                         ByRef afData As Single(),
                         ByRef anInteger As Integer()) As Boolean

    ''' <summary>
    ''' indLog and indLog10 share the same unary end-record shape and differ only in name.
    ''' </summary>
    Function indLog(ByVal lStartRec As Integer,
                     ByVal lEndRec As Integer,
                     ByRef afData As Single(),
                     ByRef afLog As Single()) As Boolean

    Function indAbsoluteValue(ByVal lStartRec As Integer,
                               ByVal lEndRec As Integer,
                               ByRef afData As Single(),
                               ByRef afAbsolute As Single()) As Boolean

    Function indExponential(ByVal lStartRec As Integer,
                             ByVal lEndRec As Integer,
                             ByRef afData As Single(),
                             ByRef afExp As Single()) As Boolean

    ''' <summary>
    ''' The exponent is a Double and sits between the range and the arrays.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer,
                              ByVal lEndRec As Integer,
                              ByVal dblPow As Double,
                              ByRef afData As Single(),
                              ByRef afResult As Single()) As Boolean

    Function indRoundTheArray(ByVal lStartRec As Integer,
                               ByVal lEndRec As Integer,
                               ByRef afData As Single(),
                               ByRef afRound As Single()) As Boolean

    ''' <summary>
    ''' Takes lPeriods, unlike the unary members on either side of it.
    ''' </summary>
    Function indMidPoint(ByVal lStartRec As Integer,
                          ByVal lEndRec As Integer,
                          ByVal lPeriods As Integer,
                          ByRef afData As Single(),
                          ByRef afMid As Single()) As Boolean

    Function indNegateTheArray(ByVal lStartRec As Integer,
                                ByVal lEndRec As Integer,
                                ByRef afData As Single(),
                                ByRef afNeg As Single()) As Boolean

    Function indSquareRoot(ByVal lStartRec As Integer,
                            ByVal lEndRec As Integer,
                            ByRef afData As Single(),
                            ByRef afSqRoot As Single()) As Boolean

    Function indSine(ByVal lStartRec As Integer,
                      ByVal lEndRec As Integer,
                      ByRef afData As Single(),
                      ByRef afSine As Single()) As Boolean

    Function indCoSine(ByVal lStartRec As Integer,
                        ByVal lEndRec As Integer,
                        ByRef afData As Single(),
                        ByRef afCoSine As Single()) As Boolean

    Function indTan(ByVal lStartRec As Integer,
                     ByVal lEndRec As Integer,
                     ByRef afData As Single(),
                     ByRef afTan As Single()) As Boolean

    ''' <summary>
    ''' The two-input members take afData1 and then afData2 of the same type, so the compiler cannot
    ''' catch the two arrays being passed in the wrong order.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByRef afData1 As Single(),
                           ByRef afData2 As Single(),
                           ByRef afAddition As Single()) As Boolean


    Function indSubtractArrays(ByVal lStartRec As Integer,
                                ByVal lEndRec As Integer,
                                ByRef afData1 As Single(),
                                ByRef afData2 As Single(),
                                ByRef afSubtract As Single()) As Boolean


    Function indMultiplyArrays(ByVal lStartRec As Integer,
                                ByVal lEndRec As Integer,
                                ByRef afData1 As Single(),
                                ByRef afData2 As Single(),
                                ByRef afMultiply As Single()) As Boolean

    Function indDivideArrays(ByVal lStartRec As Integer,
                              ByVal lEndRec As Integer,
                              ByRef afData1 As Single(),
                              ByRef afData2 As Single(),
                              ByRef afDivide As Single()) As Boolean

    Function indRemainder(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByRef afData1 As Single(),
                           ByRef afData2 As Single(),
                           ByRef afMod As Single()) As Boolean

    ''' <summary>
    ''' lType is a plain Integer, as in indVolAccumulation, so the interface does not restrict its
    ''' values.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer,
                      ByVal lEndRec As Integer,
                      ByVal lPeriods As Integer,
                      ByVal lType As Integer,
                      ByRef afData As Single(),
                      ByRef afMode As Single()) As Boolean

    Function indACoSine(ByVal lStartRec As Integer,
                         ByVal lEndRec As Integer,
                         ByRef afData As Single(),
                         ByRef afACoSine As Single()) As Boolean

    Function indASine(ByVal lStartRec As Integer,
                       ByVal lEndRec As Integer,
                       ByRef afData As Single(),
                       ByRef afASine As Single()) As Boolean

    Function indATan(ByVal lStartRec As Integer,
                      ByVal lEndRec As Integer,
                      ByRef afData As Single(),
                      ByRef afATan As Single()) As Boolean

    ''' <summary>
    ''' The only trigonometric member with two input arrays, again in the order afData1, afData2.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer,
                       ByVal lEndRec As Integer,
                       ByRef afData1 As Single(),
                       ByRef afData2 As Single(),
                       ByRef afATan2 As Single()) As Boolean

    Function indCoSineH(ByVal lStartRec As Integer,
                         ByVal lEndRec As Integer,
                         ByRef afData As Single(),
                         ByRef afCoSineH As Single()) As Boolean

    Function indSineH(ByVal lStartRec As Integer,
                       ByVal lEndRec As Integer,
                       ByRef afData As Single(),
                       ByRef afSineH As Single()) As Boolean

    Function indTanH(ByVal lStartRec As Integer,
                      ByVal lEndRec As Integer,
                      ByRef afData As Single(),
                      ByRef afTanH As Single()) As Boolean

    Function indLog10(ByVal lStartRec As Integer,
                       ByVal lEndRec As Integer,
                       ByRef afData As Single(),
                       ByRef afLogTen As Single()) As Boolean


    ''' <summary>
    ''' Takes a Single fRange and fills three outputs in the order upper, lower, range.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer,
                                            ByVal lNumRec As Integer,
                                            ByRef afHigh As Single(),
                                            ByRef afLow As Single(),
                                            ByRef afClose As Single(),
                                            ByVal lPeriods As Integer,
                                            ByVal fRange As Single,
                                            ByRef afUpper As Single(),
                                            ByRef afLower As Single(),
                                            ByRef afRange As Single()) As Boolean


End Interface
