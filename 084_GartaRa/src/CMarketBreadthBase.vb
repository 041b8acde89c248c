' Shared base for the market-breadth indicators. A subclass only names a breadth series and picks
' whether an exchange parameter and a smoothing period exist; this class builds the matching
' parameter tables, fetches the series from the indicator library, optionally smooths it, and
' plots it. Plot and GetEntryFilterData both route through PlotIndicator: the first draws, and the
' second only returns the array. Subclasses change the chart through the overridable GetMinMax and
' PlotScale pair, which PlotIndicator calls in that order with the same bounds arrays.
Imports CallaRo

Public MustInherit Class CMarketBreadthBase
    Inherits CIndicatorBase
    ''' <summary>
    ''' Which breadth series indMarketBreadth computes; set once in the constructor.
    ''' </summary>
    Protected mnMarketBreadthIndicator As CIndicatorLibBase.enuMarketBreadthIndicator
    ''' <summary>
    ''' When True, parameter 0 is the exchange and any smoothing period moves to index 1. When
    ''' False, exchange 0 is always used.
    ''' </summary>
    Protected mbAllExchanges As Boolean
    ''' <summary>
    ''' When True, a Periods parameter exists and PlotIndicator applies a simple moving average to
    ''' the breadth series.
    ''' </summary>
    Protected mbSmoothIt As Boolean

    '//New
    '//Initializes the Indicator object
    Public Sub New(ByVal sName As String, ByVal sShortName As String, ByVal nMarketBreadthIndicator As CIndicatorLibBase.enuMarketBreadthIndicator, _
                    ByVal bAllExchanges As Boolean, ByVal bSmoothIt As Boolean)

        ' Delegates with bLists False, so the exchange choices keep the exchange display names
        ' rather than the index-list names.
        Me.New(sName, sShortName, nMarketBreadthIndicator, bAllExchanges, bSmoothIt, False)

    End Sub

    ''' <summary>
    ''' Builds every parameter array so that its length matches the parameter count passed to
    ''' InitializeParameters. That count is two, one or zero depending on the two flags.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sShortName As String, ByVal nMarketBreadthIndicator As CIndicatorLibBase.enuMarketBreadthIndicator, _
                      ByVal bAllExchanges As Boolean, ByVal bSmoothIt As Boolean, ByVal bLists As Boolean)

        mnMarketBreadthIndicator = nMarketBreadthIndicator
        mbAllExchanges = bAllExchanges
        mbSmoothIt = bSmoothIt

        Dim sLineDesc() As String = { _
                "Indicator"}

        ' One opaque colour for the single output line; FromArgb takes alpha first, then red,
        ' green and blue.
        Dim anLineColor() As System.Drawing.Color = { _
            System.Drawing.Color.FromArgb(Convert.ToByte(255), _
                                           Convert.ToByte(255), _
                                           Convert.ToByte(128), _
                                           Convert.ToByte(0))}

        ' Left at the enum's zero value for the one line.
        Dim anLineStyle(0) As enuLineStyle

        ' One ordering group listing display positions 0 to 3 for the four exchange or list names.
        Dim anIndexDisplayOrder()() As Integer = _
            New Integer()() {New Integer() {0, 1, 2, 3}}

        Dim asIndexDisplayNames()() As String
        Dim anIndexDisplayOrderCount() As Integer

        ' Global, NYSE, Nasdaq, AMEX
        asIndexDisplayNames = _
            New String()() {New String() {"Global", "NYSE", "NASDAQ", "AMEX"}}

        ' The count is taken from the exchange names before bLists may swap them. Both name sets
        ' hold four entries, so both must keep the same length for the count to stay right.
        anIndexDisplayOrderCount = New Integer() {asIndexDisplayNames(0).Length}

        ' Only the six-argument constructor with bLists True, used by the VIX subclass, relabels
        ' the choices with these list names.
        If bLists Then
            asIndexDisplayNames = _
               New String()() {New String() {"S&P 500", "S&P 100", "NASDAQ 100", "DOW 30"}}
        End If

        '//Initialize the Indicator
        Dim sParamName() As String
        Dim anParamType() As enuParamType
        Dim anParamDefault() As Single

        Dim anParamOptStart() As Single
        Dim anParamOptStop() As Single
        Dim anParamOptStep() As Single
        Dim abParamOptimize() As Boolean

        Dim anParamDisplayMin() As Single
        Dim anParamDisplayMax() As Single
        ' Four layouts follow. With both flags, Exchange sits at index 0 and Periods at index 1,
        ' with defaults 0 and 21. With smoothing only, Periods stands alone at index 0. With the
        ' exchange only, Exchange stands alone. With neither, all arrays are empty.
        ' ValidParameters and PlotIndicator read the period from the index that matches these
        ' layouts.
        If mbSmoothIt Then
            If mbAllExchanges Then
                sParamName = New String() {"Exchange", "Periods"}
                anParamType = New enuParamType() {enuParamType.ptExchangeIntl, _
                                                  enuParamType.ptLookbackPeriods}
                anParamDefault = New Single() {0, 21}

                anParamOptStart = New Single() {0, 1}
                anParamOptStop = New Single() {2, 100}
                anParamOptStep = New Single() {1, 10}
                ' ReDim fills both optimize flags with False.
                ReDim abParamOptimize(1)
                anParamDisplayMin = New Single() {0, 1}
                anParamDisplayMax = New Single() {2, 100}
            Else
                sParamName = New String() {"Periods"}
                anParamType = New enuParamType() {enuParamType.ptLookbackPeriods}
                anParamDefault = New Single() {21}

                anParamOptStart = New Single() {1}
                anParamOptStop = New Single() {100}
                anParamOptStep = New Single() {10}
                ReDim abParamOptimize(0)

                anParamDisplayMin = New Single() {1}
                anParamDisplayMax = New Single() {100}
            End If
        Else
            If mbAllExchanges Then
                sParamName = New String() {"Exchange"}
                anParamType = New enuParamType() {enuParamType.ptExchangeIntl}
                ' ReDim gives a zero default and start, so the exchange parameter begins at 0 and
                ' ranges up to 2.
                ReDim anParamDefault(0)
                ReDim anParamOptStart(0)
                anParamOptStop = New Single() {2}
                anParamOptStep = New Single() {1}
                ReDim abParamOptimize(0)

                ReDim anParamDisplayMin(0)
                anParamDisplayMax = New Single() {2}
            Else
                ' ReDim to -1 makes zero-length arrays, so InitializeParameters receives a count
                ' of 0 and real empty arrays rather than Nothing.
                ReDim sParamName(-1)
                ReDim anParamType(-1)
                ReDim anParamDefault(-1)
                ReDim anParamOptStart(-1)
                ReDim anParamOptStop(-1)
                ReDim anParamOptStep(-1)
                ReDim abParamOptimize(-1)
                ReDim anParamDisplayMin(-1)
                ReDim anParamDisplayMax(-1)
            End If
        End If

        Me.InitializeIndicator(enuIndicatorType.momentum)
        Me.InitializeDescription(sName, sShortName, "")
        Me.InitializeDisplaySettings(sLineDesc.Length, sLineDesc, anLineColor, anLineStyle, Nothing)
        ' Parameters are registered before their display and optimization settings, which use
        ' parallel arrays indexed by the same positions.
        Me.InitializeParameters(sParamName.Length, sParamName, anParamType, anParamDefault)
        Me.InitializeParameterDisplaySettings(anParamDisplayMin, anParamDisplayMax, _
                                                Nothing, _
                                                anIndexDisplayOrderCount, _
                                                anIndexDisplayOrder, _
                                                asIndexDisplayNames)
        Me.InitializeOptimization(anParamOptStart, anParamOptStop, anParamOptStep, abParamOptimize)
        Me.InitializeMenuCategory("Market Breadth")

    End Sub

    '//ValidParameters
    '//Validates whether or not the parameters fall withing the boundaries
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Only smoothed variants have a Periods value to check. A value below 1, such as 0 or 0.5,
        ' is rejected with the message below; the exchange value is not range-checked here.
        If mbSmoothIt Then
            Dim nPeriods As Single
            If mbAllExchanges Then
                nPeriods = mafParamValue(1)
            Else
                nPeriods = mafParamValue(0)
            End If

            If nPeriods < 1 Then
                sErrorDescription = "Periods need to be a positive number!"
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the computed series without drawing. PlotIndicator gets Nothing for the plot and
    ''' bPlot False, so its plotting branch never touches the plot object. The long and short
    ''' outputs end up as the same array, which bSeperateArrays False signals.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        bSeperateArrays = False
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
            Return False
        Else
            afShortIndicator = afLongIndicator
            Return True
        End If

    End Function
    '//Plot
    '//Plots the indicator results
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CallaRo.CSystemPlotExBase, _
                              ByVal oSignals As CallaRo.CVoteLineBase)

        ' Plot discards PlotIndicator's result and does not use oSignals.
        Dim afIndicator() As Single
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Computes the breadth series for the selected exchange and smooths it when configured. When
    ''' bPlot is True and the computation succeeded, it draws the range the breadth call reported
    ''' and then the scale. It returns False for an empty data set, a period below 1, or a failed
    ''' library call.
    ''' </summary>
    Protected Overridable Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, _
                                                 ByRef afIndicator() As Single, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByVal oPlot As CallaRo.CSystemPlotBase, _
                                                 ByVal bPlot As Boolean) As Boolean
        ' An empty data set ends the call before any parameter is read.
        If oDP.NumRec <= 0 Then Return False

        Dim nExchange As CIndicatorLibBase.enuMarketBreadthExchange
        Dim nPeriods As Integer
        If mbAllExchanges Then
            ' The stored value is rounded by CInt before becoming the exchange enum, so a value of
            ' 1.6 selects 2.
            nExchange = CType(CInt(mafParamValue(0)), CIndicatorLibBase.enuMarketBreadthExchange)
            If mbSmoothIt Then nPeriods = CInt(mafParamValue(1))
        Else
            ' Variants without an exchange parameter always ask for exchange 0.
            nExchange = 0
            If mbSmoothIt Then nPeriods = CInt(mafParamValue(0))
        End If

        ' Repeats the ValidParameters rule, so callers of GetEntryFilterData get False rather than
        ' a smoothing call with a zero or negative period.
        If mbSmoothIt _
       AndAlso nPeriods < 1 Then Return False

        ' Filled by indMarketBreadth with the first record holding a value and how many records
        ' follow from there.
        Dim nBeginMarketBreadth As Integer
        Dim nNumberOfRecordsMarketBreadth As Integer

        Dim afMarketBreadth() As Single
        Dim bReturnCode As Boolean

        '//Calculate Market Breadth
        bReturnCode = oIndicators.indMarketBreadth(mnMarketBreadthIndicator, _
                                                         nExchange, _
                                                         oDP, _
                                                         afMarketBreadth, _
                                                         nBeginMarketBreadth, _
                                                         nNumberOfRecordsMarketBreadth)

        ' Smoothing runs from record 0 to the end of the range the breadth call reported. The
        ' records before nBeginMarketBreadth hold no value (FLT_FLOOR), so the average has none
        ' until its first full window of breadth data.
        If mbSmoothIt Then
            ' Example: if breadth starts at record 20 with 230 records, the average is handed 20 +
            ' 230 = 250. That covers records 0 to 249, the same last record the plot uses. The
            ' return code now reflects the smoothing call.
            bReturnCode = oIndicators.indSimpleMovAvg(0, _
                                                      nBeginMarketBreadth + nNumberOfRecordsMarketBreadth, _
                                                      afMarketBreadth, _
                                                      nPeriods, _
                                                      afIndicator)
        Else
            ' Unsmoothed variants hand back the breadth array itself.
            afIndicator = afMarketBreadth
        End If


        '//Plot the results
        If bReturnCode And bPlot Then
            ' GetMinMax fills these, and they are passed unchanged to both the indicator plot and
            ' PlotScale, so the line and the scale share the same bounds.
            Dim afMinIndicator() As Single
            Dim afMaxIndicator() As Single

            ' Determine min/max values.
            GetMinMax(afIndicator, afMinIndicator, afMaxIndicator)

            ' Plot indicator.
            oPlot.PlotFullIndicator(nBeginMarketBreadth, _
                                    nBeginMarketBreadth + _
                                        nNumberOfRecordsMarketBreadth - 1, _
                                    afIndicator, _
                                    manLineColor(0), _
                                    manLineStyle(0), _
                                    manLineWidth(0), _
                                    afMinIndicator, _
                                    afMaxIndicator)

            ' Plot scale.
            PlotScale(oPlot, _
                      afMinIndicator, _
                      afMaxIndicator)
        End If

        Return bReturnCode
    End Function

    ''' <summary>
    ''' By default the scale is fitted automatically to the bounds. Subclasses with fixed ranges
    ''' override this together with GetMinMax.
    ''' </summary>
    Public Overridable Sub PlotScale(ByVal oPlot As CallaRo.CSystemPlotBase, _
                                     ByVal afMinIndicator() As Single, _
                                     ByVal afMaxIndicator() As Single)

        oPlot.PlotFullScaleAuto(afMinIndicator, _
                                afMaxIndicator)

    End Sub

    ''' <summary>
    ''' By default the indicator array itself serves as both the minimum and the maximum, so the
    ''' plot scales to the data; both outputs refer to the input array.
    ''' </summary>
    Public Overridable Sub GetMinMax(ByVal afIndicator() As Single, _
                                     ByRef afMinIndicator() As Single, _
                                     ByRef afMaxIndicator() As Single)

        afMinIndicator = afIndicator
        afMaxIndicator = afIndicator

    End Sub

    ''' <summary>
    ''' Each of these three capability properties answers False for every breadth variant unless a
    ''' subclass overrides it.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
