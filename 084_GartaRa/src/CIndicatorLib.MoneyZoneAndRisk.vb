Imports PelviLix
Imports CallaRo

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region " Indicators "

#Region " Trig Indicators "

    ' Date:         2/16/01
    ' Purpose:      Calculate ATan2
    ' Inputs:       nStartBar - Record to start calculations
    '               nEndBar - Last record to calculate
    '               afData1 - First input data array
    '               afData2 - Second input data array
    ' Outputs:      afATan2 - Result
    ' Assumptions:  
    ' Calculations: Make calls to the Math library function ATan2, found in the
    '               System namespace

    Public Overrides Function indATan2(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
        Dim lRec As Integer

        indATan2 = False

        ' First validate our input parameters
        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function

        If nEndBar >= 0 Then
            ' Resize array
            ReDim Preserve afATan2(nEndBar)

            indATan2 = False

            ' Records before nStartBar keep their earlier values through the Preserve resize, and
            ' entries past nEndBar are dropped.
            For lRec = nStartBar To nEndBar
                ' Atan2 takes afData1 as y and afData2 as x and returns radians from -π to π, so
                ' (1, 1) gives about 0.785. Both inputs must reach nEndBar.
                afATan2(lRec) = System.Math.Atan2(afData1(lRec), afData2(lRec))
            Next

            indATan2 = True
        End If

    End Function


    ' Date:         2/16/01
    ' Purpose:      Calculate CoSineH
    ' Inputs:       nStartBar - Record to start calculations
    '               nEndBar - Last record to calculate
    '               afData - Input data array
    ' Outputs:      afCoSineH - Result
    ' Assumptions:  
    ' Calculations: Make calls to the Math library function cosh, found in the
    '               System namespace

    Public Overrides Function indCoSineH(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
        Dim lRec As Integer

        indCoSineH = False

        ' First validate our input parameters
        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function

        If nEndBar >= 0 Then
            ' Resize array
            ReDim Preserve afCoSineH(nEndBar)

            indCoSineH = False

            For lRec = nStartBar To nEndBar
                ' Cosh grows fast, and inputs beyond about 89 in size give infinity when stored as
                ' Single.
                afCoSineH(lRec) = System.Math.Cosh(afData(lRec))
            Next

            indCoSineH = True
        End If

    End Function


    ' Date:         05/25/10
    ' Purpose:      Calculate SineH
    ' Inputs:       nStartBar - Record to start calculations
    '               nEndBar - Last record to calculate
    '               afData - Input data array
    ' Outputs:      afSineH - Result
    ' Assumptions:  
    ' Calculations: Make calls to the Math library function sinh, found in the
    '               System namespace

    Public Overrides Function indSineH(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
        Dim lRec As Integer

        indSineH = False

        ' First validate our input parameters
        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function

        If nEndBar >= 0 Then
            ' Resize array
            ReDim Preserve afSineH(nEndBar)

            indSineH = False

            For lRec = nStartBar To nEndBar
                ' Sinh overflows Single beyond about 89, to infinity above and negative infinity
                ' below.
                afSineH(lRec) = System.Math.Sinh(afData(lRec))
            Next

            indSineH = True
        End If

    End Function


    ' Date:         2/16/01
    ' Purpose:      Calculate TanH
    ' Inputs:       nStartBar - Record to start calculations
    '               nEndBar - Last record to calculate
    '               afData - Input data array
    ' Outputs:      afTanH - Result
    ' Assumptions:  
    ' Calculations: Make calls to the Math library function tanh, found in the
    '               System namespace

    Public Overrides Function indTanH(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
        Dim lRec As Integer

        indTanH = False

        ' First validate our input parameters
        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function

        If nEndBar >= 0 Then
            ' Resize array
            ReDim Preserve afTanH(nEndBar)

            indTanH = False

            For lRec = nStartBar To nEndBar
                afTanH(lRec) = System.Math.Tanh(afData(lRec))
            Next

            indTanH = True
        End If

    End Function


#End Region

#Region " Math Indicators "

    ' Date:         2/16/01
    ' Purpose:      Calculate Log10
    ' Inputs:       nStartBar - Record to start calculations
    '               nEndBar - Last record to calculate
    '               afData - Input data array
    ' Outputs:      afLog10 - Result
    ' Assumptions:  
    ' Calculations: Make calls to the Math library function log10, found in the
    '               System namespace

    Public Overrides Function indLog10(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByRef afData() As Single, ByRef afLog10() As Single) As Boolean
        Dim lRec As Integer

        indLog10 = False

        ' First validate our input parameters
        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function

        If nEndBar >= 0 Then
            ' Resize array
            ReDim Preserve afLog10(nEndBar)

            indLog10 = False

            For lRec = nStartBar To nEndBar
                ' Log10 gives negative infinity for 0 and NaN for negative input.
                afLog10(lRec) = System.Math.Log10(afData(lRec))
            Next

            indLog10 = True
        End If

    End Function

#End Region

#Region " Money Zone Indicators "

    ' Purpose:      Calculate Market Profile data for the given indices, tpo scale, and tpo increment.
    ' Inputs:       nStartRec - Record to start calculations
    '               nEndRec - Last record to calculate
    '               afTPOPriceScale - Scale for market profile data
    ' Outputs:      afTPOCount - Market profile data array
    ' Assumptions:  
    ' Notes:

    Public Overrides Function indMoneyZoneData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOCount() As Single, ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean
        Dim nTPOSum As Integer

        If nStartRec < 0 Or nEndRec < 0 Then Exit Function
        If nStartRec > nEndRec Then Exit Function
        If oDP Is Nothing Then Exit Function
        If oDP.NumRec <= 0 Then Exit Function
        If afTPOPriceScale Is Nothing Then Exit Function
        ' The value area needs the counts and the Point of Control, so it is built only when the
        ' profile succeeded.
        If CalculateMarketProfile(oDP, nStartRec, nEndRec, afTPOPriceScale, fPointOfControl, afTPOCount, nPOCIndex, nTPOSum) Then
            CalculateValueArea(afTPOPriceScale, afTPOCount, nPOCIndex, nTPOSum, fValueAreaLow, fValueAreaHigh, nValueAreaLowIndex, nValueAreaHighIndex)
            Return True
        End If
        Return False
    End Function

    ' PURPOSE:      Calculate Market Profile volume data for the given indices, tpo scale, and tpo increment.
    '               This function calculates the same values as indMoneyZoneData, except that it does so 
    '               using volume instead of TPOs.
    ' INPUTS:       oDP - Source data
    '               nStartRec, nEndRec - Range of records of source data to use in calculation
    '               afTPOPriceScale - Array of data property values (units) whose index is used to access the
    '                                 TPOVolume bucket array
    ' OUTPUTS:      afTPOVolume - Market volume profile data array
    '               fMaxVolumePrice - Price within market volume profile with greatest volume
    '               nMVPIndex - Index into market volume profile data corresponding to maximum volume
    '               fMaxVolume - Greatest volume within the profile
    ' ASSUMPTIONS:  
    ' NOTES:
    ' MODIFICATIONS:
    Public Overrides Function indMoneyZoneVolumeData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOVolume() As Single, ByRef fMaxVolumePrice As Single, ByRef nMVPIndex As Integer, ByRef fMaxVolume As Single) As Boolean
        If nStartRec < 0 Or nEndRec < 0 Then Exit Function
        If nStartRec > nEndRec Then Exit Function
        If oDP Is Nothing Then Exit Function
        If oDP.NumRec <= 0 Then Exit Function
        If afTPOPriceScale Is Nothing Then Exit Function

        Return CalculateVolumeProfile(oDP, nStartRec, nEndRec, afTPOPriceScale, fMaxVolumePrice, afTPOVolume, nMVPIndex, fMaxVolume)
    End Function

    ' Purpose:      Calculate the scale for market profile data for a money zone calculation.
    ' Inputs:       nStartRec - Record to start calculations
    '               nEndRec - Last record to calculate
    '               fTPOIncrement - Width in Data Property's current units of each TPO.
    '               nUnit - Units of fTPOIncrement
    ' Outputs:      afTPOPriceScale - Scale array for market profile data
    ' Assumptions:  
    ' Notes: Calculate a range of prices over which we will accumulate TPO counts.
    ' The subrange of data indicated by [nStartRec, nEndRec] determines the range
    ' of prices used to set the boundaries of the mapped range.

    Public Overrides Function indMoneyZoneScale(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit, ByRef afTPOPriceScale() As Single) As Boolean
        Dim adCloses() As Single
        Dim adHighs() As Single
        Dim adLows() As Single
        Dim fMax As Single
        Dim fMin As Single
        Dim fTPOHeight As Single
        Dim fProfileCenter As Single
        Dim iTPOSum As Integer
        Dim iTPOIndex As Integer

        If nStartRec < 0 Or nEndRec < 0 Then Exit Function
        If nStartRec > nEndRec Then Exit Function
        If oDP Is Nothing Then Exit Function
        If oDP.NumRec <= 0 Then Exit Function
        adHighs = oDP.ArrHigh
        adLows = oDP.ArrLow
        adCloses = oDP.ArrClose
        ' In Bars mode fTPOHeight stays 0, so CalculateProfileCenter hands back the raw low and
        ' high without rounding them.
        If nUnit <> enuMoneyZoneUnit.Bars Then
            ' Compute the height of a TPO, then verify that it is reasonable.
            fTPOHeight = CalculateTPOSize(oDP, nStartRec, fTPOIncrement, nUnit)
            If fTPOHeight <= 0 Then Exit Function
        End If

        fProfileCenter = CalculateProfileCenter(adLows, adHighs, nStartRec, nEndRec, _
                                                 fTPOHeight, fMin, fMax)
        Dim fPriceRange As Single
        fPriceRange = fMax - fMin
        If nUnit <> enuMoneyZoneUnit.Bars Then
            ' Cap the profile at 1000 rows. A range of 50 with a height of 0.01 would need 5000
            ' rows, so the height becomes 50 / 1001, about 0.05.
            If fPriceRange / fTPOHeight > 1000 Then
                ' Limit the number of TPOs and widen each one accordingly.
                iTPOSum = 1000
                fTPOHeight = fPriceRange / (iTPOSum + 1)
            Else
                ' Assigning to Integer rounds the row count, with halves going to even.
                iTPOSum = fPriceRange / fTPOHeight
            End If
        Else
            ' The calculation by dividing is not correct in this instance.
            iTPOSum = CInt(fTPOIncrement) - 1
            If iTPOSum > 1000 Then
                iTPOSum = 1000
            End If
            ' In Bars mode fTPOIncrement is the number of rows. An increment of 20 gives iTPOSum
            ' 19, a scale of 20 entries, and a height of one twentieth of the range.
            fTPOHeight = fPriceRange / (iTPOSum + 1)
        End If

        ' A negative count comes only from a Bars increment that rounds to zero. A count of 0
        ' becomes 1, so this method never yields a one-entry scale.
        If iTPOSum < 0 Then Exit Function
        If iTPOSum = 0 Then iTPOSum = 1
        ReDim afTPOPriceScale(iTPOSum)

        ' Now fill in the array of scale values by adding multiples of TPO size
        ' to the minimum price, giving an ordered, evenly-spaced set of values.
        For iTPOIndex = 0 To iTPOSum
            ' Row i sits at fMin plus i heights. Outside Bars mode fMin has already been rounded
            ' to a multiple of the height.
            afTPOPriceScale(iTPOIndex) = fMin + (fTPOHeight * iTPOIndex)
        Next
        Return True
    End Function

    ' PURPOSE:      Determines the first and last record ranges of data to be included in a market profile report.
    ' PARAMETERS:   oDP - The DataProvider containing the data to organize.
    '               nLookback - The user input for lookback value.
    '               nHistorical - The user input for historical value.
    '               nNumRec - The original number of records in the data set used by the calling function.
    ' RETURNS:      nStartRec - Return parameter for the starting record in the data set to proceed.
    '               nEndRec - Return parameter for the last record in the data set to proceed.
    ' Modifications:
    Public Overrides Sub indDetermineMoneyZoneRecordRange(ByVal oDP As CallaRo.COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As CallaRo.enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
        indDetermineMoneyZoneRecordRange2(oDP, nLookback, nHistorical, nNumRec, enuMoneyZoneBoundaries.PeriodBoundaries, nStartRec, nEndRec)
    End Sub

    ' PURPOSE:      Determines the first and last record ranges of data to be included in a market profile report.
    ' PARAMETERS:   oDP - The DataProvider containing the data to organize.
    '               nLookback - The user input for lookback value.
    '               nHistorical - The user input for historical value.
    '               nNumRec - The original number of records in the data set used by the calling function.
    '               nBoundary - The user input for what defines "Period".
    ' RETURNS:      nStartRec - Return parameter for the starting record in the data set to proceed.
    '               nEndRec - Return parameter for the last record in the data set to proceed.
    ' Modifications:
    Public Overrides Sub indDetermineMoneyZoneRecordRange2(ByVal oDP As CallaRo.COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As CallaRo.enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries, ByRef nStartRec As Integer, ByRef nEndRec As Integer)
        Dim adDates() As Date       ' Array of dates.
        Dim nLastRecIndex As Integer  ' Last record in data to be analyzed based on period boundary.

        adDates = CType(oDP, CNSDPBase).ArrDate
        nLastRecIndex = DetermineMoneyZoneEndRec(oDP.TradePeriodPC, adDates, nNumRec, True, nBoundary)

        ' If Historical was set to yes start after the last complete period.
        If nHistorical = enuMoneyZoneHistorical.Yes Then
            ' With Historical set, the profile starts one record after the last period boundary.
            ' Because the end call below then passes False, the profile ends at the last record.
            ' When the boundary is the final record, the start passes the end and the profile
            ' methods reject the range.
            nStartRec = nLastRecIndex + 1
        Else
            ' Otherwise the profile ends at the boundary record and starts nLookback daily bars
            ' back from it.
            nStartRec = DetermineMoneyZoneStartRec(CType(oDP, CNSDPBase).TradePeriod(enuPeriodicity.Daily, 1), adDates, nLastRecIndex, nLookback)
        End If

        ' bComplete is True only when Historical is No.
        nEndRec = DetermineMoneyZoneEndRec(oDP.TradePeriodPC, adDates, nNumRec, nHistorical = enuMoneyZoneHistorical.No, nBoundary)
    End Sub

    ' PURPOSE:      Find the last record of the data to include in the market profile calculations
    ' PARAMETERS:   oTP - An INSTradePeriod for the symbol.
    '               adDates - One-dimensional array with the dates of the data to be mapped.
    '               nNumRec - Number of elements of array.
    '               bComplete - Boolean which indicates whether to use last complete period provided
    '                           there is a complete period in the valid range.
    '               nBoundary - What defines a period.
    ' RETURNS:      The index in the valid range of the last period to include in the profile.
    ' MODIFICATIONS:
    Private Function DetermineMoneyZoneEndRec(ByVal oTP As INSTradePeriodPC, ByVal adDates() As Date, _
                                        ByVal nNumRec As Integer, ByVal bComplete As Boolean, ByVal nBoundary As enuMoneyZoneBoundaries) As Integer
        Dim dEnd As Date            ' End date for profile.
        Dim nIndex As Integer       ' Index location of boundary used for the profile.

        If Not bComplete Then
            ' Without a complete period the profile runs to the last record.
            Return nNumRec - 1
        End If

        ' Determine the date for the last record.
        dEnd = adDates(nNumRec - 1)

        ' Apply period boundaries to the found value.
        If nBoundary = enuMoneyZoneBoundaries.PeriodBoundaries Then
            ' Intraday data snaps to midnight of the last bar's day, and any other periodicity
            ' snaps to the first of its month. A last bar on the 14th at 10:30 gives the 14th at
            ' midnight, or the 1st.
            If oTP.Periodicity = enuPeriodicity.Minutes Then
                dEnd = dEnd.Date
            Else
                dEnd = New Date(dEnd.Year, dEnd.Month, 1)
            End If
        Else
            Select Case nBoundary
                ' PeriodSelection keeps the last bar's own date. Quarter boundaries snap to the
                ' month start, the same as month boundaries.
                Case enuMoneyZoneBoundaries.PeriodSelection
                Case enuMoneyZoneBoundaries.MonthBoundaries, enuMoneyZoneBoundaries.QuarterBoundaries
                    dEnd = New Date(dEnd.Year, dEnd.Month, 1)
            End Select
        End If

        ' If last record is not a boundary (or filtered boundary), adjust for it.
        dEnd = oTP.MakeTradeDate(dEnd)

        ' Locate the record for these values.
        nIndex = Array.BinarySearch(adDates, 0, nNumRec, dEnd)
        ' When the date is absent, BinarySearch returns the complement of the first later record's
        ' index, so Not turns -6 into 5. The first nNumRec dates must be in ascending order.
        If nIndex < 0 Then
            nIndex = Not nIndex
        End If

        ' Ensure that we get a valid index back
        If nIndex > nNumRec - 1 Then
            nIndex = nNumRec - 1
        End If

        If nIndex < 0 Then
            nIndex = 0
        End If

        Return nIndex
    End Function

    ' PURPOSE:      Determine the first record of the data to include in the market profile calculations.
    ' PARAMETERS:   oTPDaily - An INSTradePeriod for daily data.
    '               adDates - Array of date values of all data.
    '               nEndRec - Last record of the data to be profiled.
    '               nLookBack - Number of respective timeframes to use for the start date.
    ' RETURNS:      First index of data to be used in determining the profile.
    ' MODIFICATIONS:
    Private Function DetermineMoneyZoneStartRec(ByVal oTPDaily As INSTradePeriodPC, ByVal adDates() As Date, _
                                                ByVal nEndRec As Integer, ByVal nLookBack As Integer) As Integer
        Dim nIndex As Integer
        Dim dStart As Date

        dStart = adDates(nEndRec)

        dStart = oTPDaily.MakeTradeDate(dStart)
        ' Step back nLookBack - 1 daily bars so the window covers nLookBack days including the end
        ' day. A lookback of 5 starts four days earlier.
        dStart = oTPDaily.DateBarsAfter(dStart, -(nLookBack - 1))

        ' This searches the whole array, not just the first nNumRec dates.
        nIndex = Array.BinarySearch(adDates, dStart)

        If nIndex < 0 Then
            nIndex = Not nIndex
        End If

        ' The start never passes the end. A lookback of 0 steps one day forward and is clamped
        ' back here.
        If nIndex > nEndRec Then
            nIndex = nEndRec
        End If

        Return nIndex
    End Function

    ' Purpose:      Calculate TPO size in price units
    ' Inputs:       nStartRec - Record to start calculations
    '               fTPOIncrement - Width in Data Property's current units of each TPO.
    '               nUnit - Units of fTPOIncrement
    ' Assumptions:  
    ' Notes: Calculate the TPO height in "price" units
    Private Function CalculateTPOSize(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit) As Single
        Dim fTPOHeight As Single

        Select Case nUnit
            Case enuMoneyZoneUnit.PriceUnits
                fTPOHeight = fTPOIncrement
            Case enuMoneyZoneUnit.Ticks
                ' For example, 4 ticks with a tick size of 0.25 give a height of 1.0.
                fTPOHeight = CSng(fTPOIncrement * oDP.TickSize)
            Case enuMoneyZoneUnit.Bars
                ' Not used in this case...
        End Select
        ' A non-positive size is replaced by a tiny positive one so later divisions by it stay
        ' finite. Any price range above 0.0000001 then hits the 1000-row cap in indMoneyZoneScale.
        If fTPOHeight <= 0 Then
            fTPOHeight = 0.0000000001
        End If
        Return fTPOHeight
    End Function

    ' Purpose:      Calculate Market Profile data for the given indices, tpo scale, and tpo increment.
    ' Inputs:       nStartRec - Record to start calculations
    '               nEndRec - Last record to calculate
    '               afPriceScale - Scale for market profile data
    ' Outputs:      afTPOCount - TPO data used for determination of the relationship between the record(s)
    '                            of the data provider and the area(s) contained by the array.
    ' Assumptions: 
    ' Notes: Use TPO count to calculate POC - Point of Control which is the price with
    ' the highest number of TPO in the current range. If there are several prices
    ' with the same count choose the one closest to the profile center.
    Private Function CalculateMarketProfile(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afPriceScale() As Single, ByRef fPointOfControl As Single, ByRef afTPOCount() As Single, ByRef nPOCIndex As Integer, ByRef nTPOSum As Integer) As Boolean
        Dim nQuotientLow As Integer
        Dim nQuotientHigh As Integer
        Dim nIndex As Integer
        Dim nRecIndex As Integer
        Dim afHighs() As Single
        Dim afLows() As Single
        Dim afCloses() As Single
        Dim fMin As Single
        Dim fPriceUnit As Single
        Dim fTPOMin As Single
        Dim fTPOMax As Single
        Dim fProfileCenter As Single
        Dim iTPOMax As Integer
        Dim iMaxLength As Integer

        nPOCIndex = 0
        If afPriceScale Is Nothing Then
            Return False
        End If
        iMaxLength = afPriceScale.Length - 1
        ReDim afTPOCount(iMaxLength)
        ' It is easy to calculate POC in this case so calculate it right away
        ' and exit the function
        If iMaxLength = 0 Then
            fPointOfControl = afPriceScale(0)
            afTPOCount(0) = nEndRec - nStartRec + 1
            nPOCIndex = 0
            nTPOSum = afTPOCount(0)
            Return True
        End If

        afHighs = oDP.ArrHigh()
        afLows = oDP.ArrLow()
        afCloses = oDP.ArrClose()
        fMin = afPriceScale(0)
        ' The row width comes from the first two entries, so the scale must be ascending and
        ' evenly spaced, as indMoneyZoneScale builds it.
        fPriceUnit = afPriceScale(1) - afPriceScale(0)
        If fPriceUnit <= 0 Then
            Return False
        End If
        fProfileCenter = CalculateProfileCenter(afLows, afHighs, nStartRec, nEndRec, _
                                                 fPriceUnit, fTPOMin, fTPOMax)
        For nRecIndex = nStartRec To nEndRec
            ' The offset from the scale bottom is rounded to a whole row and then divided back
            ' into a row index. With fMin 100, a row width of 0.5 and a low of 101.3, the offset
            ' 1.3 rounds to 1.5, which is row 3. Every row from the low row to the high row gets
            ' one TPO for the bar.
            nQuotientLow = DiscretizePriceValue(afLows(nRecIndex) - fMin, fPriceUnit) / fPriceUnit
            nQuotientHigh = DiscretizePriceValue(afHighs(nRecIndex) - fMin, fPriceUnit) / fPriceUnit
            ' The quotients might fall outside the interval (below 0 for the lower
            ' value or above iMaxLength for the upper value) because of inaccuracy
            ' in subtraction or division, so clamp them to the valid range.
            For nIndex = Math.Max(0, nQuotientLow) To Math.Min(nQuotientHigh, _
                                                                    iMaxLength)
                afTPOCount(nIndex) += 1
                ' nTPOSum is only added to here, never reset, so the caller must pass in zero.
                nTPOSum += 1
            Next
        Next
        If iMaxLength <= 0 Then
            Return False
        End If

        ' Get the data for Point Of Control
        For nIndex = 0 To iMaxLength
            ' A higher count always wins. An equal count wins only when its price is nearer the
            ' raw profile center, so counts of 5 at 10 and 12 with a center of 11.8 give a Point
            ' of Control of 12.
            If afTPOCount(nIndex) > iTPOMax OrElse (afTPOCount(nIndex) = iTPOMax AndAlso _
                       Math.Abs(fPointOfControl - fProfileCenter) > Math.Abs(afPriceScale(nIndex) _
                                                   - fProfileCenter)) Then
                fPointOfControl = afPriceScale(nIndex)
                iTPOMax = afTPOCount(nIndex)
                nPOCIndex = nIndex
            End If
        Next
        Return True
    End Function

    ' Purpose:      Calculate Market Profile volume data for the given indices, tpo scale, and tpo increment.
    ' Inputs:       nStartRec - Record to start calculations
    '               nEndRec - Last record to calculate
    '               afPriceScale - Scale for market profile data
    ' Outputs:      afTPOVolume - Market profile data array
    ' Assumptions: 
    ' Notes: This function calculates the same values as CalculateMarketProfile, except that it does
    '        so using volume, instead of TPOs. The volume of each record is spread evenly over the
    '        price range covered by the record.
    Private Function CalculateVolumeProfile(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal _
                                            nEndRec As Integer, ByVal afPriceScale() As Single, ByRef _
                                            fMaxVolumePrice As Single, ByRef afTPOVolume() As Single, ByRef _
                                            nMVPIndex As Integer, ByRef fMaxVolume As Single) As Boolean
        Dim nRecIndex As Integer
        Dim nIndex As Integer
        Dim nQuotientLow As Integer
        Dim nQuotientHigh As Integer
        Dim afVolume() As Single
        Dim afHighs() As Single
        Dim afLows() As Single
        Dim afCloses() As Single
        Dim fMinimum As Single
        Dim fPriceUnit As Single
        Dim iMaxLength As Integer


        If afPriceScale Is Nothing Then
            Return False
        End If
        iMaxLength = afPriceScale.Length - 1
        ReDim afTPOVolume(iMaxLength)
        afVolume = oDP.ArrVolume()

        If iMaxLength = 0 Then
            ' There is only one price range, so all the volume accumulates into it
            ' and there is no need to split the volume.
            fMaxVolumePrice = afPriceScale(0)
            For nRecIndex = nStartRec To nEndRec
                afTPOVolume(0) += afVolume(nRecIndex)
            Next
            nMVPIndex = 0
            Return True
        End If
        afHighs = oDP.ArrHigh()
        afLows = oDP.ArrLow()
        afCloses = oDP.ArrClose()
        fMinimum = afPriceScale(0)
        fPriceUnit = afPriceScale(1) - afPriceScale(0)
        If fPriceUnit <= 0 Then
            Return False
        End If
        ' Now it is the case of ranges. A volume could be spread over more than
        '    one range. fMaxVolume, fMaxVolumePrice And nMVPIndex are determined
        '    in the process of defining the volume data.
        fMaxVolume = 0
        For nRecIndex = nStartRec To nEndRec
            nQuotientLow = DiscretizePriceValue(afLows(nRecIndex) - fMinimum, fPriceUnit) / fPriceUnit
            nQuotientHigh = DiscretizePriceValue(afHighs(nRecIndex) - fMinimum, fPriceUnit) / fPriceUnit

            ' The quotients might fall outside the interval (below 0 for the lower
            ' value or above iMaxLength for the upper value) because of inaccuracy
            ' in subtraction or division, so clamp them to the valid range.
            For nIndex = Math.Max(0, nQuotientLow) To Math.Min(nQuotientHigh, _
                                                                    iMaxLength)
                ' The volume is shared between the number of ranges the record falls within.
                afTPOVolume(nIndex) += afVolume(nRecIndex) / (nQuotientHigh - nQuotientLow + 1)
                ' A row must strictly exceed the current maximum, so on a tie the row that reached
                ' it first is kept. If no row ever exceeds zero, fMaxVolumePrice and nMVPIndex
                ' keep their incoming values.
                If afTPOVolume(nIndex) > fMaxVolume Then
                    fMaxVolume = afTPOVolume(nIndex)
                    fMaxVolumePrice = afPriceScale(nIndex)
                    nMVPIndex = nIndex
                End If
            Next
        Next
        Return True
    End Function

    ' Purpose:      Calculate Value Area
    ' Inputs:       afPriceScale - Scale for market profile data
    '               afTPOCount - TPO counts per price
    '               nPOCIndex - Index of the Point of Control
    '               nTPOSum - Total number of TPOs
    ' Outputs:      fValueAreaLow, fValueAreaHigh - Value area boundaries
    '               nValueAreaLowIndex, nValueAreaHighIndex - Indices of the boundaries
    ' Assumptions:  
    ' Notes: The value area is the range of price around the Control Point
    ' which includes 70% of the TPOs.
    ' Note: The range is extended by the next two prices in the direction
    ' whose next two prices have the higher TPO count.
    Private Sub CalculateValueArea(ByVal afPriceScale() As Single, ByVal afTPOCount() As Single, ByVal nPOCIndex As Integer, ByVal nTPOSum As Integer, ByRef fValueAreaLow As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nValueAreaHighIndex As Integer)
        Dim iTPOTempUp As Integer
        Dim iTPOTempDown As Integer
        Dim iTPOSum As Integer
        Dim iMaxLength As Integer

        iTPOSum = afTPOCount(nPOCIndex)
        iMaxLength = afTPOCount.Length - 1
        nValueAreaHighIndex = nPOCIndex
        nValueAreaLowIndex = nPOCIndex
        ' Grow the area outward from the Point of Control until it holds at least 70% of all TPOs.
        ' With nTPOSum = 100 the loop stops once 70 or more are included.
        While iTPOSum < nTPOSum * 0.7 ' Changes to Value Area
            iTPOTempUp = 0
            If nValueAreaHighIndex + 1 <= iMaxLength Then
                iTPOTempUp = afTPOCount(nValueAreaHighIndex + 1)
            End If
            If nValueAreaHighIndex + 2 <= iMaxLength Then
                iTPOTempUp = iTPOTempUp + CInt(afTPOCount(nValueAreaHighIndex + 2))
            End If

            iTPOTempDown = 0
            If nValueAreaLowIndex >= 1 Then
                iTPOTempDown = afTPOCount(nValueAreaLowIndex - 1)
            End If
            If nValueAreaLowIndex >= 2 Then
                iTPOTempDown = iTPOTempDown + CInt(afTPOCount(nValueAreaLowIndex - 2))
            End If

            ' Each step compares the next two rows above with the next two below and takes the
            ' heavier side, going up on a tie. The whole pair is added, and at an edge only the
            ' one remaining row is added.
            If iTPOTempUp >= iTPOTempDown AndAlso (nValueAreaHighIndex + 1) <= iMaxLength Then
                iTPOSum += iTPOTempUp
                nValueAreaHighIndex += 1
                If nValueAreaHighIndex + 1 <= iMaxLength Then
                    nValueAreaHighIndex += 1
                End If
            ElseIf nValueAreaLowIndex >= 1 Then
                iTPOSum += iTPOTempDown
                nValueAreaLowIndex -= 1
                If nValueAreaLowIndex >= 1 Then
                    nValueAreaLowIndex -= 1
                End If
            Else
                Exit While
            End If
            ' Once both edges are reached there is nothing left to add, so the loop stops even if
            ' 70% was not met.
            If nValueAreaHighIndex >= iMaxLength AndAlso nValueAreaLowIndex <= 0 Then
                Exit While '<- to avoid infinite loop
            End If
        End While
        ' An empty outer row is trimmed on each side. Only one row is dropped, even when the next
        ' row in is empty too.
        If nValueAreaLowIndex >= 0 AndAlso nValueAreaLowIndex < iMaxLength Then
            If afTPOCount(nValueAreaLowIndex) = 0 Then
                nValueAreaLowIndex = nValueAreaLowIndex + 1
            End If
        End If
        If nValueAreaHighIndex > 0 AndAlso nValueAreaHighIndex <= iMaxLength Then
            If afTPOCount(nValueAreaHighIndex) = 0 Then
                nValueAreaHighIndex = nValueAreaHighIndex - 1
            End If
        End If

        fValueAreaLow = afPriceScale(nValueAreaLowIndex)
        fValueAreaHigh = afPriceScale(nValueAreaHighIndex)
    End Sub

    ' Purpose:      Calculates and returns the center of the price movement for this time period.
    ' Inputs:       Calculates and returns Min and Max price values as well.
    Private Function CalculateProfileCenter(ByVal afLow() As Single, ByVal afHigh() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fCellHeight As Single, ByRef fMin As Single, ByRef fMax As Single) As Single
        Dim nIndex As Integer
        fMax = Single.NegativeInfinity
        fMin = Single.PositiveInfinity

        For nIndex = nStartRec To nEndRec
            fMax = Math.Max(fMax, afHigh(nIndex))
            fMin = Math.Min(fMin, afLow(nIndex))
        Next

        Dim fProfileCenter As Single
        ' The center uses the raw low and high because fMin and fMax are overwritten with rounded
        ' values just below.
        fProfileCenter = (fMin + fMax) / 2  ' Do this first
        fMin = DiscretizePriceValue(fMin, fCellHeight)
        fMax = DiscretizePriceValue(fMax, fCellHeight)
        Return fProfileCenter
    End Function

    ' Purpose:      Discretizes a price value relative to a given discretization interval
    ' Inputs:       fValue - Value to change.
    '               fCellHeight - Discretization interval.
    ' Notes: The value is rounded to the nearest multiple of fCellHeight.
    Private Function DiscretizePriceValue(ByVal fValue As Single, ByVal fCellHeight As Single) As Single
        ' A zero cell height, as passed in Bars mode, leaves the value unrounded.
        If fCellHeight <= 0 Then
            Return fValue
        End If

        ' Math.Round with zero digits rounds halves to even, so 2.5 cells becomes 2 and 3.5
        ' becomes 4.
        Return Math.Round(fValue / fCellHeight, 0) * fCellHeight
    End Function

#End Region

#Region " Risk & Drawdown Indicators "

    ' PURPOSE:      Computes the compound annualized return for all periods ending at each record
    '               of data starting with lStartRec.
    ' PARAMETERS:   lStartRec - Index to beginning of range of data to process
    '               lNumRec - Number of records to process
    '               afData - Array of values to use as numerator
    ' RETURNS:      afCAR - Array of return values
    ' MODIFICATIONS:
    Public Overrides Function indCAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer,
                          ByRef afData() As Single, ByRef afCAR() As Single) As Boolean
        If lNumRec <= 0 Then Return False
        ' Exit Function here returns False.
        If lStartRec + lNumRec > afData.Length Then Exit Function

        ' Preserve keeps the values below lStartRec, and the array ends at the last processed
        ' record.
        ReDim Preserve afCAR(lStartRec + lNumRec - 1)

        Dim lEndRec As Integer
        Dim fTotalReturn As Single
        Dim dAnnualizedPeriods As Double

        ' The loop starts one past lStartRec because zero elapsed records would divide by zero in
        ' the exponent. afCAR(lStartRec) keeps its previous value.
        For lEndRec = lStartRec + 1 To lStartRec + lNumRec - 1
            fTotalReturn = (afData(lEndRec) - afData(lStartRec)) / afData(lStartRec)
            ' 252 records count as one year. From 100 to 110 over 126 records the return is 0.10
            ' over half a year, so CAR is 1.1 squared minus 1, which is 0.21.
            dAnnualizedPeriods = (lEndRec - lStartRec) / 252
            afCAR(lEndRec) = (1 + fTotalReturn) ^ (1 / dAnnualizedPeriods) - 1
        Next lEndRec

        Return True
    End Function

    ' PURPOSE:      Computes the maximum drawdown from lStartRec up to every position in the range.
    ' PARAMETERS:   lStartRec - First record in range to process
    '               lNumRec - Number of records to process
    '               afData - Array of values to use for calculation
    ' RETURNS:      afMaxDrawDown - Maximum drawdown
    ' MODIFICATIONS:
    Public Overrides Function indMaxDrawDown(ByVal lStartRec As Integer, ByVal lNumRec As Integer,
                                  ByRef afData() As Single, ByRef afMaxDrawDown() As Single) As Boolean
        If lNumRec <= 0 Then Return False
        If lStartRec + lNumRec > afData.Length Then Exit Function

        ReDim Preserve afMaxDrawDown(lStartRec + lNumRec - 1)

        ' Starting the peak at 0 makes the first positive value the peak, so the drawdown division
        ' never sees a zero peak.
        Dim fPrevHigh As Double = 0
        Dim fDrawDown As Double
        Dim fMaxDD As Single = 0
        Dim lRec As Integer

        For lRec = lStartRec To lStartRec + lNumRec - 1
            ' A non-positive value stops the run with False and leaves the results written so far.
            If afData(lRec) <= 0 Then Return False

            If afData(lRec) > fPrevHigh Then
                fPrevHigh = afData(lRec)
            Else
                ' Drawdown is the fractional drop from the running peak. The values 100, 120, 90,
                ' 110 give 0, 0, 0.25, 0.25.
                fDrawDown = (fPrevHigh - afData(lRec)) / fPrevHigh
                If fDrawDown > fMaxDD Then fMaxDD = fDrawDown
            End If

            afMaxDrawDown(lRec) = fMaxDD
        Next lRec

        Return True
    End Function

    ' PURPOSE:      Calculates the Calmar ratio for the indicated range of data.
    ' PARAMETERS:   lStartRec - First record in range to process
    '               lNumRec - Number of records to process
    '               afData - Array of values to use for calculation
    ' RETURNS:      afCalmar - CALMAR ratio
    ' MODIFICATIONS:
    ' Calculations: Calmar is defined to be the CAR(I) / (MaxDrawDown from Start Rec to I).
    Public Overrides Function indCalmar(ByVal lStartRec As Integer, ByVal lNumRec As Integer,
                            ByRef afData() As Single, ByRef afCalmar() As Single) As Boolean
        Dim fPrevHigh As Double = 0
        Dim fDrawDown As Double
        Dim fMaxDD As Single = 0

        Dim lEndRec As Integer
        Dim fTotalReturn As Single
        Dim dAnnualizedPeriods As Double
        Dim fCAR As Single

        If lNumRec <= 0 Then Return False
        If lStartRec + lNumRec > afData.Length Then Exit Function

        ReDim Preserve afCalmar(lStartRec + lNumRec - 1)

        For lEndRec = lStartRec To lStartRec + lNumRec - 1
            ' A non-positive value stops the run with False and leaves the results written so far.
            If afData(lEndRec) <= 0 Then Return False

            ' Calculate CAR
            fTotalReturn = (afData(lEndRec) - afData(lStartRec)) / afData(lStartRec)
            dAnnualizedPeriods = (lEndRec - lStartRec) / 252
            fCAR = (1 + fTotalReturn) ^ (1 / dAnnualizedPeriods) - 1

            ' Calculate MaxDD
            If afData(lEndRec) > fPrevHigh Then
                fPrevHigh = afData(lEndRec)
            Else
                fDrawDown = (fPrevHigh - afData(lEndRec)) / fPrevHigh
                If fDrawDown > fMaxDD Then fMaxDD = fDrawDown
            End If

            ' Until the first drawdown the divisor is 0, so those records keep their previous
            ' value. A CAR of 0.21 with a drawdown of 0.25 gives 0.84.
            If fMaxDD <> 0 Then
                afCalmar(lEndRec) = fCAR / fMaxDD
            End If
        Next lEndRec
        Return True
    End Function

#End Region

#Region " Time Series Analysis Indicators "

    ' Inputs:       oDP - The data provider containing the time series data to work with.
    '               afData - Array of data to be examined.
    '               nPeriodicity - Timeframe to compare segments in (0 = the base data's timeframe).
    '               nSegments - The number of segments to compare.
    '               nMethod - 0 = use the latest data point, 1 = use the average change, 
    '                         2 = use the average value, 3 = median value
    '               bAutomaticScaling - True to use automatic scaling, false to use max/min
    '               nAutomaticBars - Lookback period to use for scaling.
    '               fMinimumScale - Minimum value to use for scale. Only used if bAutomaticScaling is false
    '               fMaximumScale - Maximum value to use for scale. Only used if bAutomaticScaling is false
    '               nSegmentsBack - Number of segments to shift the comparison back.
    ' Outputs:      afTSI - Time series values, normalized to 0-100 when a scale is given.
    Public Overrides Function indTSA(ByVal oDP As CNSDPBase,
                                     ByVal afData() As Single,
                                     ByVal nPeriodicity As Integer,
                                     ByVal nSegments As Integer,
                                     ByVal nMethod As Integer,
                                     ByVal bAutomaticScaling As Boolean,
                                     ByVal nAutomaticBars As Integer,
                                     ByVal fMinimumScale As Single,
                                     ByVal fMaximumScale As Single,
                                     ByVal nSegmentsBack As Integer,
                                     ByRef afTSI() As Single) As Boolean
        Dim nRecord As Integer
        Dim nNormalizationRec As Integer
        Dim nNewestRec As Integer
        Dim nOldestRec As Integer
        Dim nIndex As Integer
        Dim nWorkingSize As Integer
        Dim nLookback As Integer
        Dim oTimeframeDP As CNSDPBase
        Dim bValidParam As Boolean
        Dim fValue As Single
        Dim adBottom() As Single
        Dim adTop() As Single
        Dim afScaleData() As Single
        Dim afMedian() As Single
        Dim fMinimum As Single
        Dim fMaximum As Single

        'Make sure we are authorized to use this control
        If Not goSecurity.AuthorizedProfitView Then
            ' Without authorization the method returns False and leaves afTSI untouched.
            indTSA = False
            Exit Function
        End If

        ' Manual bounds count as given only when both are non-zero, so a scale of 0 to 100 leaves
        ' values raw. This flag also decides normalization in automatic mode.
        bValidParam = (fMinimumScale <> 0 AndAlso fMaximumScale <> 0)

        ' Check that the parameters were all valid before trying to go further.
        If nMethod > 3 Then Exit Function
        If nSegments <= 0 Then Exit Function
        If nSegmentsBack < 0 Then Exit Function
        If nPeriodicity < 0 Then Exit Function

        ' Get the data provider for the requested timeframe.
        oTimeframeDP = GetDTSymbolAndTimeframe(oDP, "", nPeriodicity)
        ' A periodicity of 0 gets the base provider itself back.
        If oTimeframeDP Is Nothing Then Exit Function

        nLookback = nAutomaticBars
        If nLookback <= 0 Then Exit Function

        If bAutomaticScaling Then
            If nMethod = 1 Then
                ' Method 1 is scaled on bar-to-bar changes, and element 0 stays 0.
                ReDim afScaleData(UBound(afData))

                For nRecord = 1 To UBound(afScaleData)
                    afScaleData(nRecord) = afData(nRecord) - afData(nRecord - 1)
                Next nRecord
            Else
                afScaleData = afData
            End If

            ' Calculate the lowest low.
            If Not indLowestLow(0, afScaleData.Length, afScaleData, nLookback, adBottom) Then Exit Function

            ' Calculate the highest high.
            If Not indHighestHigh(0, afScaleData.Length, afScaleData, nLookback, adTop) Then Exit Function
        Else
            fMinimum = fMinimumScale
            fMaximum = fMaximumScale
        End If

        ' Store the size of the data array in a local variable so it isn't recalculated every time.
        nWorkingSize = afData.Length

        If nWorkingSize < 0 Then Exit Function

        ' Resize the indicator array to the size of the data array.
        ReDim afTSI(UBound(afData))

        ' The main loop which runs through every bar in the chart and populates the data.
        For nRecord = 0 To nWorkingSize - 1
            If bAutomaticScaling Then
                ' Records beyond the bound arrays keep the previous record's bounds.
                If nRecord < adBottom.Length Then fMinimum = adBottom(nRecord)
                If nRecord < adTop.Length Then fMaximum = adTop(nRecord)
            Else
                fMinimum = fMinimumScale
                fMaximum = fMaximumScale
            End If

            fValue = 0
            nNormalizationRec = -1
            nNewestRec = nRecord
            ' Count back in the timeframe's own records. Current record 20, one segment back and
            ' three segments give 17, which is then mapped to a base record by date.
            nOldestRec = oTimeframeDP.FindRecordByDate(oDP.Date(nNewestRec)) - nSegmentsBack - (nSegments - 1)

            If nOldestRec >= 0 Then
                ' Map the oldest segment back to a record of the base data.
                nOldestRec = oDP.FindRecordByDate(oTimeframeDP.Date(nOldestRec))
            End If

            If nSegmentsBack > 0 AndAlso nPeriodicity <> 0 Then
                ' The newest record moves only when there is a shift and a non-base timeframe. It
                ' becomes the base record just before the one dated at that segment.
                nNewestRec = oTimeframeDP.FindRecordByDate(oDP.Date(nNewestRec)) - (nSegmentsBack - 1)

                If nNewestRec > 0 Then
                    nNewestRec = oDP.FindRecordByDate(oTimeframeDP.Date(nNewestRec)) - 1
                End If
            End If

            Select Case nMethod
                ' Use the latest data point.
                Case 0
                    nNormalizationRec = nNewestRec

                    If nNormalizationRec >= 0 AndAlso nNormalizationRec < afData.Length Then
                        fValue = afData(nNormalizationRec)
                    End If

                ' Finds the median of the time period.
                Case 3
                    If nNewestRec >= 0 AndAlso nOldestRec >= 0 AndAlso Not nNewestRec < nOldestRec Then
                        ' Redefine the size of the array
                        ReDim afMedian(nNewestRec - nOldestRec)

                        ' Copy our part of the data set into the median array
                        For nIndex = nOldestRec To nNewestRec
                            afMedian(nIndex - nOldestRec) = afData(nIndex)
                        Next nIndex

                        ' Sort the array we just created.
                        Array.Sort(afMedian)
                        ' Gets the center of the array
                        fValue = afMedian(afMedian.Length \ 2)
                        If afMedian.Length Mod 2 = 0 Then ' Average the center values in this instance
                            fValue = (fValue + afMedian(afMedian.Length \ 2 - 1)) / 2
                        End If
                    End If

                ' Finds the average change over the time period.
                Case 1
                    If nNewestRec >= 0 AndAlso nOldestRec >= 0 AndAlso Not nNewestRec < nOldestRec Then
                        ' The change is divided by the record count, not the number of steps. A
                        ' move from 100 to 110 over records 10 to 14 gives 2.
                        fValue = (afData(nNewestRec) - afData(nOldestRec)) / (nNewestRec - nOldestRec + 1)
                    End If

                ' Calculates the average value across the time period.
                Case 2
                    If nNewestRec >= 0 AndAlso nOldestRec >= 0 AndAlso Not nNewestRec < nOldestRec Then
                        For nIndex = nOldestRec To nNewestRec
                            fValue += afData(nIndex) / (nNewestRec - nOldestRec + 1)
                        Next nIndex
                    End If
            End Select

            ' Normalize the value when a valid scale is given.
            If fMaximum <> fMinimum OrElse Not bValidParam Then
                If bValidParam Then
                    ' CInt rounds to a whole percent. A value of 55 on a 50 to 70 scale gives 25.
                    fValue = CInt((fValue - fMinimum) / (fMaximum - fMinimum) * 100)

                    ' Keep the value within 0-100.
                    fValue = Math.Max(fValue, 0)
                    fValue = Math.Min(fValue, 100)
                End If
                afTSI(nRecord) = fValue
            End If

        Next nRecord

        Return True
    End Function

    ' indTSA Helper functions

    ' Purpose:      To allow specifying an indicator on another timeframe of the
    '               current data provider or another symbol within the current data provider's market without
    '               explicitly having to get a hold of the appropriate data provider
    Private Function GetDTSymbolAndTimeframe(ByVal oDP As CNSDPBase, ByVal sSymbol As String,
                                             ByVal nTimeframe As Integer) As CNSDPBase
        Dim oP As CPeriod
        Dim nCurPeriod As Integer
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim nNewPeriod As Integer
        Dim nCurPeriodIndex As Integer = -1

        ' With no symbol and timeframe 0 the base provider comes back unchanged.
        If Not sSymbol = "" Or Not nTimeframe = 0 Then
            ' Use the base symbol if none was given

            sSymbol = CStr(IIf(sSymbol.Length > 0, sSymbol, oDP.Symbol))

            ' Find period that the base symbol uses
            nPeriodicity = oDP.Periodicity
            nCompression = oDP.Compression

            'This part finds a period if the timeframe is changed.
            If Not nTimeframe = 0 Then
                ' Timeframes up to 3 step that many entries along the goVote period list from the
                ' entry matching the base period. No match, or a step off the list, returns
                ' Nothing.
                If nTimeframe <= 3 Then
                    For nCurPeriod = 0 To goVote.NumPeriods - 1
                        If (oDP.Periodicity = goVote.Period(nCurPeriod).Periodicity) AndAlso (oDP.Compression = goVote.Period(nCurPeriod).Compression) Then
                            nCurPeriodIndex = nCurPeriod
                            Exit For
                        End If
                    Next nCurPeriod

                    If nCurPeriodIndex < 0 Then
                        Return Nothing
                    End If

                    ' For example, a base at entry 2 with timeframe 1 gives entry 3.
                    nNewPeriod = nCurPeriodIndex + nTimeframe
                    If nNewPeriod < 0 Or nNewPeriod >= goVote.NumPeriods Then
                        Return Nothing
                    End If

                    oP = goVote.Period(nNewPeriod)
                Else
                    ' Fixed timeframes.
                    Select Case nTimeframe
                        Case 4
                            oP = New CPeriod(enuPeriodicity.Minutes, 5)
                        Case 5
                            oP = New CPeriod(enuPeriodicity.Minutes, 15)
                        Case 6
                            oP = New CPeriod(enuPeriodicity.Minutes, 30)
                        Case 7
                            oP = New CPeriod(enuPeriodicity.Minutes, 60)
                        Case 8
                            oP = New CPeriod(enuPeriodicity.Daily, 1)
                        Case 9
                            oP = New CPeriod(enuPeriodicity.Weekly, 1)
                    End Select
                End If

                ' Timeframes above 9 match no case, so the base periodicity and compression are
                ' kept.
                If Not oP Is Nothing Then
                    nPeriodicity = oP.Periodicity
                    nCompression = oP.Compression
                End If

            End If

            oDP = oDP.GetDPEx(sSymbol, Nothing, Nothing,
                              enuSymbolType.Unknown, nPeriodicity, nCompression)

        End If

        Return oDP
    End Function

    ' Initializes the pivot queues and determines the direction of the first pivot.

    ' Inputs:       afHigh - Array of High values
    '               afLow - Array of Low values
    '               afClose - Array of Close values
    '               nPivotType - The type of pivot being determined.  (1)= Up Pivot, (-1)= Down Pivot
    '               fNewPivot - The price value of the pivot.
    '               nNewPivotBar - The price bar when the pivot is detected.
    '               anLowBar - Array for the lowest bar numbers.
    '               afLowPivot - Array for the lowest pivot values.
    '               anHighBar - Array for the highest bar numbers.
    '               afHighPivot - Array for the highest pivot values.
    '               bSignalOK - Indicates whether there is a signal condition.
    '               PivotCount - Number of pivots in the queues.
    '               nStart - Bar to start at.
    Public Overrides Function indInitializeWTPivots(ByRef afHigh() As Single,
                                ByRef afLow() As Single,
                                ByRef afClose() As Single,
                                ByRef nPivotType As Integer,
                                ByRef fNewPivot As Single,
                                ByRef nNewPivotBar As Integer,
                                ByRef anLowBar() As Integer,
                                ByRef afLowPivot() As Single,
                                ByRef anHighBar() As Integer,
                                ByRef afHighPivot() As Single,
                                ByRef bSignalOK As Boolean,
                                ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean
        Dim nLoop As Integer

        ' Slots 1 onward of both queues start at the first close and bar. Slot 0 is set below from
        ' the first direction.
        For nLoop = 1 To PivotCount - 1
            afHighPivot(nLoop) = afClose(nStart)
            afLowPivot(nLoop) = afClose(nStart)
            anLowBar(nLoop) = nStart
            anHighBar(nLoop) = nStart
        Next nLoop

        'Determine if the first pivot is an Up or Down.
        'Enter the appropriate values in the queue
        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = 1        'Up Pivot
            anLowBar(0) = nStart
            afLowPivot(0) = afLow(nStart)
            fNewPivot = afHigh(nStart)
            nNewPivotBar = nStart
        Else
            nPivotType = -1          'Down Pivot
            anHighBar(0) = nStart
            afHighPivot(0) = afHigh(nStart)
            fNewPivot = afLow(nStart)
            nNewPivotBar = nStart
        End If

        bSignalOK = False

        Return True
    End Function

#End Region

#End Region

End Class
