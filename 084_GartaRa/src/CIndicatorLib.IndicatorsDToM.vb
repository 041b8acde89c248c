Imports System.Math

Imports CallaRo

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

    'IND_CATEGORY:		Oscillators
    'IND_NAME:			Detrended Price Oscillator
    'IND_DESCRIPTION:	
    Public Overrides Function indDetrendedPriceOscillator( _
            ByVal lStartRec As Integer, _
            ByVal lNumRec As Integer, _
            ByRef afClose() As Single, _
            ByVal lPeriods As Integer, _
            ByRef afDPO() As Single) As Boolean

        Dim afMA() As Single
        Dim lCtr, lTmp As Integer
        Dim fRet As Boolean

        indDetrendedPriceOscillator = False

        If lNumRec <= 0 Then
            Exit Function
        End If

        ' The period may not exceed the last record index, so at least one full window fits in the
        ' data.
        If lPeriods <= 0 Or lPeriods > lStartRec + lNumRec - 1 Then
            Exit Function
        End If
        If lStartRec + lNumRec - 1 < 0 Then
            Exit Function
        End If
        If lStartRec + lNumRec - 1 > UBound(afClose) Then
            Exit Function
        End If

        ' Arrays are indexed by absolute record number up to the last record, not from lStartRec.
        ReDim afMA(lStartRec + lNumRec - 1)
        ReDim afDPO(lStartRec + lNumRec - 1)

        ' The displacement is half the period plus one, rounded down. With lPeriods = 20 it is 11,
        ' so each close is compared with the average ending 11 records earlier.
        lTmp = Int(lPeriods / 2) + 1

        ' Calculate Moving Average
        fRet = indSimpleMovAvg(lStartRec, lNumRec, afClose, lPeriods, afMA)
        If fRet = True Then
            ' Now calculate Detrended Price Oscillator
            For lCtr = lStartRec To lStartRec + lNumRec - 1
                ' A record gets a value only if the average it reads, lTmp records back, covers a
                ' full window. With lPeriods = 20 the first value is at record 30, which reads the
                ' average ending at record 19; earlier records get zero.
                If lCtr >= (lPeriods + lTmp - 1) Then
                    afDPO(lCtr) = afClose(lCtr) - afMA(lCtr - lTmp)
                Else
                    afDPO(lCtr) = 0
                End If
            Next

            indDetrendedPriceOscillator = True
        End If

        Exit Function

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Donchian Channel Direction
    'IND_DESCRIPTION:	
    'IND_REFERENCES:	
    'IND_FUNCDEPS:		- indDonchianChannels
    Public Overrides Function indDonchianChannelDirection(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, _
            ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afDirection() As Single) As Boolean

        Dim nIndex As Integer
        Dim fRetStatus As Boolean
        Dim fDirection As Single
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single

        indDonchianChannelDirection = False

        ' Validate inputs
        If nNumRec <= 0 Then
            Exit Function
        ElseIf nPeriods < 1 Then
            Exit Function
        ElseIf nOffset < 0 Then
            Exit Function
        End If

        ' This output is indexed from 0 to nNumRec - 1, not by absolute record number.
        ReDim afDirection(0 To nNumRec - 1)

        fRetStatus = indDonchianChannels(nStartRec, nNumRec, afHigh, afLow, nPeriods, nOffset, afUpperBand, afLowerBand)

        If Not fRetStatus Then
            Exit Function
        End If

        For nIndex = nStartRec To nStartRec + nNumRec - 1

            ' When the high touches the upper band, this record set a new highest high. When
            ' neither band is touched, fDirection keeps its value from the previous record, so a
            ' direction persists between touches.
            If afHigh(nIndex) = afUpperBand(nIndex) Then
                fDirection = 1
            ElseIf afLow(nIndex) = afLowerBand(nIndex) Then
                fDirection = -1
            End If

            ' A direction is cancelled to 0 when the close crosses back past the channel midpoint
            ' against it.
            If fDirection = 1 And afClose(nIndex) < (afLowerBand(nIndex) + afUpperBand(nIndex)) / 2 Then
                fDirection = 0
            ElseIf fDirection = -1 And afClose(nIndex) > (afLowerBand(nIndex) + afUpperBand(nIndex)) / 2 Then
                fDirection = 0
            End If

            afDirection(nIndex - nStartRec) = fDirection
        Next

        indDonchianChannelDirection = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Donchian Channels
    'IND_DESCRIPTION:	
    Public Overrides Function indDonchianChannels(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, _
            ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean

        Dim nIndex, nActualStartRecord As Integer
        Dim fRetStatus As Boolean

        indDonchianChannels = False

        ' Validate inputs
        If nNumRec <= 0 Then
            Exit Function
        ElseIf nPeriods < 1 Then
            Exit Function
        ElseIf nOffset < 0 Then
            Exit Function
        End If

        ' Both bands come from the same start, count and period, so they stay aligned record for
        ' record.
        fRetStatus = indHighestHigh(nStartRec, nNumRec, afHigh, nPeriods, afHighResult)
        If Not fRetStatus Then
            Exit Function
        End If

        fRetStatus = indLowestLow(nStartRec, nNumRec, afLow, nPeriods, afLowResult)
        If Not fRetStatus Then
            Exit Function
        End If

        If nOffset > 0 Then
            ' Shift average right (down) by offset amount
            For nIndex = nStartRec + nNumRec - 1 To nStartRec + nOffset Step -1
                afHighResult(nIndex) = afHighResult(nIndex - nOffset)
                afLowResult(nIndex) = afLowResult(nIndex - nOffset)
            Next nIndex

            ' Set elements of average array that have no value to FLT_FLOOR
            nActualStartRecord = Min(nStartRec + nOffset - 1, nStartRec + nNumRec - 1)
            For nIndex = nStartRec To nActualStartRecord
                afHighResult(nIndex) = FLT_FLOOR
                afLowResult(nIndex) = FLT_FLOOR
            Next
        End If

        indDonchianChannels = True


        Exit Function

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Fibonacci Retracements
    'IND_DESCRIPTION:	"Fibonacci ratios were the first professional technical analysis ever used (technically speaking)."
    'IND_REFERENCES:	"Schwager | P354 | Technical Analaysis of the Futures Markets | Schwager on Futures | Second Edition"
    'IND_FUNCDEPS:		GetLevels
    Public Overrides Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, _
            ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperlevel() As Single, _
            ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean

        Dim lCount As Integer
        Dim fSpread As Single

        indFibonacciRetracements = False

        If lNumRec <= 0 Then
            Exit Function
        End If
        If lStartRec + lNumRec - 1 < 0 Then
            Exit Function
        End If


        ReDim afUpperlevel(0 To lStartRec + lNumRec - 1)
        ReDim afLowerLevel(0 To lStartRec + lNumRec - 1)
        ReDim afThreeEights(0 To lStartRec + lNumRec - 1)
        ReDim afFourEights(0 To lStartRec + lNumRec - 1)
        ReDim afFiveEights(0 To lStartRec + lNumRec - 1)

        If Not (GetLevels(afHigh, afLow, anPeaks, anValleys, afUpperlevel, afLowerLevel)) Then Exit Function

        For lCount = lStartRec To lStartRec + lNumRec - 1
            fSpread = afUpperlevel(lCount) - afLowerLevel(lCount)
            ' The levels sit at 3/8, 4/8 and 5/8 of the span above the lower level. A lower level
            ' of 100 and an upper of 180 give 130, 140 and 150.
            afThreeEights(lCount) = afLowerLevel(lCount) + 0.375 * fSpread
            afFourEights(lCount) = afLowerLevel(lCount) + 0.5 * fSpread
            afFiveEights(lCount) = afLowerLevel(lCount) + 0.625 * fSpread
        Next lCount

        indFibonacciRetracements = True

    End Function

    'IND_CATEGORY:		Institutional Indicators
    'IND_NAME:			Force Index
    'IND_DESCRIPTION:	
    Public Overrides Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, _
            ByRef afForceIndex() As Single) As Boolean

        Dim lCtr, lStart As Integer

        indForceIndex = False

        If lNumRec <= 0 Then
            Exit Function
        End If
        If lStartRec + lNumRec - 1 < 0 Then
            Exit Function
        End If
        If lStartRec + lNumRec - 1 > UBound(afClose) Or _
            lStartRec + lNumRec - 1 > UBound(afVolume) Then
            Exit Function
        End If

        ReDim afForceIndex(0 To lStartRec + lNumRec - 1)


        ' The difference reads the previous close, so record 0 is never computed and keeps its
        ' zero from the ReDim.
        If lStartRec < 1 Then
            lStart = 1
        Else
            lStart = lStartRec
        End If
        For lCtr = lStart To lStartRec + lNumRec - 1
            'Bad data exit routine
            If afClose(lCtr) = FLT_FLOOR Then
                afForceIndex(lCtr) = 0
            Else
                ' The close change is weighted by volume. A rise from 10 to 10.5 on 1000 shares
                ' gives 500.
                afForceIndex(lCtr) = (afClose(lCtr) - afClose(lCtr - 1)) * afVolume(lCtr)

            End If
        Next

        indForceIndex = True
        Exit Function

    End Function

    'IND_CATEGORY:		Price and Volume
    'IND_NAME:			Highest High
    'IND_DESCRIPTION:	Indicator function indHighestHigh, which sets each element of an output array to the highest value of an input array over a specified period.

    Public Overrides Function indHighestHigh(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByVal nPeriods As Integer, _
            ByRef afHighestHigh() As Single) As Boolean

        Dim nIndex1, nIndex2, nActualPeriods As Integer
        Dim fMax As Single

        indHighestHigh = False

        ' The window is capped at the record count for the opening pass only; the sliding pass
        ' below still uses nPeriods.
        nActualPeriods = Min(nPeriods, nNumRec)

        If (nNumRec <= 0) Or (nPeriods < 1) Or (nStartRec < 0) Then Exit Function

        ' Preserve keeps any results the caller already holds for records before nStartRec.
        ReDim Preserve afHighestHigh(0 To nStartRec + nNumRec - 1)

        fMax = afHigh(nStartRec)

        ' Calculate HH for available records prior to first HH period
        For nIndex1 = nStartRec To nStartRec + nActualPeriods - 1
            If afHigh(nIndex1) > fMax Then
                fMax = afHigh(nIndex1)
            End If
            afHighestHigh(nIndex1) = fMax
        Next nIndex1

        ' Calculate remaining HHs
        For nIndex1 = nStartRec + nPeriods To nStartRec + nNumRec - 1

            ' Rescan the window only when the value leaving it was the current maximum. Otherwise
            ' the running maximum is still inside the window, and each step costs one comparison
            ' instead of a full pass.
            If afHigh(nIndex1 - nPeriods) = fMax Then
                ' The rescan covers the records still in the window, excluding the new one; the
                ' check just below then compares the new record with that result.
                fMax = afHigh(nIndex1 - nPeriods + 1)
                For nIndex2 = nIndex1 - nPeriods + 2 To nIndex1 - 1
                    If afHigh(nIndex2) > fMax Then
                        fMax = afHigh(nIndex2)
                    End If
                Next nIndex2
            End If

            If afHigh(nIndex1) > fMax Then
                fMax = afHigh(nIndex1)
            End If
            afHighestHigh(nIndex1) = fMax

        Next nIndex1

        indHighestHigh = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Historical Volatility
    'IND_DESCRIPTION:	A measure of the volatility of the asset.  The usual measure of volatility is the standard deviation
    '					of the returns, but this is problematic for technical analysts.
    'IND_REFERENCES:	"Schwager | P386-387 | Technical Analaysis of the Futures Markets | Schwager on Futures | Second Edition"
    'IND_FUNCDEPS:		- indPriceRateOfChange
    '					- indStdDev
    Public Overrides Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean

        Dim fConvert As Single
        Dim nIndex, nTmp1 As Integer
        Dim afTmp() As Single

        indHistoricalVolatility = False
        If nEndRec < nStartRec Then
            Exit Function
        End If

        ReDim afHistoricalVolatility(0 To nEndRec)
        ReDim afTmp(0 To nEndRec)

        ' Calculate price rate of change
        If Not indPriceRateOfChange(0, nEndRec + 1, afClose, 1, afTmp) Then Exit Function

        For nIndex = 0 To nEndRec
            ' Turn percent returns into fractions before taking the deviation.
            afTmp(nIndex) = afTmp(nIndex) / 100
        Next nIndex

        ' Calculate the std dev of afTmp
        nTmp1 = Max(nStartRec - 10, 0)
        If Not indStdDev(nTmp1, nEndRec - nTmp1 + 1, afTmp, 10, afHistoricalVolatility) Then Exit Function


        ' Square root of number of trading days in a year--our standard of whether a particular annualized value
        'is high or low for a stock. 
        fConvert = Sqrt(260)

        ' Only records in the requested range are scaled; earlier deviation values stay daily.
        For nIndex = nStartRec To nEndRec
            afHistoricalVolatility(nIndex) = afHistoricalVolatility(nIndex) * fConvert
        Next nIndex

        indHistoricalVolatility = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Gap Counter
    'IND_DESCRIPTION:	The indicator 'counts' gaps in a given range.
    'IND_FUNCDEPS:		indWildersVolatility
    Public Overrides Function indGapCounter(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
        ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
        ByVal nPeriod As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriod As Integer, _
        ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean

        Dim fThreshold As Single
        Dim afGap() As Boolean
        Dim nIndex As Integer
        Dim nCount, nTmp1, nTmp2 As Integer
        Dim afTmp() As Single

        indGapCounter = False

        If nNumRec <= 0 Then Exit Function
        If nStartRec < 0 Then Exit Function
        If fValue < 0 Then Exit Function
        ' Only the three price units handled below are accepted.
        If enuUnits < 1 Or enuUnits > 3 Then Exit Function
        If nPeriod < 1 Or nATRPeriod < 1 Then Exit Function

        ReDim Preserve afCount(0 To nStartRec + nNumRec - 1)
        ReDim afGap(0 To nStartRec + nNumRec - 1)

        ' Temporary array used when calculating threshold
        ReDim afTmp(0 To nStartRec + nNumRec - 1)

        ' Set temporary start record
        nTmp1 = nStartRec - nPeriod
        ' Every gap test reads the previous record, so counting never starts below record 1.
        If nTmp1 <= 1 Then nTmp1 = 1

        Select Case enuUnits
            Case enuPriceUnit.PRICEVAL_PCNT_ATR

                ' Get ATR
                If Not (indWildersVolatility(nStartRec, nNumRec, afHigh, afLow, afClose, nATRPeriod, afTmp)) Then
                    Exit Function
                End If

                ' If needed, set flags that indicate whether a gap exists in each position
                For nIndex = nTmp1 To nStartRec + nNumRec - 1

                    ' Use the previous record's ATR only when it is positive and finite. This
                    ' excludes the FLT_FLOOR no-value marker and zero; otherwise the threshold
                    ' falls back to fValue hundredths of a price unit.
                    If (afTmp(nIndex - 1) > -1.0E+38) And (afTmp(nIndex - 1) < 1.0E+38) And (afTmp(nIndex - 1) > 0) Then
                        fThreshold = fValue * afTmp(nIndex - 1)
                    Else
                        fThreshold = fValue * 0.01F
                    End If

                    ' A gap up needs the open above the prior high plus the threshold, and the
                    ' close also above the prior high. A gap down mirrors this against the prior
                    ' low; a disabled direction never matches.
                    afGap(nIndex) = (((bCountGapUp AndAlso (afOpen(nIndex) > (afHigh(nIndex - 1) + fThreshold))) And afClose(nIndex) > afHigh(nIndex - 1)) OrElse ((bCountGapDown AndAlso (afOpen(nIndex) < (afLow(nIndex - 1) - fThreshold))) And afClose(nIndex) < afLow(nIndex - 1)))

                Next nIndex

            Case enuPriceUnit.PRICEVAL_PCNT

                fThreshold = fValue / 100

                ' If needed, set flags that indicate whether a gap exists in each position
                For nIndex = nTmp1 To nStartRec + nNumRec - 1

                    ' Here the threshold is a fraction of the prior bar. With fValue = 2 and a
                    ' prior high of 50, the open must exceed 51 and the close must stay above 50.
                    afGap(nIndex) = (((bCountGapUp AndAlso (afOpen(nIndex) - afHigh(nIndex - 1) > (afHigh(nIndex - 1) * fThreshold))) And _
                        afClose(nIndex) > afHigh(nIndex - 1)) OrElse ((bCountGapDown AndAlso (afLow(nIndex - 1) - afOpen(nIndex) > (afLow(nIndex - 1) * fThreshold))) And _
                        afClose(nIndex) < afLow(nIndex - 1)))

                Next nIndex

            Case enuPriceUnit.PRICEVAL_UNITS

                fThreshold = fValue

                ' If needed, set flags that indicate whether a gap exists in each position
                For nIndex = nTmp1 To nStartRec + nNumRec - 1
                    afGap(nIndex) = (((bCountGapUp AndAlso (afOpen(nIndex) > (afHigh(nIndex - 1) + fThreshold))) And _
                                    afClose(nIndex) > afHigh(nIndex - 1)) OrElse _
                                    ((bCountGapDown AndAlso (afOpen(nIndex) < (afLow(nIndex - 1) - fThreshold))) And _
                                    afClose(nIndex) < afLow(nIndex - 1)))

                Next nIndex

        End Select

        ' Calculate first cumulative count
        nTmp2 = Min(nTmp1 + nPeriod, nStartRec + nNumRec - 1)

        For nIndex = nTmp1 To nTmp2 - 1
            If afGap(nIndex) Then
                nCount = nCount + 1
            End If
        Next nIndex

        nTmp2 = nTmp1 + nPeriod

        ' Slide the window one record at a time: drop the gap that leaves the window and add the
        ' one that enters. With nPeriod = 5 and nTmp1 = 1, record 6 counts records 2 to 6. Records
        ' before nTmp2 keep whatever afCount already held.
        For nIndex = nTmp2 To nStartRec + nNumRec - 1
            If afGap(nIndex - nPeriod) Then nCount = nCount - 1

            If afGap(nIndex) Then nCount = nCount + 1

            afCount(nIndex) = nCount
        Next nIndex

        indGapCounter = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Inertia
    'IND_DESCRIPTION:	
    'IND_FUNCDEPS:		- indRelativeVolatilityIndex
    '					- indSimpleMovAvg
    Public Overrides Function indInertia(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, _
            ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean

        Dim nIndex, nLookBack As Integer
        Dim afHighRVI(), afLowRVI(), afAvg() As Single

        indInertia = False

        ' Validate inputs
        If nNumRec <= 0 Then
            Exit Function
        ElseIf nRVIPeriods < 1 Then
            Exit Function
        ElseIf nMovAvgPeriods < 1 Then
            Exit Function
        ElseIf nStdDevs < 1 Then
            Exit Function
        End If

        ' The lookback is the longer of the RVI period plus one and the std-dev count. With 10 and
        ' 14 it is 14; the average then starts that many records into the range.
        nLookBack = Max(nRVIPeriods + 1, nStdDevs)

        ' Verify that there is enough data
        If nLookBack + nMovAvgPeriods >= nNumRec Then Exit Function

        ' Calculate RVIs
        If Not indRelativeVolatilityIndex(nStartRec, nNumRec, afHigh, nRVIPeriods, nStdDevs, afHighRVI) Then Exit Function

        If Not indRelativeVolatilityIndex(nStartRec, nNumRec, afLow, nRVIPeriods, nStdDevs, afLowRVI) Then Exit Function

        ' Make warmup period valid, but not calculated
        ReDim afAvg(0 To nStartRec + nNumRec - 1)
        ' Mark the warm-up records FLT_FLOOR so the moving average sees them as no value, not as
        ' zero.
        For nIndex = nStartRec To nStartRec + nLookBack - 1
            afAvg(nIndex) = FLT_FLOOR
        Next nIndex

        ' Calculate inertia input
        For nIndex = nStartRec + nLookBack To nStartRec + nNumRec - 1
            ' Inertia is the average of the high and low RVIs at each record.
            afAvg(nIndex) = (afHighRVI(nIndex) + afLowRVI(nIndex)) / 2
        Next nIndex

        ' Calculate moving average
        If Not indSimpleMovAvg(nStartRec + nLookBack, nNumRec - nLookBack, afAvg, nMovAvgPeriods, afInertia) Then Exit Function

        indInertia = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Keltner Channel(Classic)
    'IND_DESCRIPTION:	The classic Keltner channel contains two moving average price channels, 
    '					one on top of the simple moving average of closing price, and one below. 
    '					The distance between channel and average is a multiple of the MA of the daily range.
    'IND_FUNCDEPS:		- indTrueRange
    '					- indSimpleMovAvg
    Public Overrides Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
            ByVal lPeriods As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, _
            ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean

        Dim lCtr, lEndRec As Integer
        Dim afMA(), afATR(), afTR() As Single

        indKeltnerChannelClassic = False

        If lNumRec <= 0 Then
            Exit Function
        End If
        'Check lPeriods
        If lPeriods <= 0 Then
            Exit Function
        End If

        lEndRec = lStartRec + lNumRec - 1
        'Check for Start Record < 0
        If lEndRec < 0 Then
            Exit Function
        End If

        'Resize array
        ReDim afKeltnerChUp(0 To lEndRec)
        ReDim afKeltnerChDown(0 To lEndRec)

        'Check for array out of bounds
        If lEndRec > UBound(afClose) Or _
            lEndRec > UBound(afHigh) Or _
            lEndRec > UBound(afLow) Then
            Exit Function
        End If

        'Check lPeriods
        If lPeriods > lEndRec Then
            Exit Function
        End If

        ' The averages and true range are computed from record 0, so values before lStartRec are
        ' available to the windows.
        If (indSimpleMovAvg(0, lEndRec + 1, afClose, lPeriods, afMA)) = False Then
            indKeltnerChannelClassic = False
            Exit Function
        End If

        If (indTrueRange(0, lEndRec + 1, afHigh, afLow, afClose, afTR)) = False Then
            indKeltnerChannelClassic = False
            Exit Function
        End If

        If (indSimpleMovAvg(0, lEndRec + 1, afTR, lATRPeriods, afATR)) = False Then
            indKeltnerChannelClassic = False
            Exit Function
        End If

        For lCtr = lStartRec To lEndRec
            ' Records up to lPeriods, or while the average true range has no value yet
            ' (FLT_FLOOR), get FLT_FLOOR. Later records are the average close plus or minus fWidth
            ' times the average true range; an average of 100, ATR 2 and width 1.5 give 103 and 97.
            If lCtr > lPeriods AndAlso afATR(lCtr) <> FLT_FLOOR Then
                afKeltnerChUp(lCtr) = afMA(lCtr) + fWidth * afATR(lCtr)
                afKeltnerChDown(lCtr) = afMA(lCtr) - fWidth * afATR(lCtr)
            Else
                afKeltnerChUp(lCtr) = FLT_FLOOR
                afKeltnerChDown(lCtr) = FLT_FLOOR
            End If
        Next

        indKeltnerChannelClassic = True
        Exit Function

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			KeltnerChannel
    'IND_DESCRIPTION:	A moving average price envelope using typical price, and range.
    'IND_FUNCDEPS:		- indTypicalPrice
    '					- indSimpleMovAvg
    Public Overrides Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, _
            ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean

        Dim lCtr, lEndRec As Integer
        Dim fRet As Boolean
        Dim afTP(), afRng(), afMA(), afRngMA() As Single

        indKeltnerChannel = False

        If lNumRec <= 0 Then
            Exit Function
        End If
        'Check lPeriods
        If lPeriods <= 0 Then
            Exit Function
        End If

        lEndRec = lStartRec + lNumRec - 1
        'Check for Start Record < 0
        If lEndRec < 0 Then
            Exit Function
        End If

        'Resize array
        ReDim afKeltnerChUp(0 To lEndRec)
        ReDim afKeltnerChDown(0 To lEndRec)

        'Check for array out of bounds
        If lEndRec > UBound(afClose) Or _
            lEndRec > UBound(afHigh) Or _
            lEndRec > UBound(afLow) Then
            Exit Function
        End If

        'Check lPeriods
        If lPeriods > lEndRec Then
            Exit Function
        End If

        ReDim afTP(0 To lEndRec)
        ReDim afRng(0 To lEndRec)
        ReDim afMA(0 To lEndRec)
        ReDim afRngMA(0 To lEndRec)

        'Calculate Range
        For lCtr = lStartRec To lEndRec
            afRng(lCtr) = afHigh(lCtr) - afLow(lCtr)
        Next

        fRet = indTypicalPrice(lStartRec, lNumRec, afHigh, afLow, afClose, afTP)
        If fRet = False Then
            Exit Function
        End If
        fRet = indSimpleMovAvg(lStartRec, lNumRec, afTP, lPeriods, afMA)
        If fRet = False Then
            Exit Function
        End If
        fRet = indSimpleMovAvg(lStartRec, lNumRec, afRng, lPeriods, afRngMA)
        If fRet = False Then
            Exit Function
        End If

        'Calculate afKeltnerChUp & afKeltnerChDn
        For lCtr = lStartRec To lEndRec
            If lCtr > lPeriods Then
                ' A band that is not positive is reported as FLT_FLOOR, the no-value marker,
                ' rather than as a price.
                If afMA(lCtr) + afRngMA(lCtr) > 0 Then
                    ' The band distance is the average range. A typical-price average of 50 with
                    ' an average range of 3 gives bands at 53 and 47.
                    afKeltnerChUp(lCtr) = afMA(lCtr) + afRngMA(lCtr)
                Else
                    afKeltnerChUp(lCtr) = FLT_FLOOR
                End If
                If afMA(lCtr) - afRngMA(lCtr) > 0 Then
                    afKeltnerChDown(lCtr) = afMA(lCtr) - afRngMA(lCtr)
                Else
                    afKeltnerChDown(lCtr) = FLT_FLOOR
                End If
            Else
                afKeltnerChUp(lCtr) = FLT_FLOOR
                afKeltnerChDown(lCtr) = FLT_FLOOR
            End If
        Next

        indKeltnerChannel = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Linear Regression Curve
    'IND_DESCRIPTION:	A function that creates a line that fits a price curve by the method of least squares. 
    '					It can take the place of a moving average in some situation. 
    '					It is useful to the technician because it gives the latest value for the line that fits a price curve by least squares. 
    '					If price crosses over the linear regression curve upwards, it is a buy signal.
    'IND_REFERENCES:	"Colby | P229-230 | The encyclopedia of Technical Market Indicators | Colby and Meyers | Second Edition"
    'IND_FUNCDEPS:		- indLeastSquaresFit
    Public Overrides Function indLinearRegressionCurve(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, _
            ByVal nPeriods As Integer, ByRef afIndicator() As Single) As Boolean

        Dim nIndex As Integer
        Dim afTmpSlope(), afTmpInt() As Single
        Dim bCalcStatus As Boolean

        indLinearRegressionCurve = False

        ReDim afTmpSlope(0 To nStartRec + nNumRec - 1)
        ReDim afTmpInt(0 To nStartRec + nNumRec - 1)
        ReDim afIndicator(0 To nStartRec + nNumRec - 1)

        bCalcStatus = indLeastSquaresFit(nStartRec, nNumRec, Nothing, afData, nPeriods, afTmpSlope, afTmpInt)
        If bCalcStatus = False Then Exit Function

        For nIndex = nStartRec To nStartRec + nNumRec - 1
            ' The x value is the absolute record index, so each record's own fit is evaluated at
            ' that record. Records before the first full window of nPeriods have no fit
            ' (FLT_FLOOR).
            afIndicator(nIndex) = If(nIndex < nStartRec + nPeriods - 1, FLT_FLOOR, afTmpSlope(nIndex) * nIndex + afTmpInt(nIndex))
        Next

        indLinearRegressionCurve = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Linear Regression Line
    'IND_DESCRIPTION:	Calculates the Linear Regression Line which is the last point of the linear regression indicator--the endpoint of the line.
    '					It extends the data one day into the future. If the slope fits, you can use the indicator to trade the next day.
    'IND_REFERENCES:	"Colby | P229-230 | The encyclopedia of Technical Market Indicators | Colby and Meyers | Second Edition"
    'IND_FUNCDEPS:		indLeastSquaresFit
    Public Overrides Function indLinearRegressionLine(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, _
            ByVal nPeriods As Integer, ByRef afIndicator() As Single) As Boolean

        Dim nIndex As Integer
        Dim afTmpSlope(), afTmpInt(), fSlope, fInt As Single
        Dim bCalcStatus As Boolean

        indLinearRegressionLine = False

        ReDim afTmpSlope(0 To nStartRec + nNumRec - 1)
        ReDim afTmpInt(0 To nStartRec + nNumRec - 1)
        ReDim afIndicator(0 To nStartRec + nNumRec - 1)

        bCalcStatus = indLeastSquaresFit(nStartRec, nNumRec, Nothing, afData, nPeriods, afTmpSlope, afTmpInt)
        If bCalcStatus = False Then Exit Function

        ' Every output point uses the fit of the last record, so the output is one straight line.
        ' With slope 0.5 and intercept 10, record 20 gets 20.
        fSlope = afTmpSlope(nStartRec + nNumRec - 1)
        fInt = afTmpInt(nStartRec + nNumRec - 1)

        For nIndex = nStartRec To nStartRec + nNumRec - 1
            afIndicator(nIndex) = fSlope * nIndex + fInt
        Next

        indLinearRegressionLine = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Linear Regression Moving Average
    'IND_DESCRIPTION:	The linear regression moving average is simply a moving average of a linear regression curve.
    'IND_REFERENCES:	
    'IND_FUNCDEPS:		- indLinearRegressionCurve
    '					- indSimpleMovAvg
    Public Overrides Function indLinearRegressionMovingAverage(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, _
            ByVal nPeriods As Integer, ByVal nMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean

        Dim afLinReg() As Single
        Dim bCalcStatus As Boolean

        indLinearRegressionMovingAverage = False

        ' Calculate linear regression curve
        bCalcStatus = indLinearRegressionCurve(nStartRec, nNumRec, afData, nPeriods, afLinReg)
        If bCalcStatus = False Then Exit Function

        ' Calculate moving average of linear regression curve
        bCalcStatus = indSimpleMovAvg(nStartRec, nNumRec, afLinReg, nMAPeriods, afLinRegMA)
        If bCalcStatus = False Then Exit Function

        indLinearRegressionMovingAverage = True

    End Function


    'IND_CATEGORY:		Indicators
    'IND_NAME:			Linear Regression Slope Histogram
    'IND_DESCRIPTION:	The idea is that the slope is very high when the trend changes, 
    '					reaching a maximum when the trend is strongest. It then begins to decline, reaching zero at the end of the trend. 
    '					During the period of consolidation the slope is around zero and a slight negative at the beginning of the downtrend.
    '					These observations are from the point of view of the technical trader.
    'IND_REFERENCES:	"Colby | P230 | The encyclopedia of Technical Market Indicators | Colby and Meyers | Second Edition"
    'IND_FUNCDEPS:		- indLinearRegressionCurve
    '					- indExpMovAvg
    Public Overrides Function indLinearRegressionSlopeHistogram(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, _
            ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean

        Dim nIndex As Integer
        Dim fCalcInput(), afFastMovAvg(), afSlowMovAvg() As Single
        Dim bCalcStatus As Boolean

        indLinearRegressionSlopeHistogram = False

        ' Validate inputs
        If nStartRec > nNumRec Then
            Exit Function
        ElseIf nNumRec < Max(Max(nPeriods, nMAPeriods1), nMAPeriods2) Then
            Exit Function
        End If

        ' Calculate input to MACD
        bCalcStatus = indLinearRegressionCurve(nStartRec, nNumRec, afData, nPeriods, fCalcInput)
        If bCalcStatus = False Then Exit Function

        ' Calculate EMAs of input
        bCalcStatus = indExpMovAvg(nMAPeriods1, nNumRec - nMAPeriods1, fCalcInput, nMAPeriods1, afFastMovAvg)
        If bCalcStatus = False Then Exit Function
        ' The slow average is an EMA of the fast EMA, not of the regression curve. The histogram
        ' is the gap between the two.
        bCalcStatus = indExpMovAvg(nMAPeriods2, nNumRec - nMAPeriods2, afFastMovAvg, nMAPeriods2, afSlowMovAvg)
        If bCalcStatus = False Then Exit Function

        ' Calculate Linear Regression Slope Histogram
        ReDim afLinRegSlopeHist(0 To nStartRec + nNumRec - 1)

        For nIndex = nStartRec To nStartRec + nNumRec - 1
            ' No value before the slow average starts (record nMAPeriods2) or while either average
            ' has none yet (FLT_FLOOR), rather than the difference with a marker or a blank.
            If nIndex < nMAPeriods2 OrElse afFastMovAvg(nIndex) = FLT_FLOOR OrElse afSlowMovAvg(nIndex) = FLT_FLOOR Then
                afLinRegSlopeHist(nIndex) = FLT_FLOOR
            Else
                afLinRegSlopeHist(nIndex) = afFastMovAvg(nIndex) - afSlowMovAvg(nIndex)
            End If
        Next

        indLinearRegressionSlopeHistogram = bCalcStatus

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			MACD Histogram
    'IND_DESCRIPTION:	This goes along with the Moving Average Convergence Divergence (MACD).
    '					The histogram represents the Moving Average Convergence Divergence (MACD) with the MACD Signal line subtracted
    '					and plotted as bars with its zero crossings as buy and sell signal points. 
    '					With this starting template all kinds of variations can be developed. 
    '					One technique used to clarify buy and sell signals is to require that modifications of this indicator cross a second or third parallel line.
    'IND_FUNCDEPS:		- indExpMovAvg
    '					- indMACD
    Public Overrides Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, _
            ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean

        Dim lCtr, lEndRec As Integer
        Dim bRet As Boolean
        Dim afEMA(), afMACD() As Single

        indMACDHistogram = False

        If lNumRec <= 0 Then
            Exit Function
        End If
        'Check for lPeriod1, lPeriod2, & lPeriod3
        If lPeriod1 <= 0 Or lPeriod2 <= 0 Or lPeriod3 <= 0 Then
            Exit Function
        End If

        lEndRec = lStartRec + lNumRec - 1
        'Check for Start Record < 0
        If lEndRec < 0 Then
            Exit Function
        End If

        'Resize array
        ReDim afMACDValues(0 To lEndRec)

        'Check for array out of bounds
        If lEndRec > UBound(afClose) Then
            Exit Function
        End If
        'Check for lPeriod1, lPeriod2, & lPeriod3
        If lPeriod1 > lEndRec Or lPeriod2 > lEndRec Or lPeriod3 > lEndRec Then
            Exit Function
        End If

        'Check for Start Record < 0
        If lEndRec < 0 Then
            Exit Function
        End If

        'Redim afMACD, afEMA
        ReDim afMACD(0 To lEndRec)
        ReDim afEMA(0 To lEndRec)

        ' The histogram is the MACD minus its EMA signal line. A MACD of 1.2 with a signal of 0.9
        ' gives 0.3.
        If Not indMACD(lStartRec, lNumRec, afClose, lPeriod1, lPeriod2, afMACD) Then Exit Function
        bRet = indExpMovAvg(lStartRec, lNumRec, afMACD, lPeriod3, afEMA)
        If bRet = False Then
            Exit Function
        End If

        For lCtr = lStartRec To lStartRec + lNumRec - 1
            ' Output is indexed by absolute record number, like the MACD and EMA arrays. No value
            ' (FLT_FLOOR) while the MACD or its signal line has none yet.
            If afMACD(lCtr) = FLT_FLOOR OrElse afEMA(lCtr) = FLT_FLOOR Then
                afMACDValues(lCtr) = FLT_FLOOR
            Else
                afMACDValues(lCtr) = afMACD(lCtr) - afEMA(lCtr)
            End If
        Next

        indMACDHistogram = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Moving Average Crossovers
    'IND_DESCRIPTION:	Welles Wilder introduced this concept, which compares the number of times close price cross over the moving average 
    '					(without specifying the direction) compared to a longer-length moving average, say 40 days. The maximum reading is 50.
    'IND_REFERENCES:	"Colby | P230-231 | The encyclopedia of Technical Market Indicators | Colby and Meyers | Second Edition"
    'IND_FUNCDEPS:		indExpMovAvg
    Public Overrides Function indMACrossOverCount(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, _
            ByVal nPeriod As Integer, ByVal nLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean

        Dim nIndex, anMACOCSum() As Integer
        Dim abMACOCSignal() As Boolean
        Dim bCalcStatus As Boolean
        Dim afMovAvg() As Single

        indMACrossOverCount = False

        ' Calculate moving average input 
        bCalcStatus = indExpMovAvg(0, nStartRec + nNumRec, afClose, nPeriod, afMovAvg)
        ' Without an average there is nothing to compare the closes with.
        If (afMovAvg Is Nothing) Then Exit Function
        If nPeriod < 2 Then
            Exit Function
        ElseIf nLookBack < 2 Then
            Exit Function
        End If

        ReDim afMAXOverCountValues(0 To nStartRec + nNumRec - 1)
        ReDim anMACOCSum(0 To nStartRec + nNumRec - 1)
        ReDim abMACOCSignal(0 To nStartRec + nNumRec - 1)

        ' Start at record 1 or later, because each test reads the previous record.
        For nIndex = Max(nStartRec, 1) To nStartRec + nNumRec - 1

            ' No crossing is counted until the average has a value on the previous record too.
            ' A crossover needs the close to lie strictly on opposite sides of the average on
            ' consecutive records; touching the average counts as no crossing.
            If nIndex < nPeriod Then
                anMACOCSum(nIndex) = 0
            ElseIf ((afClose(nIndex) > afMovAvg(nIndex)) And (afClose(nIndex - 1) < afMovAvg(nIndex - 1))) Then
                anMACOCSum(nIndex) = anMACOCSum(nIndex - 1) + 1
                abMACOCSignal(nIndex) = True
            ElseIf ((afClose(nIndex) < afMovAvg(nIndex)) And (afClose(nIndex - 1) > afMovAvg(nIndex - 1))) Then
                anMACOCSum(nIndex) = anMACOCSum(nIndex - 1) + 1
                abMACOCSignal(nIndex) = True
            Else
                anMACOCSum(nIndex) = anMACOCSum(nIndex - 1)
                abMACOCSignal(nIndex) = False
            End If

            ' Subtract the crossing that falls out of the trailing nLookBack window, so the sum
            ' counts only recent crossings.
            If nIndex > nLookBack Then _
                    If abMACOCSignal(nIndex - nLookBack) Then anMACOCSum(nIndex) -= 1

            If nIndex > nLookBack Then
                ' The count is scaled by 50 * nPeriod / nLookBack. With nPeriod = 10, nLookBack =
                ' 40 and 4 crossings, the value is 50.
                afMAXOverCountValues(nIndex) = ((50 * nPeriod * anMACOCSum(nIndex)) / nLookBack)
            End If
        Next nIndex

        ' The result reports the moving-average status. The checks above only decide whether any
        ' values are written.
        indMACrossOverCount = bCalcStatus

        Exit Function

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Market Facilitation Index
    'IND_DESCRIPTION:	Bill Williams presents an index that specifically measures market directional flow. 
    '					It depends on price and volume, although it must be calculated intraday 
    '					for each time period (five minutes, hourly, etc) rather than from the daily price range. 
    '					The data (which is high and low during the time period) is not always readily available.
    'IND_REFERENCES:	"Colby | P231-232 | The encyclopedia of Technical Market Indicators | Colby and Meyers | Second Edition"
    Public Overrides Function indMarketFacilitationIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, _
            ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean

        Dim nIndex As Integer

        indMarketFacilitationIndex = False

        If nNumRec <= 0 Then
            Exit Function
        End If

        ' Preserve keeps any values the caller already holds before nStartRec.
        ReDim Preserve afMarketFacIndex(0 To nStartRec + nNumRec - 1)

        For nIndex = nStartRec To nStartRec + nNumRec - 1

            ' Range per unit of volume: a high of 12, a low of 10 and volume of 400 give 0.005.
            ' Zero volume repeats the previous value, and at the first record it gives 0.
            If afVolume(nIndex) <> 0 Then
                afMarketFacIndex(nIndex) = (afHigh(nIndex) - afLow(nIndex)) / afVolume(nIndex)
            ElseIf nIndex > nStartRec Then
                afMarketFacIndex(nIndex) = afMarketFacIndex(nIndex - 1)
            Else
                afMarketFacIndex(nIndex) = 0
            End If

        Next nIndex

        indMarketFacilitationIndex = True

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Mass Index
    'IND_DESCRIPTION:	Mass index indicates that a sharp reversal is likely to occur. The reversal need not necessarily occur soon or at all.
    'IND_REFERENCES:	"Achelis | Technical Analysis from A to Z | Steven B. Achelis | P 44-45"
    'IND_FUNCDEPS:		- indExpMovAvg
    '					- indMovingSum
    Public Overrides Function indMassIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, _
            ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean

        Dim nIndex As Integer
        Dim bRetStatus As Boolean
        Dim afTmp1(), afTmp2(), afTmp3() As Single

        indMassIndex = False

        ' Validate inputs
        If nNumRec <= 0 Then
            Exit Function
        ElseIf nMAPeriods < 1 Then
            Exit Function
        ElseIf nMIPeriods < 1 Then
            Exit Function
        End If

        ReDim afTmp1(0 To nStartRec + nNumRec - 1) ' High-low price range

        For nIndex = nStartRec To nStartRec + nNumRec - 1
            afTmp1(nIndex) = afHigh(nIndex) - afLow(nIndex)
        Next nIndex

        ' Calculate EMAs for mass index
        bRetStatus = indExpMovAvg(nStartRec, nNumRec, afTmp1, nMAPeriods, afTmp2)
        If Not bRetStatus Then Exit Function

        bRetStatus = indExpMovAvg(nStartRec, nNumRec, afTmp2, nMAPeriods, afTmp3)
        If Not bRetStatus Then Exit Function

        ' Clearing afTmp1 is harmless here, because the range values already live on in afTmp2.
        ReDim afTmp1(0 To nStartRec + nNumRec - 1) ' Reuse this array as EMA ratio array

        For nIndex = nStartRec To nStartRec + nNumRec - 1

            ' When the double EMA is zero or has no value yet (FLT_FLOOR), the ratio carries the
            ' previous value forward. At record 0 it stays zero.
            If afTmp3(nIndex) <> 0 AndAlso afTmp3(nIndex) <> FLT_FLOOR Then
                afTmp1(nIndex) = afTmp2(nIndex) / afTmp3(nIndex)
            ElseIf nIndex > 0 Then
                afTmp1(nIndex) = afTmp1(nIndex - 1)
            End If

        Next nIndex

        ' Calculate moving sum
        bRetStatus = indMovingSum(nStartRec, nNumRec, afTmp1, nMIPeriods, afMassIndex)

        indMassIndex = bRetStatus

    End Function

    'IND_CATEGORY:		Indicators
    'IND_NAME:			Median Price
    'IND_DESCRIPTION:	
    Public Overrides Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
            ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean

        Dim lCtr, lEndRec As Integer

        indMedianPrice = False

        lEndRec = lStartRec + lNumRec - 1
        If lNumRec <= 0 Or lEndRec < 0 Then
            Exit Function
        End If

        ' The output is resized, keeping earlier values, before the bounds check, so a failed
        ' check still leaves it sized to lEndRec.
        ReDim Preserve afMedianPrice(0 To lEndRec)

        If lEndRec > UBound(afHigh) Or lEndRec > UBound(afLow) Then Exit Function

        For lCtr = lStartRec To lEndRec

            ' The median price is the midpoint of each bar: a high of 12 and a low of 10 give 11.
            afMedianPrice(lCtr) = (afHigh(lCtr) + afLow(lCtr)) / 2
        Next lCtr

        indMedianPrice = True

        Exit Function

    End Function


End Class
