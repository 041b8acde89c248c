' Supplies array-based indicator routines for the indicator library: a per-record seasonality
' average, an element-wise averager for date-keyed segment arrays, a market-breadth lookup that
' aligns a reference series to the caller's dates, and a family of element-wise and windowed math
' operations. Most math routines follow one pattern: reject a negative or inverted bar range,
' resize the ByRef output with ReDim Preserve to nEndBar, fill only nStartBar through nEndBar, and
' report success. An early Exit Function returns the Boolean default, False. The constant
' FLT_FLOOR marks missing values: GetCloseArrays and indRaiseToPower write it, and CleanData turns
' it into zero or the previous value. Market-breadth data flows from indMarketBreadth, which
' builds a symbol and fetches its series, into GetCloseArrays, which uses FindOverlappingDateRange
' so that only shared dates are copied.
Imports CallaRo
Imports CallaRo.CNSDPBase
Imports PelviLix
Imports System.Math
Partial Public Class CIndicatorLib
    Inherits CallaRo.CIndicatorLibBase

#Region "CLASS METHODS"

#Region "SEASONALITY"

    ''' <summary> Determines % change of the underlying indicator array per day.
    ''' Each element of the seasonality array represents one day of the year. 
    ''' For instance, array[59] represents the average return for the 60th day of the year. </summary>
    Public Function SeasonalityPerDay2(
        ByVal oDP As CNSDPBase,
        ByVal nRecStart As Integer,
        ByVal nRecEnd As Integer,
        ByRef afSeasonalityPerDay As Single()
    ) As Boolean
        ' With this constant False, each slot's values are summed and then divided by their count,
        ' giving an arithmetic mean. Set True, the values would be compounded as growth factors
        ' and turned into a geometric-mean percentage instead. Both loops below test the same
        ' constant, so the accumulation and the final division always use the same rule.
        Const bISPRICERATEOFCHANGE As Boolean = False

        Dim afIndicator() As Single
        Dim afCounter() As Single
        Dim adtDates() As Date

        Dim nNumberOfFormationDays As Integer
        Dim i As Integer

        ' Fewer than two records leave no price change to measure, so the method fails early.
        ' Callers must pass nRecStart of zero or more and an nRecEnd inside the rate-of-change
        ' array, because both loops index it directly.
        If oDP.NumRec <= 1 Then Return False
        ' The rate of change is computed over every record of oDP, not just the requested span,
        ' using the close array and a period of 1. A False result from it makes this method return
        ' False too, before any output is allocated.
        If indPriceRateOfChange(0, oDP.NumRec, oDP.ArrClose, 1, afIndicator) = False Then Return False

        'The calculation for calculating per day rate should not include the min or max float value
        'since they are outliers. These values are placeholders that will be replaced at the end of the calculation.
        CleanData(afIndicator)

        ' There is one slot per record in the inclusive span: nRecStart 10 and nRecEnd 14 give 5
        ' slots, numbered 0 to 4.
        nNumberOfFormationDays = nRecEnd - nRecStart + 1
        ' This ReDim has no Preserve, so any earlier contents of afSeasonalityPerDay are discarded
        ' and every slot starts at zero, as does every counter.
        ReDim afSeasonalityPerDay(nNumberOfFormationDays - 1)
        ReDim afCounter(nNumberOfFormationDays - 1)

        'Zero out the first element
        afIndicator(0) = 0.0F
        adtDates = oDP.ArrDate

        ' Each record's offset from nRecStart selects its slot, so record nRecStart goes to slot 0
        ' and record nRecEnd to the last slot.
        For i = nRecStart To nRecEnd

            ' Any FLT_FLOOR marker still in range is counted as a zero change rather than skipped,
            ' so it still adds 1 to its slot's counter.
            If afIndicator(i) = FLT_FLOOR Then
                afIndicator(i) = 0
            End If

            ' Inside this loop the offset runs from 0 to nNumberOfFormationDays - 1, so the guard
            ' holds for every i. Each slot therefore receives exactly one value and ends with a
            ' counter of 1.
            If i - nRecStart < nNumberOfFormationDays Then
                If bISPRICERATEOFCHANGE Then
                    ' A compounding slot that is still 0 is first seeded with 1, and then the
                    ' growth factor 1 + change/100 is multiplied in. A change of 2 percent
                    ' multiplies the slot by 1.02.
                    If afSeasonalityPerDay(i - nRecStart) = 0 Then afSeasonalityPerDay(i - nRecStart) = 1
                    afSeasonalityPerDay(i - nRecStart) *= (1.0 + afIndicator(i) / 100.0F)
                Else
                    afSeasonalityPerDay(i - nRecStart) += afIndicator(i)
                End If
                ' The counter is the divisor, or the root, that the second loop applies to this
                ' slot.
                afCounter(i - nRecStart) += 1.0
            End If
        Next

        For i = 0 To nNumberOfFormationDays - 1
            If afCounter(i) > 0 Then
                If bISPRICERATEOFCHANGE Then
                    ' The compounded product is turned back into an average percentage. Factors
                    ' 1.02 and 1.08 give a product of 1.1016. With a counter of 2, its square root
                    ' is about 1.0496, so the slot becomes about 4.96.
                    afSeasonalityPerDay(i) = 100.0 * (Pow(afSeasonalityPerDay(i), 1.0 / afCounter(i)) - 1)
                Else
                    ' Plain mean: a sum of 6 with a counter of 3 gives 2.
                    afSeasonalityPerDay(i) = afSeasonalityPerDay(i) / afCounter(i)
                End If
            Else
                ' A slot that received no samples reports zero instead of being divided by a zero
                ' counter.
                afSeasonalityPerDay(i) = 0
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Averages segment arrays position by position. It takes the segments at sorted positions
    ''' nStart through nEnd of the date-keyed list, so they are visited in ascending key order. Zero
    ''' entries count as absent and add to neither the sum nor the count. For example, segments {1,
    ''' 0, 3} and {3, 2, 0} give sums {4, 2, 3} and counts {2, 1, 1}, which average to {2, 2, 3}.
    ''' colSegments must hold at least one entry, and nEnd must be below its count.
    ''' </summary>
    Private Function AverageSeasonalitySegments(
                        ByVal colSegments As SortedList(Of Date, Single()),
                        ByVal nStart As Integer,
                        ByVal nEnd As Integer,
                        ByRef afAvg() As Single
                    ) As Boolean
        Dim anC() As Integer
        Dim afSeg() As Single
        Dim i As Integer, j As Integer

        ' Both arrays are sized from the first list entry even when nStart is later. ReDim anC(n)
        ' yields n + 1 elements, so the count array starts with one slot more than the average
        ' array.
        ReDim anC(colSegments.Values(0).Length)
        ReDim afAvg(colSegments.Values(0).Length - 1)

        For i = nStart To nEnd
            afSeg = colSegments.Values(i)
            ' A longer segment grows both arrays with Preserve, so earlier sums and counts
            ' survive; after that the two arrays have the same length. Shorter segments simply
            ' leave the tail positions untouched.
            If afSeg.Length > afAvg.Length Then
                ReDim Preserve afAvg(afSeg.Length - 1)
                ReDim Preserve anC(afSeg.Length - 1)
            End If
            For j = 0 To afSeg.Length - 1
                If Not afSeg(j) = 0 Then
                    afAvg(j) += afSeg(j)
                    anC(j) += 1
                End If
            Next
        Next

        ' A position that never saw a non-zero value keeps a count of 0 and stays at 0 instead of
        ' being divided.
        For i = 0 To afAvg.Length - 1
            If anC(i) <> 0 Then
                afAvg(i) /= anC(i)
            End If
        Next

        ' No path through this function returns False.
        Return True
    End Function

#End Region

#Region "MARKET BREADTH"

    ''' <summary>
    ''' Builds a market-breadth symbol from the indicator and the exchange, loads that series at
    ''' oDP's periodicity and compression, and copies its closes into afIndicator aligned to oDP's
    ''' records. nOffSet and nNumRec come back from GetCloseArrays and describe the overlapping part
    ''' of oDP. The method returns False on an unmapped indicator, an unmapped exchange for the
    ''' volatility choice, a missing series, an empty series, or no shared dates.
    ''' </summary>
    Public Overrides Function indMarketBreadth(
        ByVal nMarketBreadth As enuMarketBreadthIndicator,
        ByVal nExchange As enuMarketBreadthExchange,
        ByVal oDP As CNSDPBase,
        ByRef afIndicator() As Single,
        ByRef nOffSet As Integer,
        ByRef nNumRec As Integer) As Boolean

        Dim strIndex As String
        Dim strSymbol As String

        Dim oRef As CNSDPBase
        Dim bStatus As Boolean

        ' Each breadth indicator maps to a fixed index suffix. The exchange later adds a prefix to
        ' that suffix, so one indicator yields a different symbol for each exchange.
        Select Case nMarketBreadth
            Case enuMarketBreadthIndicator.p_MA50 : strIndex = "50.N"
            Case enuMarketBreadthIndicator.p_MA150 : strIndex = "150.N"
            Case enuMarketBreadthIndicator.p_MA200 : strIndex = "200.N"
            Case enuMarketBreadthIndicator.p_2WHIGH : strIndex = "2W.N"
            Case enuMarketBreadthIndicator.p_4WHIGH : strIndex = "4W.N"
            Case enuMarketBreadthIndicator.p_AD : strIndex = "AD.N"
            Case enuMarketBreadthIndicator.p_ADR : strIndex = "AR.N"
            Case enuMarketBreadthIndicator.p_BP : strIndex = "BP.N"
            Case enuMarketBreadthIndicator.p_MO : strIndex = "MO.N"
            Case enuMarketBreadthIndicator.p_MI : strIndex = "MI.N"
            Case enuMarketBreadthIndicator.p_PCRE : strIndex = "PCRE.N"
            Case enuMarketBreadthIndicator.p_PCRI : strIndex = "PCRI.N"
            Case enuMarketBreadthIndicator.p_PCRT : strIndex = "PCRT.N"
            ' For the volatility choice, the exchange selects the index itself rather than a
            ' prefix. An exchange outside the four listed returns False.
            Case enuMarketBreadthIndicator.p_VIXEX
                Select Case nExchange
                    Case enuMarketBreadthExchange.eMB_AMEX : strIndex = "VIX.N"
                    Case enuMarketBreadthExchange.eMB_CBOE : strIndex = "VXO.N"
                    Case enuMarketBreadthExchange.eMB_NASDAQ : strIndex = "VXN.N"
                    Case enuMarketBreadthExchange.eMB_NYSE : strIndex = "VXD.N"
                    Case Else
                        Return False
                End Select
                '--the Indicator is used for all Exchanges and serves as a market volatility indicator. The
                '  value used to represent the implied volatility of the market. It displays the Volatility
                '  Index that is defined on the chart.
                nExchange = enuMarketBreadthExchange.eMB_AMEX
            ' Any other indicator value returns False before a symbol is built.
            Case Else : Return False
        End Select

        ' The volatility branch resets nExchange to AMEX, so its symbol always takes the bare "$"
        ' prefix: the NASDAQ choice gives "VXN.N" and then "$VXN.N". Other indicators take the
        ' exchange's prefix, so p_MA50 with NASDAQ gives "$NQ50.N". nExchange is ByVal, so the
        ' caller's variable is not changed.
        Select Case nExchange
            Case enuMarketBreadthExchange.eMB_AMEX : strSymbol = "$" & strIndex
            Case enuMarketBreadthExchange.eMB_CBOE : strSymbol = "$NY" & strIndex
            Case enuMarketBreadthExchange.eMB_NASDAQ : strSymbol = "$NQ" & strIndex
            Case enuMarketBreadthExchange.eMB_NYSE : strSymbol = "$AX" & strIndex
            ' An exchange value outside the four listed falls back to the bare "$" prefix instead
            ' of failing.
            Case Else : strSymbol = "$" & strIndex
        End Select

        ' The reference series is requested for "US" with the same periodicity and compression as
        ' oDP, so its bars can be matched to oDP's records date for date.
        oRef = oDP.GetDPEx(strSymbol, "US", "", enuSymbolType.eSMARKET_BREADTH, oDP.Periodicity, oDP.Compression)
        If oRef Is Nothing Then Return False
        If oRef.NumRec <= 0 Then Return False
        ' nNumRec must hold oDP's full record count first. GetCloseArrays scans oDP records 0
        ' through nNumRec - 1 and then overwrites nNumRec with the length of the overlap.
        nNumRec = oDP.NumRec
        bStatus = GetCloseArrays(oDP, oRef, afIndicator, nOffSet, nNumRec)
        Return bStatus

    End Function
    ''' <summary>
    ''' Intersects the date spans of two arrays. Each array is taken to be in ascending order, so
    ''' its first element is its earliest date and its last element its latest. The later start
    ''' becomes dDateMin and the earlier end becomes dDateMax: spans of day 10 to 50 and day 30 to
    ''' 80 give 30 to 50. Both arrays must be non-empty.
    ''' </summary>
    Private Shared Function FindOverlappingDateRange(arrDates1() As Date, arrDates2() As Date,
                                                     ByRef dDateMin As Date, ByRef dDateMax As Date) As Boolean
        Dim date1Min As Date = arrDates1(0)
        Dim date1Max As Date = arrDates1(arrDates1.Length - 1)
        Dim date2Min As Date = arrDates2(0)
        Dim date2Max As Date = arrDates2(arrDates2.Length - 1)

        If date2Min < date1Min Then
            dDateMin = date1Min
        Else
            dDateMin = date2Min
        End If
        If date2Max > date1Max Then
            dDateMax = date1Max
        Else
            dDateMax = date2Max
        End If
        ' Disjoint spans, such as day 10 to 20 against day 30 to 40, leave dDateMax before
        ' dDateMin, and the function reports False.
        If dDateMax < dDateMin Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Fills afReferenceClose with one value per oDP record: reference closes on shared dates and
    ''' FLT_FLOOR outside the overlap. On entry, nNumRec must hold the number of oDP records to
    ''' scan. On return, nOffset holds what oDP.FindRecordByDate gives for the start of the overlap,
    ''' and nNumRec holds the number of records from nOffset to the end of the overlap.
    ''' </summary>
    Private Shared Function GetCloseArrays(ByVal oDP As CNSDPBase, ByVal oReferenceSymbol As CNSDPBase,
                                           ByRef afReferenceClose() As Single, ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean

        'adjust the reference symbol array to be same size as originl symbol
        ReDim afReferenceClose(oDP.NumRec - 1)
        Dim dMinDate, dMaxDate As Date

        Dim nRef As Integer
        Dim i As Integer

        ' Without a shared date range nothing is copied. By then afReferenceClose has already been
        ' reallocated, so it holds only zeros.
        If FindOverlappingDateRange(oDP.ArrDate, oReferenceSymbol.ArrDate, dMinDate, dMaxDate) = False Then Return False
        ' The overlap's first date is looked up in oDP. The index found is later subtracted from
        ' the loop position to turn it into a count.
        nOffset = oDP.FindRecordByDate(dMinDate)

        For i = 0 To nNumRec - 1
            ' A record inside the span takes the reference close for exactly the same date. If the
            ' reference has no bar on that date, the element keeps the 0 from the reallocation.
            ' This And evaluates both comparisons.
            If oDP.Date(i) >= dMinDate And oDP.Date(i) <= dMaxDate Then
                nRef = oReferenceSymbol.FindRecordByDate(oDP.Date(i))
                If nRef >= 0 Then
                    afReferenceClose(i) = oReferenceSymbol.Close(nRef)
                End If
            Else
                ' Records before the span, and the first record after it, are marked FLT_FLOOR so
                ' that CleanData or callers can treat them as missing.
                afReferenceClose(i) = FLT_FLOOR
                ' Because the dates ascend, the first record past dMaxDate ends the scan. For
                ' example, with 100 records and an overlap starting at record 20, reaching record
                ' 80 beyond the span returns nNumRec = 60. Elements after that record stay at 0.
                If oDP.Date(i) > dMaxDate Then
                    nNumRec = i - nOffset
                    Return True
                End If
            End If
        Next
        ' When the overlap runs to the last scanned record, the For loop exits with i equal to the
        ' entry value of nNumRec, so 100 records with nOffset 20 give 80.
        nNumRec = i - nOffset
        Return True

    End Function
    ''' <summary>
    ''' Replaces FLT_FLOOR markers with 0 in place, through the two-argument overload.
    ''' </summary>
    Public Shared Function CleanData(ByVal afIndicator() As Single) As Boolean
        Return CleanData(afIndicator, False)
    End Function
    ''' <summary>
    ''' Rewrites FLT_FLOOR markers in place, so the caller's array elements change. With
    ''' bUsePrevisousValue set, a marker takes the previous element. Because the scan runs forward,
    ''' a run of markers all take the last real value: {5, FLT_FLOOR, FLT_FLOOR} becomes {5, 5, 5}.
    ''' A marker at index 0, or any marker when the flag is off, becomes 0. The result is True only
    ''' if at least one element was not a marker, so Nothing, an empty array or an all-marker array
    ''' give False.
    ''' </summary>
    Public Shared Function CleanData(ByVal afIndicator() As Single, ByVal bUsePrevisousValue As Boolean) As Boolean
        Dim i As Integer
        Dim bRet As Boolean
        If afIndicator Is Nothing Then Return False
        For i = 0 To afIndicator.Length - 1
            If afIndicator(i) = FLT_FLOOR Then
                If bUsePrevisousValue AndAlso i > 0 Then
                    afIndicator(i) = afIndicator(i - 1)
                Else
                    afIndicator(i) = 0
                End If
            Else
                bRet = True
            End If
        Next
        Return bRet
    End Function
#End Region

#Region "SUMMATION"
    ''' <summary>
    ''' Moving sum over nPeriods bars. For each bar i at least nPeriods - 1 past nStartBar,
    ''' afSummation(i) receives the total of afData(i - nPeriods + 1) through afData(i). Earlier
    ''' bars in the range, and every index outside it, keep what the output already held, or zero
    ''' for newly added space. afData must have elements up to nEndBar.
    ''' </summary>
    Public Overrides Function indSummation(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByVal nPeriods As Integer _
            , ByRef afData() As Single _
            , ByRef afSummation() As Single) As Boolean
        '
        'Dimension variables
        '
        '  afSummation()      - Summation
        '  afData() - Underlying data array
        '
        Dim i As Integer '   - Counter
        ' Running total of the current window. Between iterations it carries only the most recent
        ' nPeriods - 1 values.
        Dim f As Single '   - Sum

        'Allocate memory for

        ReDim Preserve afSummation(nEndBar)

        'Initialize variables
        indSummation = False
        f = 0.0F

        '
        '*****************************************************************
        '
        '   Generate Summation Array
        '
        '*****************************************************************
        '
        If nStartBar < 0 Or nStartBar > nEndBar Then
            ' An inverted or negative range is rejected here with the False set above. afSummation
            ' has already been resized to nEndBar before these checks run.
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        ElseIf nPeriods <= 0 Then
            Exit Function
        Else

            '
            '**************************************
            '
            '   Calculate Summation
            '
            '**************************************
            '

            For i = nStartBar To nEndBar
                '
                '**************************************
                '
                '   Calculate Summations up to nPeriods
                '
                '**************************************
                '
                f += afData(i)
                '
                '**************************************
                '
                '   Calculate Summations from nPeriods
                '   Update the prior datum by the new datum
                '
                '**************************************
                '
                If i >= nStartBar + nPeriods - 1 Then
                    ' Once the window is full, its total is stored and the oldest value is
                    ' removed, so the next addition completes the next window. Data 1, 2, 3, 4
                    ' with nPeriods 3 from bar 0 stores 6 at bar 2, leaving 5, and then stores 9
                    ' at bar 3.
                    afSummation(i) = f
                    f -= afData(i - (nPeriods - 1))
                End If

            Next i

            '
            '******************************************
            '
            '   Successful Completions
            '
            '******************************************
            '
            indSummation = True

        End If

    End Function
#End Region

#Region "CUMULATIVE SUM"

    ''' <summary>
    ''' Running total from nStartBar: afCumuSum(i) is the sum of afData(nStartBar) through
    ''' afData(i), so data 2, 5, 1 gives 2, 7, 8. Indexes below nStartBar are neither written nor
    ''' included in the sum.
    ''' </summary>
    Public Overrides Function indCumulativeSum(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afCumuSum() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            ' Here the range checks come before the resize, so a rejected call leaves afCumuSum
            ' unchanged and returns the default False.
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afCumuSum(nEndBar)

        'Initialize variables


        indCumulativeSum = False
        ' The first element seeds the total. The loop then adds one element per bar to the
        ' previous output slot.
        afCumuSum(nStartBar) = afData(nStartBar)
        '
        '*****************************************************************
        '
        '   Generate CumuSum Array
        '
        '*****************************************************************
        '

        For i = nStartBar + 1 To nEndBar
            afCumuSum(i) = afCumuSum(i - 1) + afData(i)
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indCumulativeSum = True

    End Function
#End Region

#Region "FRACTIONAL PORTION"

    Public Overrides Function indFracPortion(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afFraction() As Single) As Boolean
        '
        'Dimension variables
        '
        '  FRAC()() - Fractional array
        '
        Dim i As Integer '   - Counter

        'Allocate memory for


        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If

        ReDim Preserve afFraction(nEndBar)

        'Initialize variables

        indFracPortion = False
        '
        '*****************************************************************
        '
        '   Return Fraction of Data
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' VB Mod on a Single keeps the sign of the dividend, so 3.25 gives 0.25 and -2.75
            ' gives -0.75. Whole numbers give 0.
            afFraction(i) = afData(i) Mod 1.0F
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indFracPortion = True

    End Function

#End Region

#Region "INTEGER OPERATION"
    ''' <summary>
    ''' Writes the whole-number part of each element in the range into an Integer array, using the
    ''' same range checks and Preserve resize as the other routines.
    ''' </summary>
    Public Overrides Function indInteger(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData() As Single _
                , ByRef anInteger() As Integer) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for


        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If

        ReDim Preserve anInteger(nEndBar)

        'Initialize variables

        indInteger = False
        '
        '*****************************************************************
        '
        '   Return Fraction of Data
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Fix truncates toward zero, so 2.7 gives 2 and -2.7 gives -2, where Int would give
            ' -3. The Single result is then converted to Integer, and a value outside the Integer
            ' range raises an OverflowException.
            anInteger(i) = Fix(afData(i))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indInteger = True

    End Function
#End Region

#Region "MATH CALCULATION"
    '--------------------------------------------------------------------------------
    'Natural logarithm
    '--------------------------------------------------------------------------------
    Public Overrides Function indLog(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afLog() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afLog(nEndBar)

        'Initialize variables

        indLog = False
        '
        '*****************************************************************
        '
        '   Return Natural Logarithm of each data element
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Math.Log is the natural logarithm, computed in Double and narrowed to Single. An
            ' input of 0 gives negative infinity and a negative input gives NaN; both are stored
            ' as they are.
            afLog(i) = CSng(Log(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indLog = True

    End Function
    '--------------------------------------------------------------------------------
    'Absolute value
    '--------------------------------------------------------------------------------
    Public Overrides Function indAbsoluteValue(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afAbsolute() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afAbsolute(nEndBar)

        'Initialize variables

        indAbsoluteValue = False
        '
        '*****************************************************************
        '
        '   Return Absolute value  of each data element
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Only the magnitude is kept: -3.5 gives 3.5, and NaN stays NaN.
            afAbsolute(i) = Abs(afData(i))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indAbsoluteValue = True

    End Function
    '--------------------------------------------------------------------------------
    'Exponential(e raised to the x power)
    '--------------------------------------------------------------------------------
    Public Overrides Function indExponential(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afExp() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afExp(nEndBar)

        'Initialize variables

        indExponential = False
        '
        '*****************************************************************
        '
        '   Return Exponential value  of each data element
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' e to the power of x is computed in Double and narrowed to Single. Inputs above about
            ' 88.7 exceed Single's range and become positive infinity, and large negative inputs
            ' give 0.
            afExp(i) = CSng(Exp(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indExponential = True

    End Function
    '--------------------------------------------------------------------------------
    'Raise each element of the array to the given power
    '--------------------------------------------------------------------------------
    Public Overrides Function indRaiseToPower(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByVal dblPow As Double _
            , ByRef afData() As Single _
            , ByRef afResult() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for


        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afResult(nEndBar)

        'Initialize variables

        indRaiseToPower = False
        '
        '*****************************************************************
        '
        '   Return the array to the given power
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' A negative base with an exponent whose remainder mod 1 is non-zero, such as -8 ^
            ' 1.5, is written as FLT_FLOOR.
            If Sign(afData(i)) = -1 And dblPow Mod 1 <> 0 Then
                ' The sign test above throws ArithmeticException when an element is NaN, so a NaN
                ' element never reaches either branch.
                afResult(i) = FLT_FLOOR
            Else
                ' Every other case uses VB's ^ in Double. A negative base with a whole exponent
                ' keeps its sign pattern, so -2 ^ 3 gives -8, and a zero base with a negative
                ' exponent gives infinity.
                afResult(i) = CSng(afData(i) ^ dblPow)
            End If
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indRaiseToPower = True

    End Function
    '--------------------------------------------------------------------------------
    'Round each element to the nearest integer
    '--------------------------------------------------------------------------------
    Public Overrides Function indRoundTheArray(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afRound() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter


        ' afData must not be Nothing, because the loop bound below reads its upper bound with
        ' UBound.
        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If

        ' The loop writes nothing at indexes past the end of afData, even when nEndBar is larger,
        ' so those output slots keep their previous or zero values.
        ReDim Preserve afRound(nEndBar)

        'Initialize variables

        indRoundTheArray = False
        '
        '*****************************************************************
        '
        '   Return the array rounded to the nearest integer
        '
        '*****************************************************************
        '

        For i = nStartBar To Min(UBound(afData), nEndBar)
            ' Math.Round rounds halves to even: 2.5 gives 2 and 3.5 gives 4. The loop runs from
            ' nStartBar up to the smaller of afData's last index and nEndBar.
            afRound(i) = Math.Round(afData(i))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indRoundTheArray = True

    End Function
    '--------------------------------------------------------------------------------
    'The Midpoint indicator calculates the midpoint from the Highest High price 
    'and Lowest Low in the given array to which the indicator is applied.
    '--------------------------------------------------------------------------------
    Public Overrides Function indMidPoint(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByVal nPeriods As Integer _
            , ByRef afData() As Single _
            , ByRef afMid() As Single) As Boolean

        ' Work arrays for the rolling highest high and lowest low. They are local, so every call
        ' builds them afresh.
        Dim afHigh() As Single
        Dim afLow() As Single

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        ElseIf nPeriods <= 0 Then
            Exit Function
        End If

        ' ReDim Preserve on an array that is still Nothing just allocates it, so all three arrays
        ' reach index nEndBar.
        ReDim Preserve afMid(nEndBar)
        ReDim Preserve afHigh(nEndBar)
        ReDim Preserve afLow(nEndBar)

        indMidPoint = False

        ' Both helpers receive the start bar and a bar count rather than an end index: bars 5
        ' through 14 pass 10. Because And does not short-circuit, both calls always run even when
        ' the first one fails.
        If indHighestHigh(nStartBar, nEndBar - nStartBar + 1, afData, nPeriods, afHigh) = True And
            indLowestLow(nStartBar, nEndBar - nStartBar + 1, afData, nPeriods, afLow) = True Then

            Dim i As Integer

            For i = nStartBar To nEndBar
                ' Bars before the first full window get 0. From nStartBar + nPeriods - 1 onward,
                ' the midpoint lies halfway between the window's extremes: high 12 and low 8 give
                ' 8 + 4/2 = 10.
                If i >= nStartBar + nPeriods - 1 Then
                    afMid(i) = afLow(i) + (afHigh(i) - afLow(i)) / 2
                Else
                    afMid(i) = 0
                End If
            Next i

            indMidPoint = True
        Else
            indMidPoint = False
        End If
    End Function
    '--------------------------------------------------------------------------------
    'Negate the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indNegateTheArray(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afNeg() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afNeg(nEndBar)

        'Initialize variables

        indNegateTheArray = False
        '
        '*****************************************************************
        '
        '   Return the array negated
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            afNeg(i) = -afData(i)
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indNegateTheArray = True

    End Function
    '--------------------------------------------------------------------------------
    'Square root of the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indSquareRoot(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afSqRoot() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afSqRoot(nEndBar)

        'Initialize variables

        indSquareRoot = False
        '
        '*****************************************************************
        '
        '   Return the square root of each data element
        '   Sqrt of Zero or Negative will be returned as zero
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Only strictly positive elements are rooted. Math.Sign throws ArithmeticException for
            ' NaN, so a NaN element raises an exception instead of producing 0.
            If (Sign(afData(i)) = 1) Then
                afSqRoot(i) = CSng(Math.Sqrt(afData(i)))
            Else
                afSqRoot(i) = 0
            End If
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indSquareRoot = True

    End Function
    '--------------------------------------------------------------------------------
    'Apply Sine transformation to the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indSine(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afSine() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afSine(nEndBar)

        'Initialize variables

        indSine = False
        '
        '*****************************************************************
        '
        '   Apply sine transformation to the array
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' The input is in radians, so 1.5708 gives about 1 and 3.14159 gives about 0.
            afSine(i) = CSng(Math.Sin(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indSine = True

    End Function
    '--------------------------------------------------------------------------------
    'Apply Cos transformation to the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indCoSine(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afCoSine() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afCoSine(nEndBar)

        'Initialize variables

        indCoSine = False
        '
        '*****************************************************************
        '
        '   Apply COS transformation to the array
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' The input is in radians, so 0 gives 1 and 3.14159 gives about -1.
            afCoSine(i) = CSng(Math.Cos(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indCoSine = True

    End Function
    '--------------------------------------------------------------------------------
    'Apply Tan transformation to the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indTan(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afTan() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afTan(nEndBar)

        'Initialize variables

        indTan = False
        '
        '*****************************************************************
        '
        '   Apply TAN transformation to the array
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' The input is in radians. Near odd multiples of pi/2 the result grows very large in
            ' magnitude: 1.5707 gives roughly 10,000.
            afTan(i) = CSng(Math.Tan(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indTan = True

    End Function
    '--------------------------------------------------------------------------------
    'Add two arrays
    '--------------------------------------------------------------------------------
    Public Overrides Function indAddArrays(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData1() As Single _
                , ByRef afData2() As Single _
                , ByRef afAddition() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afAddition(nEndBar)

        'Initialize variables

        indAddArrays = False
        '
        '*****************************************************************
        '
        '   Add two arrays
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Elements are paired by index, so both inputs must reach nEndBar and share the same
            ' bar alignment. FLT_FLOOR markers get no special handling and are added like any
            ' other number.
            afAddition(i) = afData1(i) + afData2(i)
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indAddArrays = True

    End Function
    '--------------------------------------------------------------------------------
    'Detract two arrays
    '--------------------------------------------------------------------------------
    Public Overrides Function indSubtractArrays(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData1() As Single _
                , ByRef afData2() As Single _
                , ByRef afSubtract() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afSubtract(nEndBar)

        'Initialize variables


        indSubtractArrays = False
        '
        '*****************************************************************
        '
        '   Subtract two arrays
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' The result is afData1 minus afData2, so 10 and 4 give 6; swapping the arguments
            ' flips the sign.
            afSubtract(i) = afData1(i) - afData2(i)
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indSubtractArrays = True

    End Function
    '--------------------------------------------------------------------------------
    'Multiply two arrays
    '--------------------------------------------------------------------------------
    Public Overrides Function indMultiplyArrays(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData1() As Single _
                , ByRef afData2() As Single _
                , ByRef afMultiply() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afMultiply(nEndBar)

        'Initialize variables

        indMultiplyArrays = False
        '
        '*****************************************************************
        '
        '   Multiply two arrays
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Single products beyond the type's range become infinity rather than raising an
            ' exception.
            afMultiply(i) = afData1(i) * afData2(i)
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indMultiplyArrays = True

    End Function
    '--------------------------------------------------------------------------------
    'Divide two arrays
    '--------------------------------------------------------------------------------
    Public Overrides Function indDivideArrays(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData1() As Single _
                , ByRef afData2() As Single _
                , ByRef afDivide() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afDivide(nEndBar)

        'Initialize variables

        indDivideArrays = False
        '
        '*****************************************************************
        '
        '   Divide two arrays
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' 23-9-96 added protection against div by zero
            'The Divide indicator will return zero if there is a Divide by Zero exception.
            If (afData2(i) = 0) Then 'if demoninator = 0 then it is a div by zero error
                afDivide(i) = 0
            Else
                ' Any non-zero denominator divides normally, so 7 and 2 give 3.5. A NaN
                ' denominator does not equal 0, so it yields NaN here.
                afDivide(i) = afData1(i) / afData2(i)
            End If
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indDivideArrays = True

    End Function
    '--------------------------------------------------------------------------------
    'Remainder of two arrays
    '--------------------------------------------------------------------------------
    Public Overrides Function indRemainder(
                ByVal nStartBar As Integer _
                , ByVal nEndBar As Integer _
                , ByRef afData1() As Single _
                , ByRef afData2() As Single _
                , ByRef afMod() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afMod(nEndBar)

        'Initialize variables

        indRemainder = False
        '
        '*****************************************************************
        '
        '   Remainder of two arrays
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' 23-9-96 added protection against div by zero
            If afData2(i) = 0 Then
                afMod(i) = 0
            Else
                ' Mod keeps the sign of afData1: 7.5 Mod 2 gives 1.5 and -7 Mod 3 gives -1.
                afMod(i) = afData1(i) Mod afData2(i)
            End If
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indRemainder = True

    End Function
    '--------------------------------------------------------------------------------
    'Find the mode in each nPeriods period of the data
    '--------------------------------------------------------------------------------
    Public Overrides Function indMode(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByVal nPeriods As Integer _
            , ByVal nType As Integer _
            , ByRef afData() As Single _
            , ByRef afMode() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim nCtr As Integer ' - Outer counter
        Dim nCt2 As Integer ' - Inner counter
        Dim nMaxf As Integer ' - # freq of the Mode
        Dim nFrq As Integer ' - Running frequency
        Dim nIdx As Integer ' - Index into lowest array value for period
        Dim dblM1 As Single ' - Dialup compare 1
        Dim dblM2 As Single ' - ............. 2
        ' adummy keeps an unsorted copy of afData. Each window is sorted in place inside afData
        ' and must be put back before the next, overlapping window is sorted.
        Dim adummy() As Single
        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        ElseIf nPeriods <= 0 Then
            Exit Function
        End If
        ' The output is sized to cover every index of afData regardless of the bar range, and it
        ' is resized before nType is checked.
        ReDim Preserve afMode(UBound(afData))
        ReDim Preserve adummy(UBound(afData))

        'Initialize variables
        indMode = False
        ' nType chooses the tie rule: 1 keeps the largest of equally frequent values and -1 keeps
        ' the smallest. Any other value returns False.
        If nType <> 1 And nType <> -1 Then Exit Function
        '
        'Initialize Throwaway array
        '
        For nCt2 = LBound(afData) To UBound(afData)
            adummy(nCt2) = afData(nCt2)
        Next nCt2
        '
        '******************************************************
        '
        'Find the mode in each nPeriods period of the data
        '
        '******************************************************
        '
        For nCtr = nStartBar To nEndBar - nPeriods + 1
            '
            'Sort array into ascending order
            '
            System.Array.Sort(afData, nCtr, nPeriods)
            '
            'Initialize Mode, Max Frequency, Current Frequency, Index
            '
            nIdx = nCtr
            ' Each window spans afData(nCtr) to afData(nCtr + nPeriods - 1), already sorted
            ' ascending, and its mode goes to the window's last index. Windows start at nStartBar
            ' and stop once a window ends at nEndBar. The scan walks runs of equal values: nIdx
            ' marks the start of the current run and nFrq counts its length.
            nFrq = 1
            ' nMaxf starts at 0, so the first completed run always becomes the provisional mode.
            nMaxf = 0
            For nCt2 = nCtr + 1 To nCtr + nPeriods - 1
                If afData(nCt2) = afData(nIdx) Then
                    nFrq = nFrq + 1
                Else ' .......... Since a numerical change has occurred
                    ' .......... it's time to decide if this number
                    ' .......... is the Mode
                    If (nFrq > nMaxf) Then
                        ' A strictly longer run replaces the mode. With nType -1 an equal run
                        ' leaves the earlier, smaller value in place.
                        afMode(nCtr + nPeriods - 1) = afData(nIdx)
                        nMaxf = nFrq
                    ElseIf (nFrq = nMaxf And nType = 1) Then
                        ' On a tie with nType 1, the stored mode is compared with the current
                        ' value. Because the window is sorted ascending, the later value is the
                        ' larger one.
                        dblM1 = afMode(nCtr + nPeriods - 1)
                        dblM2 = afData(nIdx)
                        afMode(nCtr + nPeriods - 1) = Math.Max(dblM1, dblM2)
                    End If
                    ' The differing value starts a new run at its own index.
                    nIdx = nCt2
                    nFrq = 1 ' .......... It's time to start anew
                End If
            Next nCt2
            '
            'Final loop thru
            '
            If nFrq > nMaxf Then
                ' The last run has no following value to trigger the comparison, so it is checked
                ' here. For example, window {3, 1, 3, 2, 2} sorts to {1, 2, 2, 3, 3}: run 1 sets
                ' mode 1, run 2 of length 2 sets mode 2, and the final run 3 ties at 2, giving 3
                ' with nType 1 and 2 with nType -1.
                afMode(nCtr + nPeriods - 1) = afData(nIdx)
            ElseIf nFrq = nMaxf And nType = 1 Then
                dblM1 = afMode(nCtr + nPeriods - 1)
                dblM2 = afData(nIdx)
                afMode(nCtr + nPeriods - 1) = Math.Max(dblM1, dblM2)
            End If
            '
            'Return data to original order
            '
            For nCt2 = nCtr To nCtr + nPeriods - 1
                ' Only the sorted window needs restoring. afData is ByRef, so once the loop ends
                ' the caller sees its original order again.
                afData(nCt2) = adummy(nCt2)
            Next nCt2
        Next nCtr

        ' Indexes before the first window's end are left as they were. When nEndBar - nPeriods + 1
        ' is below nStartBar, no window runs and True is still returned.
        indMode = True

    End Function
    '--------------------------------------------------------------------------------
    'Inverse Cosine of the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indACoSine(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afACoSine() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afACoSine(nEndBar)

        'Initialize variables

        indACoSine = False
        '
        '*****************************************************************
        '
        '   Inverse cosine transformation
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Acos accepts -1 to 1 and returns radians from 0 to pi. An input outside that range,
            ' such as 1.5, gives NaN.
            afACoSine(i) = CSng(Math.Acos(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indACoSine = True

    End Function
    '--------------------------------------------------------------------------------
    'Inverse Sine of the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indASine(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afASine() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afASine(nEndBar)

        'Initialize variables

        indASine = False
        '
        '*****************************************************************
        '
        '   Inverse sine transformation
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Asin returns radians from -pi/2 to pi/2. Inputs outside -1 to 1 give NaN.
            afASine(i) = CSng(Math.Asin(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indASine = True

    End Function
    '--------------------------------------------------------------------------------
    'Inverse Tan of the array
    '--------------------------------------------------------------------------------
    Public Overrides Function indATan(
            ByVal nStartBar As Integer _
            , ByVal nEndBar As Integer _
            , ByRef afData() As Single _
            , ByRef afATan() As Single) As Boolean
        '
        'Dimension variables
        '
        Dim i As Integer '   - Counter

        'Allocate memory for

        If nStartBar < 0 Or nStartBar > nEndBar Then
            Exit Function
        ElseIf nEndBar < 0 Then
            Exit Function
        End If
        ReDim Preserve afATan(nEndBar)

        'Initialize variables

        indATan = False
        '
        '*****************************************************************
        '
        '   Inverse Tan transformation
        '
        '*****************************************************************
        '

        For i = nStartBar To nEndBar
            ' Atan accepts any value and returns radians strictly between -pi/2 and pi/2; 1 gives
            ' about 0.785.
            afATan(i) = CSng(Math.Atan(afData(i)))
        Next i

        '
        '******************************************
        '
        '   Successful Completions
        '
        '******************************************
        '
        indATan = True
    End Function

#End Region
#End Region
End Class
