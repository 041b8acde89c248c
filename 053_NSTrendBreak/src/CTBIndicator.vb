' Computes a trend-break line over a price series and offers it to the host as a plotted price
' indicator and as an entry-filter array. indTBIndicator first copies the price arrays into fields
' and merges inside bars. It then steps forward, building a support line (OplfX) and a resistance
' line (OphfX), and switches its output to one of them whenever the close crosses the previous
' output. OplfX, OphfX, Lowest and Highest read that shared field state, so they only work after
' indTBIndicator has set it.
Imports System.Math
Imports CallaRo


Public Class CTBIndicator
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' First record that indTBIndicator computes; Lowest and Highest stop walking back when they
    ''' reach it.
    ''' </summary>
    Dim mlStart As Integer
    ''' <summary>
    ''' Support and resistance per record; each value depends on the one before it, so they are
    ''' filled in order from mlStart - 1 upward.
    ''' </summary>
    Dim maOplfX() As Single
    Dim maOphfX() As Single
    ''' <summary>
    ''' Copies of the provider's price arrays; the inside-bar pass rewrites high, low and open here,
    ''' not in the provider.
    ''' </summary>
    Dim mfHigh() As Single
    Dim mfLow() As Single
    Dim mfClose() As Single
    Dim mfOpen() As Single

    '===============================================================================
    Public Sub New()
        ' One-element arrays describe the single Periods parameter (integer, default 10, range 1
        ' to 100, optimizable in steps of 1).
        Dim asParamName(0) As String
        Dim aiParamType(0) As CallaRo.enuParamType
        Dim afParamValue(0) As Single

        Dim alOptimStartValue(0) As Single
        Dim alOptimStopValue(0) As Single
        Dim alOptimStepValue(0) As Single
        Dim abOptimBool(0) As Boolean

        Dim alMinValue(0) As Single
        Dim alMaxValue(0) As Single

        '============================================================================
        '== These are the parameters that define this indicator
        '============================================================================

        '== These are the parameter names
        asParamName(0) = "Periods"

        '== These are the parameter types
        aiParamType(0) = CallaRo.enuParamType.IntegerNumber

        '== These are the default parameter values
        afParamValue(0) = 10

        '============================================================================
        '== These are the values that the builder starts with for optimization.
        'These settings displayed to the user before they edit the
        'optimization ranges in the system development wizard.
        '============================================================================
        alOptimStartValue(0) = 1
        alOptimStopValue(0) = 100
        alOptimStepValue(0) = 1
        abOptimBool(0) = True

        '============================================================================
        '== These are the default values that are displayed for the user.
        'They force the indicator parameters to be displayed in certain formats.
        '============================================================================
        alMinValue(0) = 1
        alMaxValue(0) = 100

        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.NoDisplay)

        Call MyBase.InitializeDescription("TB Indicator", "TB", "")

        Call MyBase.InitializeDisplaySettings(1)

        Call MyBase.InitializeParameters(1, asParamName, aiParamType, afParamValue)

        '== Put the settings into effect
        Call MyBase.InitializeParameterDisplaySettings(alMinValue, alMaxValue)

        Call MyBase.InitializeOptimization(alOptimStartValue, alOptimStopValue, alOptimStepValue, abOptimBool)
    End Sub

    '     ''=======================================================================================================
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '-------------------------------------------------------------------------------------------------------------------------
        ' This function should be used to create rules that eliminate illegal parameter combinations.
        ' RETURN TRUE if parameter combination is OK
        ' RETURN FALSE if parameter combination is unacceptable to builder.
        '-------------------------------------------------------------------------------------------------------------------------


        If mafParamValue(0) >= 1 Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Nothing is drawn when the provider is empty, has fewer records than Periods, or
    ''' indTBIndicator returns False.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim alTBIndicator() As Single

        '== Verify there is enough data to run the indicator

        If oDP.NumRec <= 0 Then Exit Sub
        If oDP.NumRec < Me.mafParamValue(0) Then Exit Sub

        If Me.indTBIndicator(0, oDP.NumRec, oDP, Me.mafParamValue(0), alTBIndicator) Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, alTBIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
        End If

    End Sub

    ''' <summary>
    ''' The same line serves as long and short filter; the short array is a clone, so the two don't
    ''' share storage. With too little data it returns False and leaves the arrays untouched.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        '==============================================================================
        'This function allows you to create a custom indicator for use
        'as an entry filter for your trading system.
        '==============================================================================

        Dim bRc As Boolean
        '== Verify there is enough data to run the indicator
        If oDP.NumRec <= 0 Then
            bRc = False
        ElseIf oDP.NumRec < Me.mafParamValue(0) Then
            bRc = False
        Else
            bRc = Me.indTBIndicator(0, oDP.NumRec, oDP, Me.mafParamValue(0), afLongIndicator)
            afShortIndicator = afLongIndicator.Clone()
            bSeperateArrays = False
        End If

        Return bRc
    End Function

    ''' <summary>
    ''' Output starts at lStartRec + lPeriods - 1, and earlier entries stay 0. Returns False for
    ''' Periods of zero or less, after the arrays are already sized.
    ''' </summary>
    Public Function indTBIndicator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef oDP As CNSDPBase, ByVal lPeriods As Integer, _
                             ByRef afIndicator As Single()) As Boolean


        Dim lRec As Integer
        Dim lStart As Integer, lEnd As Integer
        Dim bAdd As Boolean

        lStart = lStartRec + lPeriods
        lEnd = lStartRec + lNumRec - 1
        ReDim afIndicator(lEnd)
        ReDim maOplfX(lEnd)
        ReDim maOphfX(lEnd)

        ' Compute local indicators
        If lPeriods <= 0 Then Return False

        ' Data initialization
        mlStart = lStart
        ' Seeds the record before lStart with that bar's open, low and high, so the first step has
        ' previous values to compare against.
        afIndicator(lStart - 1) = oDP.Open(lStart - 1)
        maOplfX(lStart - 1) = oDP.Low(lStart - 1)
        maOphfX(lStart - 1) = oDP.High(lStart - 1)

        ' local calar correction
        mfHigh = oDP.ArrHigh.Clone
        mfLow = oDP.ArrLow.Clone
        mfClose = oDP.ArrClose.Clone
        mfOpen = oDP.ArrOpen.Clone

        ' A bar with a high no higher and a low no lower than the previous bar takes that bar's
        ' high, low and open. Runs of inside bars chain: highs 10, 9, 8.5 with lows 5, 6, 6.5
        ' leave bars two and three at 10 and 5.
        For lRec = lStart + 1 To lEnd
            ' Inside bars take over the previous bar's high, low and open
            If lRec = mlStart Then
                bAdd = False
            ElseIf mfHigh(lRec) <= mfHigh(lRec - 1) And mfLow(lRec) >= mfLow(lRec - 1) Then
                bAdd = True
            Else
                bAdd = False
            End If

            If bAdd Then
                mfHigh(lRec) = mfHigh(lRec - 1)
                mfLow(lRec) = mfLow(lRec - 1)
                mfOpen(lRec) = mfOpen(lRec - 1)
            End If
        Next lRec

        ' Main cycle
        For lRec = lStart To lEnd
            ' Both lines are updated on every record, because each one needs its own previous
            ' value on the next step.
            maOplfX(lRec) = OplfX(lRec, lPeriods)
            maOphfX(lRec) = OphfX(lRec, lPeriods)
            ' TrendBreak
            If oDP.Close(lRec) < afIndicator(lRec - 1) Then
                ' Example: previous output 100 and close 98 switch to resistance; a close of 102
                ' switches to support; a close of exactly 100 carries 100 forward.
                afIndicator(lRec) = maOphfX(lRec)
            ElseIf oDP.Close(lRec) > afIndicator(lRec - 1) Then
                afIndicator(lRec) = maOplfX(lRec)
            Else
                afIndicator(lRec) = afIndicator(lRec - 1)
            End If
        Next lRec

        Return True
    End Function
    ''' <summary>
    ''' A lower low doesn't pull support down while the close holds above the previous support.
    ''' Example: previous 50, lowest open 48, close 52 gives 50; a close of 49 gives 48.
    ''' </summary>
    Private Function OplfX(ByVal lRec As Integer, ByVal nLookBack As Integer) As Single
        Dim flt1 As Single
        Dim flt2 As Single
        ''========================================================================================
        ''            Basic Code For Opl(n)
        ''========================================================================================
        flt1 = Lowest(lRec, nLookBack)

        If (flt1 < maOplfX(lRec - 1) And mfClose(lRec) > maOplfX(lRec - 1)) Then
            flt2 = maOplfX(lRec - 1)
        Else
            flt2 = flt1
        End If

        Return flt2
    End Function
    ''' <summary>
    ''' Mirror of OplfX: with previous resistance 60, highest open 62 and close 58, the line stays
    ''' at 60.
    ''' </summary>
    Private Function OphfX(ByVal lRec As Integer, ByVal nLookBack As Integer) As Single
        Dim flt1 As Single
        Dim flt2 As Single
        ''========================================================================================
        ''            Basic Code For Oph(n)
        ''========================================================================================
        flt1 = Highest(lRec, nLookBack)
        If (flt1 > maOphfX(lRec - 1) And mfClose(lRec) < maOphfX(lRec - 1)) Then
            flt2 = maOphfX(lRec - 1)
        Else
            flt2 = flt1
        End If

        Return flt2
    End Function

    ''' <summary>
    ''' Takes the minimum open while walking back. The walk ends after nLookBack bars whose high
    ''' beats the prior bar's high, or on reaching mlStart, so look-back counts higher-high bars
    ''' rather than records. When lRec is at or before mlStart, the open at mlStart is returned.
    ''' </summary>
    Private Function Lowest(ByVal lRec As Integer, ByVal nLookBack As Integer) As Single
        Dim nCount As Integer
        Dim flt As Single

        flt = Single.MaxValue
        While lRec > mlStart And nCount < nLookBack

            If (mfHigh(lRec) > mfHigh(lRec - 1)) Then
                nCount = nCount + 1
            End If

            If mfOpen(lRec) < flt Then
                flt = mfOpen(lRec)
            End If

            lRec = lRec - 1
        End While
        If flt = Single.MaxValue Then
            flt = mfOpen(mlStart)
        End If
        Return flt
    End Function
    ''' <summary>
    ''' Mirror of Lowest that counts lower-low bars instead. flt starts at 0, the Single default,
    ''' and a result of 0 falls back to the open at mlStart.
    ''' </summary>
    Private Function Highest(ByVal lRec As Integer, ByVal nLookBack As Integer) As Single
        Dim nCount As Integer
        Dim flt As Single

        While lRec > mlStart And nCount < nLookBack
            If (mfLow(lRec) < mfLow(lRec - 1)) Then
                nCount = nCount + 1
            End If

            If mfOpen(lRec) > flt Then
                flt = mfOpen(lRec)
            End If

            lRec = lRec - 1
        End While
        If flt = Nothing Then
            flt = mfOpen(mlStart)
        End If
        Return flt
    End Function

    '=======================================================================================================

End Class
