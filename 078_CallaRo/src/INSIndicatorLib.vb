' Declares, under a fixed COM Guid, a large set of calculations over Single price, volume and data
' series. The interface holds only signatures, so an implementing class supplies every
' calculation. Most members take a start record and then either a record count or an end record.
' They read one or more input arrays and write results through ByRef arrays, returning Boolean. A
' few return a Single or a Single() directly, two are Subs that report a record range through
' ByRef Integers, and the last group reads from a data-provider object instead of raw arrays.
' Option Strict On here makes every parameter and return need an explicit As type.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. This interface has more than a hundred members, and inserting,
''' removing or reordering any of them shifts every later COM slot, so new members belong at the
''' end.
''' </summary>
<GuidAttribute("2D50EDFF-346A-4DD6-80FD-F0F8DB671E2A")>
Public Interface INSIndicatorLib

    ''' <summary>
    ''' Most members take lStartRec and lNumRec, fill a ByRef output array and return Boolean.
    ''' Because the arrays are ByRef, an implementation may replace the caller's array, so read
    ''' outputs after the call.
    ''' </summary>
    Function indAccumDist(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afLow() As Single, _
                            ByRef afClose() As Single, _
                            ByRef afVolume() As Single, _
                            ByRef afAccumDist() As Single) As Boolean

    ''' <summary>
    ''' The four outputs, ADX, ADXR, plus DI and minus DI, are distinguished only by position and
    ''' all share one type.
    ''' </summary>
    Function indADX(ByVal lStartRec As Integer, _
                    ByVal lNumRec As Integer, _
                    ByRef afHigh() As Single, _
                    ByRef afLow() As Single, _
                    ByRef afClose() As Single, _
                    ByVal lPeriods As Integer, _
                    ByRef afADX() As Single, _
                    ByRef afADXR() As Single, _
                    ByRef afPlusDIp() As Single, _
                    ByRef afMinusDIp() As Single) As Boolean

    ''' <summary>
    ''' indBearPower takes afLow and indBullPower takes afHigh in the same position. Both are
    ''' Single(), so passing the wrong series compiles.
    ''' </summary>
    Function indBearPower(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afLow() As Single, _
                            ByRef afClose() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afBearPower() As Single) As Boolean

    ''' <summary>
    ''' Like indBearPower, this takes one price series and afClose, then lPeriods, then a single
    ''' ByRef output. So lPeriods is the only Integer after lNumRec.
    ''' </summary>
    Function indBullPower(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afClose() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afBullPower() As Single) As Boolean

    ''' <summary>
    ''' This has the same shape as indCCIDalriza, so exchanging the calls compiles.
    ''' </summary>
    Function indCCI(ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef afHigh() As Single, _
                        ByRef afLow() As Single, _
                        ByRef afClose() As Single, _
                        ByVal lPeriods As Integer, _
                        ByRef afCCI() As Single) As Boolean

    ''' <summary>
    ''' The period parameter is named nPeriods here but lPeriods in indCCI. A positional call
    ''' compiles against either member, but a named-argument call written as lPeriods:= fails to
    ''' compile against this one.
    ''' </summary>
    Function indCCIDalriza(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afLow() As Single, _
                            ByRef afClose() As Single, _
                            ByVal nPeriods As Integer, _
                            ByRef afCCI() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low, Close and Volume in that order and has no period parameter, so the
    ''' interface gives the caller no way to choose a period for this calculation.
    ''' </summary>
    Function indChaikinOsc(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afLow() As Single, _
                            ByRef afClose() As Single, _
                            ByRef afVolume() As Single, _
                            ByRef afChaikinOsc() As Single) As Boolean

    ''' <summary>
    ''' The input is the generic afValues rather than a named price, so any Single() series can be
    ''' passed. indSimpleMovAvg, indWeightedMovAvg, indStdDev, indStdErrReg and indVariance have the
    ''' same five-parameter shape, so retargeting a call among them by name alone still compiles.
    ''' </summary>
    Function indExpMovAvg(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afValues() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afExpMovAvg() As Single) As Boolean

    ''' <summary>
    ''' The only price input is the array named afHigh.
    ''' </summary>
    Function indMACD(ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef afHigh() As Single, _
                        ByVal lPeriod1 As Integer, _
                        ByVal lPeriod2 As Integer, _
                        ByRef afMACD() As Single) As Boolean

    ''' <summary>
    ''' Has the same shape as indPriceRateOfChange, indRelStrengthIndex, indTrix and
    ''' indTrixMomentum: one close series, a period count and one output. The compiler cannot catch
    ''' a call sent to the wrong one of these.
    ''' </summary>
    Function indMomentum(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afClose() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afMomentum() As Single) As Boolean

    ''' <summary>
    ''' Uses the same High, Low, Close, Volume order as indAccumDist and adds one Integer period
    ''' after them, so a call adapted from indAccumDist needs that extra argument before the output.
    ''' </summary>
    Function indMoneyFlowIndex(ByVal lStartRec As Integer, _
                                ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, _
                                ByRef afLow() As Single, _
                                ByRef afClose() As Single, _
                                ByRef afVolume() As Single, _
                                ByVal lPeriods As Integer, _
                                ByRef afAccumDist() As Single) As Boolean

    ''' <summary>
    ''' This has exactly the same parameter shape as indNegVolumeIndex, so calling the wrong one
    ''' compiles.
    ''' </summary>
    Function indNegVolumeIndexExp(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afVolume() As Single, _
                                    ByRef afNegVolume() As Single) As Boolean

    ''' <summary>
    ''' This has exactly the same parameter shape as indPosVolumeIndex, so calling the wrong one
    ''' compiles.
    ''' </summary>
    Function indPosVolumeIndexExp(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afVolume() As Single, _
                                    ByRef afPosVolume() As Single) As Boolean

    ''' <summary>
    ''' Takes close, volume and one output with no period. This is the same shape as the four
    ''' volume-index members and indForceIndex, so any of them accepts the same argument list.
    ''' </summary>
    Function indOnBalanceVol(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afVolume() As Single, _
                                    ByRef afOBVolume() As Single) As Boolean

    ''' <summary>
    ''' lPeriods is ByVal, so the implementation cannot change the caller's period variable. afClose
    ''' is ByRef and could in principle be replaced.
    ''' </summary>
    Function indPriceRateOfChange(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afROC() As Single) As Boolean

    ''' <summary>
    ''' anTBO is an Integer array input passed before afClose. Slope and intercept come back as two
    ''' outputs.
    ''' </summary>
    Function indLeastSquaresFit(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef anTBO() As Integer, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afSlope() As Single, _
                                    ByRef afIntercept() As Single) As Boolean

    ''' <summary>
    ''' The output is named afRSI. Positionally this member is indistinguishable from indMomentum,
    ''' so only the member name decides which calculation runs.
    ''' </summary>
    Function indRelStrengthIndex(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afRSI() As Single) As Boolean

    ''' <summary>
    ''' The output names differ across the moving-average members (afMovAvg here, afExpMovAvg and
    ''' afWeightedMovAvg elsewhere), so a named-argument call must use each member's own output
    ''' name.
    ''' </summary>
    Function indSimpleMovAvg(ByVal lStartRec As Integer, _
                                ByVal lNumRec As Integer, _
                                ByRef afValues() As Single, _
                                ByVal lPeriods As Integer, _
                                ByRef afMovAvg() As Single) As Boolean

    ''' <summary>
    ''' indStdDevSample, declared later, has identical parameter names and types. The two are
    ''' separate members, each with its own COM slot and each needing its own implementation.
    ''' </summary>
    Function indStdDev(ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef afValues() As Single, _
                        ByVal lPeriods As Integer, _
                        ByRef afStdDev() As Single) As Boolean

    ''' <summary>
    ''' Has the same five-parameter shape as indStdDev and indVariance, with the output named
    ''' afStdErr.
    ''' </summary>
    Function indStdErrReg(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afValues() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afStdErr() As Single) As Boolean

    ''' <summary>
    ''' The three period arguments are consecutive Integers, so passing them in the wrong order
    ''' compiles.
    ''' </summary>
    Function indStochastic(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afLow() As Single, _
                            ByRef afClose() As Single, _
                            ByVal lPeriodK As Integer, _
                            ByVal lPeriodKSlow As Integer, _
                            ByVal lPeriodD As Integer, _
                            ByRef afKPerc() As Single, _
                            ByRef afDPerc() As Single) As Boolean

    ''' <summary>
    ''' Reads afClose and one period count and writes afTrix. indTrixMomentum has the identical
    ''' shape, so the two differ only in the member called.
    ''' </summary>
    Function indTrix(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afClose() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afTrix() As Single) As Boolean

    ''' <summary>
    ''' The output is named afTrixMomentum. Apart from that name, every parameter matches indTrix
    ''' one for one.
    ''' </summary>
    Function indTrixMomentum(ByVal lStartRec As Integer, _
                                ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, _
                                ByVal lPeriods As Integer, _
                                ByRef afTrixMomentum() As Single) As Boolean

    ''' <summary>
    ''' Has the same shape as indStdDev, with the output named afVariance. A named-argument call
    ''' must use that name.
    ''' </summary>
    Function indVariance(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afValues() As Single, _
                            ByVal lPeriods As Integer, _
                            ByRef afVariance() As Single) As Boolean

    ''' <summary>
    ''' lType is a plain Integer after lPeriods, so exchanging the two compiles.
    ''' </summary>
    Function indVolAccumulation(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afOpen() As Single, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afVolume() As Single, _
                                    ByVal lPeriods As Integer, _
                                    ByVal lType As Integer, _
                                    ByRef afVolAccumulation() As Single) As Boolean

    ''' <summary>
    ''' Reads only afVolume. lPeriods1 and lPeriods2 are adjacent Integers, so reversing them
    ''' compiles. indPercentageVolumeOscillator has the same shape, with singular lPeriod1 and
    ''' lPeriod2 names.
    ''' </summary>
    Function indVolOsc(ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef afVolume() As Single, _
                        ByVal lPeriods1 As Integer, _
                        ByVal lPeriods2 As Integer, _
                        ByRef afVolOsc() As Single) As Boolean

    ''' <summary>
    ''' The weighted variant of the moving averages, with the same shape as indSimpleMovAvg and
    ''' indExpMovAvg. The output is named afWeightedMovAvg.
    ''' </summary>
    Function indWeightedMovAvg(ByVal lStartRec As Integer, _
                                ByVal lNumRec As Integer, _
                                ByRef afValues() As Single, _
                                ByVal lPeriods As Integer, _
                                ByRef afWeightedMovAvg() As Single) As Boolean

    ''' <summary>
    ''' Has the same parameter types and order as indCCI and indCCIDalriza: High, Low, Close, one
    ''' period and one output. Only the member name separates them.
    ''' </summary>
    Function indWillR(ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef afHigh() As Single, _
                        ByRef afLow() As Single, _
                        ByRef afClose() As Single, _
                        ByVal lPeriods As Integer, _
                        ByRef afWILLR() As Single) As Boolean

    ''' <summary>
    ''' The peak and valley outputs are Integer arrays, not Single.
    ''' </summary>
    Function indZigZagOld(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, _
                            ByRef afLow() As Single, _
                            ByVal fPercentAdjusted As Single, _
                            ByRef anPeaks() As Integer, _
                            ByRef anValleys() As Integer) As Boolean

    ''' <summary>
    ''' indMin and indMax return a single Single value, not a Boolean with an output array.
    ''' </summary>
    Function indMin(ByVal lStartRec As Integer, _
                    ByVal lNumRec As Integer, _
                    ByRef afValues() As Single) As Single

    ''' <summary>
    ''' Mirrors indMin. The result comes back as the function value, so there is no Boolean and no
    ''' output array. The caller just assigns the returned Single.
    ''' </summary>
    Function indMax(ByVal lStartRec As Integer, _
                    ByVal lNumRec As Integer, _
                    ByRef afValues() As Single) As Single

    ''' <summary>
    ''' The result array is returned directly. afValues1 and afValues2 share a type, so swapping
    ''' them compiles.
    ''' </summary>
    Function indMinArray(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afValues1() As Single, _
                            ByRef afValues2() As Single) As Single()

    ''' <summary>
    ''' Mirrors indMinArray. The returned Single() is the only result, so it must be assigned, for
    ''' example Dim afOut() As Single = lib.indMaxArray(1, 50, afA, afB). A discarded return value
    ''' loses the result.
    ''' </summary>
    Function indMaxArray(ByVal lStartRec As Integer, _
                            ByVal lNumRec As Integer, _
                            ByRef afValues1() As Single, _
                            ByRef afValues2() As Single) As Single()

    ' Additions to the original library

    Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, _
                                ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean

    ''' <summary>
    ''' The output here is named afVI, while indNegVolumeIndexExp names it afNegVolume.
    ''' indPosVolumeIndex also uses afVI, so even named-argument calls cannot tell this member apart
    ''' from it.
    ''' </summary>
    Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean

    ''' <summary>
    ''' Has the same parameters, names included, as indNegVolumeIndex. A call sent to the wrong one
    ''' of the pair compiles and runs the other calculation.
    ''' </summary>
    Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean

    ''' <summary>
    ''' The period follows afClose and afVol and is named lNumPeriods rather than lPeriods. The
    ''' difference matters only to named-argument calls.
    ''' </summary>
    Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, ByRef afVol() As Single, _
                                ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean

    ''' <summary>
    ''' lPeriodsATR comes before lPeriodsMedian, and both are Integer.
    ''' </summary>
    Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, _
                                ByRef afVolatilityBreak() As Single) As Boolean

    ''' <summary>
    ''' Takes all four prices in Open, High, Low, Close order, then lPeriods and then a Single
    ''' fLimitMove. indSwingIndex has no lPeriods, so switching between the two means adding or
    ''' removing that argument.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, ByVal fLimitMove As Single, _
                                    ByRef afAccSwingIndex() As Single) As Boolean

    ''' <summary>
    ''' The three outputs, up, down and oscillator, come back in that order.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afValues() As Single, _
                                ByVal lPeriod As Integer, _
                                ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean

    ''' <summary>
    ''' Takes Open, High, Low and Close in that order, followed by one period count and one output.
    ''' </summary>
    Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean

    ''' <summary>
    ''' Uses only High and Low. The period is named lPeriod, singular, which a named-argument call
    ''' must match.
    ''' </summary>
    Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByVal lPeriod As Integer, _
                                ByRef afChaikinVolatility() As Single) As Boolean

    ''' <summary>
    ''' Takes one close series, a singular lPeriod and one output. The shape is the same as
    ''' indVerticalHorizontalFilter.
    ''' </summary>
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriod As Integer, _
                                        ByRef afDPO() As Single) As Boolean

    ''' <summary>
    ''' Has no period parameter. With close, volume and one output it matches indOnBalanceVol
    ''' exactly, so the two are interchangeable at compile time.
    ''' </summary>
    Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean

    ''' <summary>
    ''' A single lPeriods is the only tuning argument. The upper series comes back in the first
    ''' output and the lower in the second.
    ''' </summary>
    Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriods As Integer, _
                                ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean

    ''' <summary>
    ''' Unlike indKeltnerChannel, this takes a separate lATRPeriods and a Single fWidth.
    ''' </summary>
    Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, _
                                        ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean

    ''' <summary>
    ''' The three period arguments are consecutive Integers, so passing them in the wrong order
    ''' compiles.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afValues() As Single, _
                                ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, _
                                ByRef afMACDValues() As Single) As Boolean

    ''' <summary>
    ''' Takes two inputs and one output with no period. indTradingRange has the identical shape, so
    ''' the two are interchangeable at compile time.
    ''' </summary>
    Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean

    ''' <summary>
    ''' Reads only volume and takes two adjacent Integer periods, in the same shape as indVolOsc, so
    ''' a reversed pair of periods compiles.
    ''' </summary>
    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                            ByRef afVolume() As Single, _
                                            ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, _
                                            ByRef afPercentageVolOsc() As Single) As Boolean

    ''' <summary>
    ''' lPeriodShort precedes lPeriodLong, and both are Integer.
    ''' </summary>
    Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, _
                                ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, _
                                ByRef afPriceOscillator() As Single) As Boolean

    ''' <summary>
    ''' lPeriods and lStdDevPeriods are adjacent Integers after afClose, so reversing them compiles.
    ''' </summary>
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, _
                                        ByRef afRVI() As Single) As Boolean

    ''' <summary>
    ''' Takes the four prices and a Single fLimitMove but no period count, unlike
    ''' indAccumulationSwingIndex, which adds lPeriods before fLimitMove.
    ''' </summary>
    Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afOpen() As Single, ByRef afHigh() As Single, _
                            ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByVal fLimitMove As Single, _
                            ByRef afSwingIndex() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low and Close, then two adjacent Integer periods, lPeriod1 and lPeriod2.
    ''' Reversing them compiles.
    ''' </summary>
    Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                    ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, _
                                    ByRef afTCI() As Single) As Boolean

    ''' <summary>
    ''' lMajorPeriod precedes lMinorPeriod, and both are Integer.
    ''' </summary>
    Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, _
                                    ByRef afTII() As Single) As Boolean

    ''' <summary>
    ''' The input is named afPrice and the period lPeriod. indZeroLagExponentialMovingAverage has
    ''' the identical shape.
    ''' </summary>
    Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afPrice() As Single, ByVal lPeriod As Integer, _
                                        ByRef afTMA() As Single) As Boolean

    ''' <summary>
    ''' Takes three inputs and one output with no period. indTrueRange, indTradingRangeToClose and
    ''' indWeightedClose share this shape, so a call to any of the four compiles against the others.
    ''' </summary>
    Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByRef afTypicalPrice() As Single) As Boolean

    ''' <summary>
    ''' The three period arguments are consecutive Integers, so passing them in the wrong order
    ''' compiles.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                    ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, _
                                    ByRef afUltimateOsc() As Single) As Boolean

    ''' <summary>
    ''' Takes one close series, a singular lPeriod and one output, the same shape as
    ''' indDetrendedPriceOscillator.
    ''' </summary>
    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                            ByRef afClose() As Single, _
                                            ByVal lPeriod As Integer, _
                                            ByRef afVHF() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low, Close, one period and one output. indWildersVolatility and indChoppiness
    ''' have the same types in the same order.
    ''' </summary>
    Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriod As Integer, _
                                ByRef afVolatilityRatio() As Single) As Boolean

    ''' <summary>
    ''' lVolPeriods precedes lMAPeriods, and both are Integer.
    ''' </summary>
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, _
                                        ByRef afVolatilityPriceRatio() As Single) As Boolean

    ''' <summary>
    ''' The output is named afWVI. The signature matches indVolatilityRatio, so the member name
    ''' alone selects the calculation.
    ''' </summary>
    Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriod As Integer, _
                                ByRef afWVI() As Single) As Boolean

    ''' <summary>
    ''' Has the same shape as indTriangularMovingAverage: afPrice, lPeriod and one output.
    ''' </summary>
    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                                ByRef afPrice() As Single, ByVal lPeriod As Integer, _
                                                ByRef afZEMA() As Single) As Boolean

    ''' <summary>
    ''' This has the same shape as indLowestLow, so exchanging the calls compiles.
    ''' </summary>
    Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByVal lPeriods As Integer, _
                            ByRef afHighestHigh() As Single) As Boolean

    ''' <summary>
    ''' The record arguments use the n prefix, and there is no period argument.
    ''' </summary>
    Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afHistoricalVolatility() As Single) As Boolean

    ''' <summary>
    ''' bCountGapUp and bCountGapDown are independent Booleans, so both or neither may be True.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, _
                                    ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, _
                                    ByRef afCount() As Single) As Boolean

    ''' <summary>
    ''' Takes the low series and writes afLowestLow. The types and order match indHighestHigh, whose
    ''' first array is afHigh.
    ''' </summary>
    Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afLow() As Single, ByVal lPeriods As Integer, _
                            ByRef afLowestLow() As Single) As Boolean

    ''' <summary>
    ''' lPeriods comes before the arrays here. afTargetClose and afReferenceClose share a type, so
    ''' swapping them compiles.
    ''' </summary>
    Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, _
                    ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, _
                    ByRef afBeta() As Single) As Boolean

    ''' <summary>
    ''' The four outputs, afDest1 to afDest4, are told apart only by position.
    ''' </summary>
    Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, ByVal fDeviations As Single, _
                                    ByRef afDest1() As Single, ByRef afDest2() As Single, _
                                    ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low and Close, then lPeriods and one output. The shape matches
    ''' indVolatilityRatio.
    ''' </summary>
    Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean

    ''' <summary>
    ''' lPeriods and nUnitType come before the arrays. The target and reference closes share a type,
    ''' so swapping them compiles.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, _
                                    ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, _
                                    ByRef afRelativeStrength() As Single) As Boolean

    ''' <summary>
    ''' Has no period argument, only a start, a count, one input and one output. indCAR,
    ''' indMaxDrawDown and indCalmar share this exact shape.
    ''' </summary>
    Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afRunAvgPrice() As Single) As Boolean

    ''' <summary>
    ''' lLRPeriods, lSmoothingPeriods and lOffSet are consecutive Integers. The three outputs come
    ''' in lower, mid, upper order.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByRef afPrice() As Single, _
                                    ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, _
                                    ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean

    ''' <summary>
    ''' This has the same shape as indLinearRegressionLine, and both name their output
    ''' afLinRegCurve.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                       ByRef afData() As Single, ByVal lPeriods As Integer, _
                                       ByRef afLinRegCurve() As Single) As Boolean

    ''' <summary>
    ''' Uses the same data-then-period layout as indLinearRegressionCurve, so the two differ only in
    ''' the member called.
    ''' </summary>
    Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                         ByRef afData() As Single, ByVal lPeriods As Integer, _
                                         ByRef afLinRegCurve() As Single) As Boolean

    ''' <summary>
    ''' lPeriods and lMAPeriods are adjacent Integers after afData, so reversing them compiles.
    ''' </summary>
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                         ByRef afData() As Single, ByVal lPeriods As Integer, _
                                         ByVal lMAPeriods As Integer, _
                                         ByRef afLinRegMA() As Single) As Boolean

    ''' <summary>
    ''' lPeriods, lMAPeriods1 and lMAPeriods2 are three consecutive Integers after afData. Any order
    ''' compiles, so the order shown is the only guide.
    ''' </summary>
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                                ByRef afData() As Single, ByVal lPeriods As Integer, _
                                                ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, _
                                                ByRef afLinRegSlopeHist() As Single) As Boolean

    ''' <summary>
    ''' dMargin and dPriceFactor are Double while prices and fCommission are Single.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByVal dMargin As Double, ByVal dPriceFactor As Double, _
                                        ByVal lPeriods As Integer, ByVal fCommission As Single, _
                                        ByRef afCommSelIndex() As Single) As Boolean

    ''' <summary>
    ''' The price order here is afClose, afHigh, afLow, unlike the High, Low, Close order elsewhere.
    ''' All three are Single(), so a call copied from another member compiles and swaps their roles.
    ''' </summary>
    Function indDonchianChannelDirection(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                                        ByVal lPeriods As Integer, ByVal lOffset As Integer, _
                                        ByRef afDirection() As Single) As Boolean

    ''' <summary>
    ''' Two outputs come back: afHighResult first, then afLowResult.
    ''' </summary>
    Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByVal lPeriods As Integer, ByVal lOffset As Integer, _
                                ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean

    ''' <summary>
    ''' lStdDevs is an Integer, and it sits between two period Integers of the same type.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                        ByRef afHigh() As Single, ByRef afLow() As Single, _
                        ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, _
                        ByRef afInertia() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low and Volume, with no Close and no period, and writes one output.
    ''' </summary>
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                 ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, _
                                 ByRef afMarketFacIndex() As Single) As Boolean

    ''' <summary>
    ''' lMAPeriods precedes lMIPeriods, and both are Integer.
    ''' </summary>
    Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                        ByRef afHigh() As Single, ByRef afLow() As Single, _
                        ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, _
                        ByRef afMassIndex() As Single) As Boolean

    ''' <summary>
    ''' The fast, slow and efficiency periods are consecutive Integers in that order; a misordered
    ''' call compiles.
    ''' </summary>
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afPrice() As Single, _
                                        ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, _
                                        ByRef afMovAvgAdapt() As Single) As Boolean

    ''' <summary>
    ''' fPctAbove precedes fPctBelow, and both are Single, so a reversed call compiles.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, _
                                        ByVal lMAPeriods As Integer, ByVal lOffset As Integer, _
                                        ByVal fPctAbove As Single, ByVal fPctBelow As Single, _
                                        ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean

    ''' <summary>
    ''' Puts the period after afData and counts records with lNumRec. indSummation puts lPeriods
    ''' before afData and takes lEndRec instead, so a call cannot move between them unchanged.
    ''' </summary>
    Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                      ByRef afData() As Single, _
                                      ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean

    ''' <summary>
    ''' fSARStep precedes fSARMax, and both are Single, so a reversed call compiles.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByVal fSARStep As Single, ByVal fSARMax As Single, _
                            ByRef afParabolicSAR() As Single) As Boolean

    ''' <summary>
    ''' lLBMin and lLBMax are adjacent Integers, and the three outputs are told apart only by
    ''' position.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByVal lLBMin As Integer, ByVal lLBMax As Integer, _
                            ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean

    ''' <summary>
    ''' Takes High, Low and Close and writes one output with no period. The shape matches
    ''' indTypicalPrice.
    ''' </summary>
    Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByRef afTrueRange() As Single) As Boolean

    ''' <summary>
    ''' Takes one period and one Single percentage. indMovingAverageEnvelope instead takes an offset
    ''' and separate percentages above and below. Both return high then low.
    ''' </summary>
    Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByVal lPeriods As Integer, ByVal fPercent As Single, _
                                ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean

    ''' <summary>
    ''' Takes High and Low with no period, the same shape as indMedianPrice.
    ''' </summary>
    Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, _
                            ByRef afTradingRange() As Single) As Boolean

    ''' <summary>
    ''' Adds afClose to indTradingRange's inputs. The output name afTradingRange is the same in both
    ''' members.
    ''' </summary>
    Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                            ByRef afTradingRange() As Single) As Boolean

    ''' <summary>
    ''' Takes three inputs, no period and one output, the same shape as indTypicalPrice.
    ''' </summary>
    Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByRef afWeightedClose() As Single) As Boolean

    ''' <summary>
    ''' anPeaks and anValleys are Integer arrays with the same shape as indZigZagOld's outputs. The
    ''' five output levels are told apart only by position.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, _
                                        ByRef anPeaks() As Integer, ByRef anValleys() As Integer, _
                                        ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, _
                                        ByRef afThreeEights() As Single, ByRef afFourEights() As Single, _
                                        ByRef afFiveEights() As Single) As Boolean

    ''' <summary>
    ''' lPeriods precedes the arrays. The two outputs, afSLope and afLinRegression, are told apart
    ''' only by position.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                      ByVal lPeriods As Integer, _
                                      ByRef afClose() As Single, _
                                      ByRef afSLope() As Single, _
                                      ByRef afLinRegression() As Single) As Boolean

    ''' <summary>
    ''' lPeriods precedes the arrays here, while indMoneyFlowIndex takes it after afVolume.
    ''' </summary>
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afVol() As Single, _
                                    ByRef afChaikinMoney() As Single) As Boolean

    ''' <summary>
    ''' From here on the second Integer is named lEndRec, not lNumRec. Both are Integer, so passing
    ''' a record count where an end record is meant compiles without warning. With lStartRec 100, a
    ''' count of 50 passed as lEndRec would name an end before the start.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afChandeMomentumOscillator() As Single) As Boolean

    ''' <summary>
    ''' indDirectionalIndexMinus and indDirectionalIndexPlus have identical shapes, so exchanging
    ''' the calls compiles.
    ''' </summary>
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByRef afMinusDI() As Single) As Boolean

    ''' <summary>
    ''' Takes lEndRec, then lPeriods, then the price arrays. indADX also returns a plus DI series
    ''' but takes lNumRec and puts its period after the prices.
    ''' </summary>
    Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByRef afPlusDI() As Single) As Boolean

    ''' <summary>
    ''' lPeriods1 and lPeriods2 come before afClose here. The oscillator is the first output and the
    ''' trigger the second, told apart only by position.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afForecastOscillator() As Single, _
                                        ByRef afTrigger() As Single) As Boolean

    ''' <summary>
    ''' lPeriods precedes the arrays, and the oscillator and trigger outputs are told apart only by
    ''' position.
    ''' </summary>
    Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afKlingerOscillator() As Single, _
                                        ByRef afTrigger() As Single) As Boolean

    ''' <summary>
    ''' Has the same shape as indChandeMomentumOscillator: start, end record, period, one close
    ''' series and one output.
    ''' </summary>
    Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afTimeSeriesForecast() As Single) As Boolean

    ''' <summary>
    ''' The result is a new array returned directly rather than a ByRef output, and lPeriods
    ''' precedes the data. indMovingMaximum follows the same pattern.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByVal lPeriods As Integer, _
                                ByRef afValues() As Single) As Single()

    ''' <summary>
    ''' The count is named nNumRec here, and lPeriod and lLookBack follow afClose as two adjacent
    ''' Integers.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, _
                                        ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, _
                                        ByRef afMAXOverCountValues() As Single) As Boolean

    ''' <summary>
    ''' Mirrors indMovingMinimum. The result must be taken from the returned Single(), because no
    ''' ByRef output parameter exists.
    ''' </summary>
    Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afValues() As Single) As Single()

    ''' <summary>
    ''' Every member from here through indLog10 takes lEndRec. indVolatilityBreakoutRange returns to
    ''' lNumRec.
    ''' </summary>
    Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                      ByVal lPeriods As Integer, _
                                      ByRef afData() As Single, ByRef afSummation() As Single) As Boolean

    ''' <summary>
    ''' Outputs are Single, which holds every whole number only up to 16,777,216 (2^24). Larger
    ''' totals are rounded; for example, 16,777,217 is stored as 16,777,216.
    ''' </summary>
    Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                      ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean

    ''' <summary>
    ''' One of the element-wise members that take only lEndRec, one input and one output, with no
    ''' period. Most of the following members, through indLog10, share this shape.
    ''' </summary>
    Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                      ByRef afData() As Single, ByRef afFraction() As Single) As Boolean

    ''' <summary>
    ''' The output is an Integer array, the only one among the element-wise members, so the
    ''' destination must be declared Integer().
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                      ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean

    ''' <summary>
    ''' Has the same shape as indLog10. The member name is the only thing that decides which
    ''' logarithm the implementation is asked for.
    ''' </summary>
    Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                      ByRef afData() As Single, ByRef afLog() As Single) As Boolean

    ''' <summary>
    ''' An element-wise member with no period argument. Its output is named afAbsolute.
    ''' </summary>
    Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean

    ''' <summary>
    ''' An element-wise member with the same shape as indLog. The output is named afExp.
    ''' </summary>
    Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afExp() As Single) As Boolean

    ''' <summary>
    ''' The exponent dblPow is Double while the data is Single, and it precedes the arrays.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, _
                                  ByRef afData() As Single, ByRef afResult() As Single) As Boolean

    ''' <summary>
    ''' An element-wise member whose output is afRound, a Single array. indInteger, by contrast,
    ''' writes an Integer array.
    ''' </summary>
    Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afRound() As Single) As Boolean

    ''' <summary>
    ''' Unlike its element-wise neighbors, this member takes an lPeriods, placed before afData.
    ''' </summary>
    Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean

    ''' <summary>
    ''' An element-wise member with one input and one output named afNeg.
    ''' </summary>
    Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                               ByRef afData() As Single, ByRef afNeg() As Single) As Boolean

    ''' <summary>
    ''' An element-wise member with the output named afSqRoot. The signature places no restriction
    ''' on the sign of the input values.
    ''' </summary>
    Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean

    ''' <summary>
    ''' One of a run of element-wise trigonometric members (indSine, indCoSine, indTan) that share
    ''' the same shape.
    ''' </summary>
    Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afSine() As Single) As Boolean

    ''' <summary>
    ''' Matches indSine parameter for parameter. The output is named afCoSine.
    ''' </summary>
    Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean

    ''' <summary>
    ''' Matches indSine parameter for parameter. The output is named afTan.
    ''' </summary>
    Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afTan() As Single) As Boolean

    ''' <summary>
    ''' In this and the other two-array members, including indRemainder and indATan2, afData1 and
    ''' afData2 share a type. Swapping them compiles, so check which operand goes in which position.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean

    ''' <summary>
    ''' Uses the same two-input, one-output shape as indAddArrays. Because subtraction depends on
    ''' order, which array is subtracted from which follows from position only.
    ''' </summary>
    Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean

    ''' <summary>
    ''' Uses the same two-input, one-output shape as indAddArrays. The output is named afMultiply.
    ''' </summary>
    Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean

    ''' <summary>
    ''' Uses the same two-input, one-output shape as indAddArrays. Which array is the divisor
    ''' follows from position only, because both inputs are Single().
    ''' </summary>
    Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean

    ''' <summary>
    ''' Uses the two-input, one-output shape. Its output is named afMod, and which array is the left
    ''' operand follows from position only.
    ''' </summary>
    Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean

    ''' <summary>
    ''' lPeriods and lType are adjacent Integers, so exchanging them compiles.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, _
                                  ByRef afData() As Single, ByRef afMode() As Single) As Boolean

    ''' <summary>
    ''' One of the element-wise inverse trigonometric members. It has the same shape as indASine and
    ''' indATan.
    ''' </summary>
    Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean

    ''' <summary>
    ''' Matches indACoSine parameter for parameter. The output is named afASine.
    ''' </summary>
    Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afASine() As Single) As Boolean

    ''' <summary>
    ''' Takes a single input. indATan2 below takes two arrays instead.
    ''' </summary>
    Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afATan() As Single) As Boolean

    ''' <summary>
    ''' Takes two input arrays of the same type, so which one is passed first is the caller's
    ''' responsibility.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean

    ''' <summary>
    ''' One of the hyperbolic members (indCoSineH, indSineH, indTanH), all with the element-wise
    ''' shape.
    ''' </summary>
    Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean

    ''' <summary>
    ''' Matches indCoSineH parameter for parameter. The output is named afSineH.
    ''' </summary>
    Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afSineH() As Single) As Boolean

    ''' <summary>
    ''' Matches indCoSineH parameter for parameter. The output is named afTanH.
    ''' </summary>
    Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afTanH() As Single) As Boolean

    ''' <summary>
    ''' The last member taking lEndRec. It has the same shape as indLog, with the output named
    ''' afLogTen.
    ''' </summary>
    Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                  ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean

    ''' <summary>
    ''' lNumRec is used again here. The three outputs, upper, lower and range, are told apart only
    ''' by position.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByVal lPeriods As Integer, ByVal fRange As Single, _
                                ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean

    ''' <summary>
    ''' The only property in the interface, and read-only. An implementing class supplies a Get and
    ''' no Set, and callers read it with no arguments.
    ''' </summary>
    ReadOnly Property CustomerNumber() As Integer
    ''' <summary>
    ''' Has the same names, types and order as indStdDev. It is a separate member and needs its own
    ''' implementation.
    ''' </summary>
    Function indStdDevSample(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
    ''' <summary>
    ''' afData1 and afData2 are ByVal. An array passed ByVal shares its elements with the caller,
    ''' but the callee cannot replace the caller's array. nPeriods comes after both arrays.
    ''' </summary>
    Function indCoVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCoVariance() As Single) As Boolean
    ''' <summary>
    ''' Has the same shape as indCoVariance, with ByVal inputs and nPeriods after them. The output
    ''' is named afCorrelation.
    ''' </summary>
    Function indCorrelation(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    ''' <summary>
    ''' Has the same types and order as indCorrelation, with the inputs named afTargetClose and
    ''' afReferenceClose. Reversing those two compiles.
    ''' </summary>
    Function indCorrelationNormalized(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afTargetClose() As Single, ByVal afReferenceClose() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    ''' <summary>
    ''' Takes an Integer nPeriods where indZigZagOld takes a Single fPercentAdjusted. Its price
    ''' inputs are ByVal, while the peak and valley outputs are Integer arrays as in the old member.
    ''' </summary>
    Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
    ''' <summary>
    ''' Takes a CNSDPBase object instead of price arrays and has no start or record arguments, so
    ''' the record range is not chosen by the caller here.
    ''' </summary>
    Function indR2VRatio(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer, ByRef afR2V() As Single) As Boolean
    ''' <summary>
    ''' Besides filling afIndicator, this writes nOffSet and nNumRec through ByRef Integers, so
    ''' their values after the call describe the output. The two selector arguments are types nested
    ''' in CIndicatorLibBase.
    ''' </summary>
    Function indMarketBreadth(ByVal nMarketBreadth As CIndicatorLibBase.enuMarketBreadthIndicator, ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByRef nOffSet As Integer, ByRef nNumRec As Integer) As Boolean
    ''' <summary>
    ''' Returns three prices and their three indices through ByRef scalars, in addition to
    ''' afTPOCount. afTPOPriceScale is a ByVal input, so the caller's scale array cannot be
    ''' replaced.
    ''' </summary>
    Function indMoneyZoneData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOCount() As Single, ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean
    ''' <summary>
    ''' Shares the oDP, nStartRec, nEndRec and ByVal afTPOPriceScale inputs with indMoneyZoneData.
    ''' It reports a price, an index and a volume through ByRef scalars.
    ''' </summary>
    Function indMoneyZoneVolumeData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOVolume() As Single, ByRef fMaxVolumePrice As Single, ByRef nMVIndex As Integer, ByRef fMaxVolume As Single) As Boolean
    ''' <summary>
    ''' Writes afTPOPriceScale ByRef. That is the same name and type that indMoneyZoneData and
    ''' indMoneyZoneVolumeData take ByVal as input.
    ''' </summary>
    Function indMoneyZoneScale(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit, ByRef afTPOPriceScale() As Single) As Boolean
    ''' <summary>
    ''' A Sub taking a COTDPBase rather than a CNSDPBase. nStartRec and nEndRec are ByRef and are
    ''' its only way to hand back the range.
    ''' </summary>
    Sub indDetermineMoneyZoneRecordRange(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
    ''' <summary>
    ''' Adds an nBoundary argument of type enuMoneyZoneBoundaries before the two ByRef range
    ''' outputs. Otherwise the shape is that of indDetermineMoneyZoneRecordRange.
    ''' </summary>
    Sub indDetermineMoneyZoneRecordRange2(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
    ''' <summary>
    ''' Almost every argument is ByRef, including the scalars nPivotType, fNewPivot, nNewPivotBar
    ''' and bSignalOK. Only PivotCount and nStart are ByVal.
    ''' </summary>
    Function indInitializeWTPivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean
    ''' <summary>
    ''' Takes one bar's High, Low and Close as ByVal scalars plus nRec. The pivot-state arguments
    ''' have the same names and types as in indInitializeWTPivots, so the same variables can be
    ''' passed to both.
    ''' </summary>
    Function indWTPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean
    ''' <summary>
    ''' Has the same parameters as indWTPivots in the same order, except that the trailing afATR
    ''' array is absent.
    ''' </summary>
    Function indPercentPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean) As Boolean
    ''' <summary>
    ''' Everything except afTSI is ByVal, including afData. Four Integers (nPeriodicity, nSegments,
    ''' nMethod, nAutomaticBars) and two Single scale limits must be given in the order shown.
    ''' </summary>
    Function indTSA(ByVal oDP As CNSDPBase, ByVal afData() As Single, ByVal nPeriodicity As Integer, ByVal nSegments As Integer, ByVal nMethod As Integer, ByVal bAutomaticScaling As Boolean, ByVal nAutomaticBars As Integer, ByVal fMinimumScale As Single, ByVal fMaximumScale As Single, ByVal nSegmentsBack As Integer, ByRef afTSI() As Single) As Boolean
    ''' <summary>
    ''' nPeriods comes first, then Close, High, Low, an order that differs from the High, Low, Close
    ''' used elsewhere. The syntax afIndicator As Single() declares the same type as afIndicator()
    ''' As Single.
    ''' </summary>
    Function indGuppyCBL(ByVal nPeriods As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nNumRec As Integer, ByRef afIndicator As Single(), ByRef anPivotRec As Integer(), ByRef anPivotDir As Integer()) As Boolean
    ''' <summary>
    ''' Has the same shape as indRunningAveragePrice: a range, one data array and one output, with
    ''' no period.
    ''' </summary>
    Function indCAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCAR() As Single) As Boolean
    ''' <summary>
    ''' Matches indCAR parameter for parameter. The output is named afMaxDrawDown.
    ''' </summary>
    Function indMaxDrawDown(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afMaxDrawDown() As Single) As Boolean
    ''' <summary>
    ''' Matches indCAR parameter for parameter. The output is named afCalmar.
    ''' </summary>
    Function indCalmar(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCalmar() As Single) As Boolean
    ''' <summary>
    ''' afData comes before afVolume, and nPeriods follows both arrays. This is a different order
    ''' from indChaikinMoneyFlow, which puts its period before the arrays.
    ''' </summary>
    Function indCalculateMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean
    ''' <summary>
    ''' The only member that takes a String, sScanName. It sits between the record range and
    ''' nPeriods, and it also takes a CNSDPBase first.
    ''' </summary>
    Function indScanCount(ByVal oDP As CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal sScanName As String, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean

End Interface
