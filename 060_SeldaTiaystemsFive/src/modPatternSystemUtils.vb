' Finds patterns over a range of records and turns them into buy or sell signals, and also draws
' found patterns and pulls per-record measurements from them. RunSignals runs the pattern search,
' applies system strengths, filters each result through IsSignal and adds at most one signal per
' end record. PlotSignals then takes the list RunSignals returns and draws each pattern before
' drawing the price signals.
#Region " Namespaces "

Imports CallaRo
Imports JalmeRo

#End Region

Friend Module modPatternSystemUtils
    ''' <summary>
    ''' Shorter overload that accepts every pattern code and every term, passing an empty code and
    ''' enuPatternTerm.All.
    ''' </summary>
    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
            ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
            ByVal oPattern As CPatternBase, ByVal nPatternPower As enuPatternPower, _
            ByVal nMinLength As Integer, ByVal nMaxLength As Integer) As CPatternBase.TypePatternResult()

        Return RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, oPattern, nPatternPower, nMinLength, nMaxLength, "", CPatternPlotManager.enuPatternTerm.All)

    End Function

    ''' <summary>
    ''' Returns only the patterns that produced a signal, or Nothing when the search finds none or
    ''' none pass; signals are placed on the record where the pattern ends.
    ''' </summary>
    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
            ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
            ByVal oPattern As CPatternBase, ByVal nPatternPower As enuPatternPower, _
            ByVal nMinLength As Integer, ByVal nMaxLength As Integer, ByVal sPatternCode As String, _
            ByVal nTerm As CPatternPlotManager.enuPatternTerm) As CPatternBase.TypePatternResult()

        Dim tPatterns() As CPatternBase.TypePatternResult = Nothing
        Dim i, j As Integer
        Dim nSignal As enuSignals
        Dim nIndex As Integer
        ' Starts at -2 so the first pattern that ends on any real record, including 0, is never
        ' taken for a repeat of the previous one.
        Dim nLastIndex As Integer = -2
        Dim oSignalsEx As CSignalsExBase
        Dim bHasDouble As Boolean
        Dim tSiblings() As CPatternBase.TypePatternResult
        Dim nJ As Integer
        Dim tPartPatterns() As CPatternBase.TypePatternResult = Nothing
        Dim nPatternStartRec As Integer
        Dim nPatternEndRec As Integer
        Dim nPatternStrength As enuPatternPower
        Dim nPatternDirection As CPatternBase.enuSignalSign
        Dim nPatternType As CPatternBase.enuPatternType
        Dim nSignalCount As Integer

        'do pattern find
        tPatterns = oPattern.FindPatterns(oDP, oIndicators, tPatterns, nStartRec, nEndRec)
        ' No patterns means no signals and nothing to plot, so Nothing is returned.
        If tPatterns Is Nothing Then
            Return Nothing
        End If

        'apply system strengths
        Call JalmeRo.modMain.goPatternMgr.LoadSystemStrengths(oPattern, tPatterns)

        'create the signals
        For i = 0 To UBound(tPatterns)

            ' Dates are mapped to record indexes; the gap between start and end records is the
            ' length IsSignal tests.
            nPatternStartRec = oDP.FindRecordByDate(tPatterns(i).dStartDate)
            nPatternStrength = tPatterns(i).nStrength
            nIndex = oDP.FindRecordByDate(tPatterns(i).dEndDate)

            If IsSignal(nPatternStartRec, nIndex, nMinLength, nMaxLength, nPatternPower, tPatterns(i), oPattern, sPatternCode, nTerm) Then

                ' Bull patterns give BUY, every other direction gives SELL.
                nSignal = CInt(IIf(tPatterns(i).nDirection = CPatternBase.enuSignalSign.Bull, enuSignals.BUY, enuSignals.SELL))

                'only signal on the last day of the pattern.
                If nIndex >= nStartRec And nIndex <= nEndRec Then
                    ' An end index of -1 is excluded, and a pattern ending on the same record as
                    ' the last signalled pattern adds no second signal.
                    If nIndex <> -1 And nIndex <> nLastIndex Then
                        nLastIndex = nIndex

                        If nSignal = enuSignals.BUY Then
                            oSignals.AddSignalToPlot(nSignal, nIndex, New TypePatternSystemInfo(oPattern.Name, nPatternStartRec, nPatternStrength), oDP.Close(nIndex), enuPCDChartZone.Price)

                            ' The array grows by one per signal, so nJ always equals the number of
                            ' patterns kept.
                            ReDim Preserve tPartPatterns(nJ)
                            tPartPatterns(nJ) = tPatterns(i)
                            nJ += 1

                        Else
                            'see if this is a bear double
                            bHasDouble = False
                            ' For a bearish signal, later patterns that end on the same record are
                            ' checked for a bullish one that also passes IsSignal.
                            For j = i + 1 To UBound(tPatterns)
                                ' The scan stops at the first later pattern whose end record
                                ' differs from this one.
                                If oDP.FindRecordByDate(tPatterns(j).dEndDate) = nIndex Then

                                    nPatternStartRec = oDP.FindRecordByDate(tPatterns(j).dStartDate)
                                    nPatternStrength = tPatterns(j).nStrength

                                    If tPatterns(j).nDirection = CPatternBase.enuSignalSign.Bull Then
                                        If IsSignal(nPatternStartRec, nIndex, nMinLength, nMaxLength, nPatternPower, tPatterns(j), oPattern, sPatternCode, nTerm) Then
                                            'we have a double.
                                            bHasDouble = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    ' Leaves the loop with the start record and strength of
                                    ' tPatterns(i) still in place.
                                    Exit For
                                End If

                                ' These values are reset on each pass. The info passed below
                                ' describes tPatterns(i) unless a double was found.
                                nPatternStartRec = oDP.FindRecordByDate(tPatterns(i).dStartDate)
                                ' If the loop runs to its end without a match, bHasDouble stays
                                ' False because of the reset below.
                                nPatternStrength = tPatterns(i).nStrength

                                bHasDouble = False
                            Next j

                            ' After a match j still points at the bullish partner, so the signal
                            ' becomes BUY and carries that partner's start record and strength;
                            ' the stored result is still tPatterns(i).
                            If bHasDouble Then
                                nSignal = CInt(IIf(tPatterns(j).nDirection = CPatternBase.enuSignalSign.Bull, enuSignals.BUY, enuSignals.SELL))
                            End If

                            ' Whether BUY or SELL, one signal is added at the end record and
                            ' priced at that record's close.
                            oSignals.AddSignalToPlot(nSignal, nIndex, New TypePatternSystemInfo(oPattern.Name, nPatternStartRec, nPatternStrength), oDP.Close(nIndex), enuPCDChartZone.Price)

                            ReDim Preserve tPartPatterns(nJ)
                            tPartPatterns(nJ) = tPatterns(i)
                            nJ += 1

                        End If

                    End If
                End If

            End If

        Next i

        ' Holds the same patterns, in the same order, as the signals added above.
        Return tPartPatterns

    End Function

    ''' <summary>
    ''' A pattern signals only when its length is within range, it is a single time frame pattern,
    ''' its strength reaches nPatternPower, its code matches (if one is given) and its length falls
    ''' within the term.
    ''' </summary>
    Private Function IsSignal(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nMinLength As Integer, _
            ByVal nMaxlength As Integer, ByVal nPatternPower As enuPatternPower, _
            ByVal tPattern As CPatternBase.TypePatternResult, ByVal oPattern As CPatternBase, _
            ByVal sPatternCode As String, _
            ByVal nTerm As CPatternPlotManager.enuPatternTerm) As Boolean

        Dim bReturn As Boolean
        Dim bMatchLength As Boolean
        Dim nLength As Integer
        Dim bMatchPattern As Boolean
        Dim bMatchTerm As Boolean

        ' Example: a pattern starting on record 100 and ending on 112 has length 12, which passes
        ' the 0 to 1000 range used by the systems.
        nLength = nEndRec - nStartRec

        'must be long enough 
        bMatchLength = (nLength >= nMinLength And nLength <= nMaxlength)

        'if the user wants to see only a specific pattern then this bit will restrict it. 
        bMatchPattern = (sPatternCode.Length = 0 OrElse String.Compare(oPattern.GetPatternCodeFromKey(tPattern.sPatternKey), sPatternCode, True) = 0)

        'if the user wants to see one term pattern 

        bMatchTerm = CPatternUtils.WithinTerm(nEndRec - nStartRec, nTerm)

        ' All four conditions are joined with AndAlso, so the first false one settles the result.
        bReturn = (bMatchLength AndAlso _
                tPattern.nType = CPatternBase.enuPatternType.SingleTimeFrame AndAlso _
                tPattern.nStrength >= nPatternPower AndAlso _
                bMatchPattern <> False)     'ensure NOT(false)

        If Not bReturn Then
            Return False
        End If

        ' The term check decides the result only after every other condition has passed.
        Return bMatchTerm

    End Function

    ''' <summary>
    ''' Returns an array indexed by record in which each found pattern's measurement nIndex is
    ''' written at the record where that pattern ends; records with no pattern stay 0.
    ''' </summary>
    Public Function RunSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPattern As CPatternBase, _
            ByVal nIndex As Integer) As Single()

        Dim tPatterns() As CPatternBase.TypePatternResult = Nothing
        Dim i As Integer
        Dim nSignal As enuSignals
        Dim nDestinationIndex As Integer
        Dim afMeasurement() As Single

        'do pattern find
        tPatterns = oPattern.FindPatterns(oDP, oIndicators, tPatterns, nStartRec, nEndRec)

        ' Sized to nEndRec + 2 entries so indexes 0 through nEndRec + 1 are valid, matching the
        ' bound tested below.
        ReDim Preserve afMeasurement(nEndRec + 1)

        If tPatterns IsNot Nothing Then
            For i = 0 To UBound(tPatterns)

                nSignal = CInt(IIf(tPatterns(i).nDirection = CPatternBase.enuSignalSign.Bull, enuSignals.BUY, enuSignals.SELL))
                nDestinationIndex = oDP.FindRecordByDate(tPatterns(i).dEndDate)
                ' Ends that map to a negative index or beyond nEndRec + 1 are skipped; when two
                ' patterns end on the same record, the later one in the list overwrites the
                ' earlier.
                If nDestinationIndex >= 0 AndAlso nDestinationIndex <= nEndRec + 1 Then
                    afMeasurement(nDestinationIndex) = tPatterns(i).afMeasurements(nIndex)
                End If

            Next i
        End If

        Return afMeasurement

    End Function

    ''' <summary>
    ''' Draws each pattern result on the plot and then the price signals; it does nothing when there
    ''' is no plot or no results.
    ''' </summary>
    Public Sub PlotSignals(ByVal atResults() As CPatternBase.TypePatternResult, _
            ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
            ByVal bPlot As Boolean, ByVal oPattern As CPatternBase)

        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim i As Integer
        Dim oPlotEx As CSystemPlotExBase
        Dim oSignalsEx As CSignalsExBase

        If oPlot Is Nothing Then
            Return
        End If

        If atResults Is Nothing Then
            Return
        End If

        For i = 0 To UBound(atResults)

            nStartRec = oDP.FindRecordByDate(atResults(i).dStartDate)
            nEndRec = oDP.FindRecordByDate(atResults(i).dEndDate)

            ' Only patterns whose start and end dates both map to a record index of 0 or more are
            ' drawn.
            If nStartRec >= 0 AndAlso nEndRec >= 0 Then
                oPattern.PlotSpecificPattern(oDP, oIndicators, oPlot, atResults(i), nStartRec, nEndRec)
            End If

        Next i

        ' The plot and signals objects must be of the extended types for this cast and for drawing
        ' the price signals.
        oPlotEx = CType(oPlot, CSystemPlotExBase)
        oSignalsEx = CType(oSignals, CSignalsExBase)

        'To make life easier, draw the signals and place required info in return variables.    
        oPlotEx.PlotPriceSignals(oSignalsEx)
        ' Passes the extended signals object back through the ByRef parameter.
        oSignals = oSignalsEx
    End Sub

End Module
