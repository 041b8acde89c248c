Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo
Imports CallaRo.CIndicatorLibBase
Imports PelviLix
Imports PelviLix.modSignals


#Region " Volume"
''' <summary>
''' Volume
''' </summary>
Public NotInheritable Class CVolume
    Inherits CIndicatorBase

    Public Sub New()
        ' Each per-line array below must hold cnNUM_LINES entries, and each per-parameter
        ' array cnNUM_PARAMS entries.
        Const cnNUM_LINES As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkGreen}

        Call Me.InitializeIndicator(enuIndicatorType.itVOLUME)
        Call Me.InitializeDescription("Volume", "Volume", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol)
    End Sub

    ''' <summary>
    ''' Plots the volume
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oPlot"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="oSignals"></param>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        With oDP
            ' Volume has no parameters and needs no calculation. The raw volume array is
            ' plotted from bar 0 to the last index, NumRec - 1.
            Call oPlot.PlotVolumeIndicator(0, .NumRec - 1, .ArrVolume, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The volume indicator can theoretically be used by the "Price next bar equal or greater filter"
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator"></param>
    ''' <param name="afShortIndicator"></param>
    ''' <param name="bSeperateArrays"></param>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            ' Both outputs receive the array reference ArrVolume returns. Nothing is computed
            ' here.
            afLongIndicator = .ArrVolume
            afShortIndicator = .ArrVolume
            bSeperateArrays = False
            Return True
        End With
    End Function

End Class
#End Region

#Region " VolumeMA "
''' <summary>
''' Volume Moving Average
''' </summary>
Public NotInheritable Class CVolumeMA
    Inherits CIndicatorBase

    ''' <summary>
    ''' Periods is parameter slot 0, read below as mafParamValue(0).
    ''' </summary>
    Private Const mnPARAM_PERIODS As Integer = 0

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1

        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.Orange}
        ' Styles are left at the enum's zero value.
        Dim aoLineStyle(0 To cnNUM_LINES - 1) As enuLineStyle
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default period of 10 lies inside the absolute range 2 to 22 set below. 2 is also
        ' the smallest period ValidParameters and PlotIndicator accept.
        Dim afParamValue() As Single = {10}
        Dim afOptPStep() As Single = {2}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {2}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {2}
        Dim afAbsPDspMax() As Single = {22}

        Call Me.InitializeIndicator(enuIndicatorType.itVOLUME)
        Call Me.InitializeDescription("Volume Moving Average", "VMA", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol, aoLineStyle, Nothing)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' When this check fails no Return runs. The function then ends with the Boolean
        ' default, False, after the message has been set.
        If mafParamValue(0) <= 1 Then
            sErrorDescription = "Periods must be greater than one (1)"
        Else
            Return True
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' Nothing is passed for the output array. PlotIndicator's ByRef slot must be filled by
        ' the calculation before the plot reads it.
        Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    '''The function can be used as an entry filter (e.g., price next bar equal/greater).
    ''' </summary>
    ''' <param name="oDP">the data pack that holds the data to func</param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator">the array of which to fill up the moving average of the volumes (Long)</param>
    ''' <param name="afShortIndicator">the array of which to fill up the moving average of the volumes (Short)</param>
    ''' <param name="bSeperateArrays">True if the calling function wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    ''' <returns>
    ''' Returns TRUE if execution was successfull; FALSE otherwise.
    ''' </returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                  ByVal oIndicators As CIndicatorLibBase, _
                                                  ByRef afLongIndicator() As Single, _
                                                  ByRef afShortIndicator() As Single, _
                                                  ByRef bSeperateArrays As Boolean) As Boolean
        ' Set first so it is False on every return path, the failure path included.
        bSeperateArrays = False

        'Get the Indicator Data
        If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then
            Return False
        Else
            ' Arrays are reference types, so long and short now point at one array. With
            ' bSeperateArrays False the caller treats them as a single series.
            afShortIndicator = afLongIndicator
            Return True
        End If
    End Function

    '************************************************************************
    'SUB:   PlotIndicator
    'Func:  returns an array which contains as values the smoothed values of the volumes
    'Inputs:
    '       oDP, it holds the data
    'Output: 
    '       returns TRUE if execution was successful; FALSE otherwise
    'Dependencies:
    '       Functions With Side Effects
    '************************************************************************
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                   ByRef afIndicator() As Single, _
                                   ByVal oIndicators As CIndicatorLibBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bShouldPlot As Boolean) As Boolean
        Dim bSuccessfull As Boolean

        'Do not allow periods less than 2
        If mafParamValue(0) < 2 Then Return False

        'Calculate the Simple Moving Average
        With oIndicators
            ' CInt rounds the Single period to the nearest whole number, halves to even (10.5
            ' becomes 10, 11.5 becomes 12). The calculation is given NumRec while the plot
            ' below is given NumRec - 1, the last bar index; keep that pairing.
            bSuccessfull = .indSimpleMovAvg(0, oDP.NumRec, oDP.ArrVolume, CInt(mafParamValue(0)), afIndicator)
        End With

        'Plot
        With oPlot
            ' oPlot is Nothing when GetEntryFilterData calls in. The With block does not
            ' dereference it, so no member of oPlot may be used outside this bShouldPlot
            ' check.
            If bSuccessfull And bShouldPlot Then
                .PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                .PlotFullScaleAuto(afIndicator, afIndicator)
            End If
        End With
        Return bSuccessfull
    End Function

End Class
#End Region

#Region " VolumeROC "
''' <summary>
''' Volume ROC
''' </summary>
Public NotInheritable Class CVolumeROC
    Inherits CIndicatorBase

    ''' <summary>
    ''' Periods is parameter slot 0, read below as mafParamValue(0).
    ''' </summary>
    Private Const mnPARAM_PERIODS As Integer = 0

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1

        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkOrange}
        Dim aoLineStyle(0 To cnNUM_LINES - 1) As enuLineStyle
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default of 14 lies inside 2 to 22. The lower bound matches the minimum of 2 that
        ' ValidParameters and PlotIndicator accept.
        Dim afParamValue() As Single = {14}
        Dim afOptPStep() As Single = {2}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {4}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {2}
        Dim afAbsPDspMax() As Single = {22}

        Call Me.InitializeIndicator(enuIndicatorType.itVOLUME)
        Call Me.InitializeDescription("Volume Rate of Change", "VROC", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol, aoLineStyle, Nothing)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' In a single-line If, every statement after Then belongs to the condition, the Return
        ' included. Putting Return False on its own line would make it run every time.
        If mafParamValue(0) < 2 Then sErrorDescription = "Periods must be greater than one (1)." : Return False

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
    End Sub

    '''<summary>
    '''The function can be used as an entry filter (e.g., volume, volume moving average greater).
    '''</summary>
    '''<param name="oDP">the data pack that holds the data to func</param>
    '''<param name="oIndicators"></param>
    '''<param name="afLongIndicator">the array of which to fill up the Rate Of Change of the volumes (Long)</param>
    '''<param name="afShortIndicator">the array of which to fill up the Rate Of Change of the volumes (Short)</param>
    '''<param name="bSeperateArrays">True if the calling function wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    '''Returns TRUE if execution was successfull; FALSE otherwise
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                           ByVal oIndicators As CIndicatorLibBase, _
                                         ByRef afLongIndicator() As Single, _
                                         ByRef afShortIndicator() As Single, _
                                         ByRef bSeperateArrays As Boolean) As Boolean

        bSeperateArrays = False

        'Get the Indicator Data
        If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then
            Return False
        Else
            afShortIndicator = afLongIndicator
            Return True
        End If

    End Function


    ''**************************************************************************
    ''SUB: PlotIndicator
    ''Date: 4/19/05
    ''Func: returns an array which contains as values the Rate Of Change of the volumes
    ''Inputs:
    ''       oDP, it holds the data
    ''       bShouldPlot, to indicate whether we should plot
    ''Output: 
    ''       returns TRUE if execution was successful; FALSE otherwise
    ''Dependencies:
    ''       CSystemPlotBase 
    ''       CIndicatorLibBase 
    ''       Functions With Side Effects
    ''**************************************************************************
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                    ByRef afIndicator() As Single, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase, _
                                    ByVal bShouldPlot As Boolean) As Boolean
        Dim bSuccessfull As Boolean

        'Check that we have enough data
        If oDP.NumRec < 1 Then Return False
        ' A period longer than the loaded history is refused. A period equal to NumRec is
        ' still passed on.
        If mafParamValue(0) > oDP.NumRec Then Return False

        'Do not allow periods less than 2
        If mafParamValue(0) < 2 Then Return False

        'Calculate the Rate of Change
        With oIndicators
            ' The price rate-of-change routine is run on the volume array, so the series
            ' measured is volume, not price.
            bSuccessfull = .indPriceRateOfChange(0, oDP.NumRec, oDP.ArrVolume, CInt(mafParamValue(0)), afIndicator)
        End With

        'Plot
        With oPlot
            If bSuccessfull And bShouldPlot Then
                .PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                .PlotFullScaleAuto(afIndicator, afIndicator)
            End If
        End With

        'Return that calculation went OK
        Return bSuccessfull
    End Function
End Class
#End Region

#Region " Voted Signals "
''' <summary>
''' Draws the vote line's voted buy and sell signals as arrows on the primary chart zone. It has
''' no parameters and supplies no entry filter data.
''' </summary>
Public NotInheritable Class CVotedSignalsInd
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.LightGreen}
        Dim aoLineStyle(0 To cnNUM_LINES - 1) As enuLineStyle

        Call Me.MakeProperietary()
        Call Me.InitializeIndicator(enuIndicatorType.itVoteLine, True)
        Call Me.InitializeDescription("Voted Signals", "VOTED SIG", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol, aoLineStyle, Nothing)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Voted signals supply no entry filter data. The output arrays are left untouched and
        ' False is returned.
        Return False
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        If oSignals Is Nothing Then Exit Sub
        ' No arrows are drawn while the global mode is the optimization phase, even when a
        ' vote line is supplied.
        If goGlobals.Mode = enuMode.OptimizationPhase Then Exit Sub

        ' A new signal set is made on every call, so arrows do not build up across redraws.
        Dim objPlotSignals As New CSignals
        ' oDP must be a COTDPBase here or the cast throws InvalidCastException.
        ' indVotedSignals casts it back to CNSDPBase for periodicity, compression and prices.
        If indVotedSignals(CType(oDP, COTDPBase), oSignals, objPlotSignals) = True Then
            oPlot.PlotPriceSignals(CType(objPlotSignals, CSignalsExBase))
        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function


    ''' <summary>
    ''' IND: VOTED SIGNALS
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oSignals"></param>
    ''' <param name="oPlotSignals"></param>
    ''' <remarks>Fills oPlotSignals with the buy and sell signals to plot.
    ''' Returns False if there are no voted signals.
    ''' </remarks>
    Public Function indVotedSignals(ByVal oDP As COTDPBase, ByVal oSignals As CVoteLineBase, ByVal oPlotSignals As CSignalsBase) As Boolean
        'GET THE DATA
        Dim lIdx As Integer
        Dim afLow() As Single
        Dim afHigh() As Single
        Dim lNumVotedSignals As Integer
        Dim alOTDate() As Integer = Nothing
        Dim alSignal() As Integer = Nothing
        Dim aoPattern() As TypePatternSystemInfo = Nothing
        Dim aiTR() As Short = Nothing
        Dim ai_C1() As Short = Nothing
        Dim eSignal As enuSignals

        'Get the Data
        With oSignals
            ' The vote line is queried for the data pack's own periodicity and compression.
            ' The count returned bounds every array read in the loop below.
            lNumVotedSignals = .VotedSignals(CType(oDP, CNSDPBase).Periodicity, CType(oDP, CNSDPBase).Compression, alSignal, alOTDate, aoPattern, aiTR, ai_C1)
        End With
        ' With no voted signals nothing is added, and False tells Plot to skip
        ' PlotPriceSignals.
        If lNumVotedSignals = 0 Then Return False

        'Get the Arrays
        With CType(oDP, CNSDPBase)
            ' The loop below reads alSignal and alOTDate at the signal's position lIdx, and
            ' afLow and afHigh at its bar, alOTDate(lIdx).
            afLow = .ArrLow
            afHigh = .ArrHigh()
        End With
        'Draw Arrows
        For lIdx = 0 To lNumVotedSignals - 1
            eSignal = SignalEnum(alSignal(lIdx))
            ' Buy arrows anchor at the bar low and sell arrows at the bar high. Any other
            ' signal value adds nothing.
            If eSignal = enuSignals.Buy Then
                oPlotSignals.AddSignalToPlot(enuSignals.Buy, alOTDate(lIdx), afLow(alOTDate(lIdx)), enuPCDChartZone.PCD_PRIMARY_CHART_ZONE)
            ElseIf eSignal = enuSignals.Sell Then
                oPlotSignals.AddSignalToPlot(enuSignals.Sell, alOTDate(lIdx), afHigh(alOTDate(lIdx)), enuPCDChartZone.PCD_PRIMARY_CHART_ZONE)
            End If
        Next lIdx

        Return True
    End Function


End Class
#End Region

#Region " Weighted Close "
''' <summary>
''' Weighted close of each bar, computed from close, low and high and drawn over prices. It has
''' no parameters.
''' </summary>
Public NotInheritable Class CWeightedClose
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.Orange}
        Dim aoLineStyle(0 To cnNUM_LINES - 1) As enuLineStyle

        Call Me.InitializeIndicator(enuIndicatorType.itMOV_AVG)
        Call Me.InitializeDescription("Weighted Close", "WCLOSE", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol, aoLineStyle, Nothing)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False

        'Get the Indicator Data
        If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then
            Return False
        Else
            afShortIndicator = afLongIndicator
            Return True
        End If
    End Function

    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                   ByRef afIndicator() As Single, _
                                   ByVal oIndicators As CIndicatorLibBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bShouldPlot As Boolean) As Boolean
        Dim bSuccessfull As Boolean

        'Check that we have enough data
        If oDP.NumRec < 1 Then Return False

        'Calculate the Weighted Close
        With oIndicators
            bSuccessfull = .indWeightedClose(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afIndicator)
        End With

        'Plot
        With oPlot
            If bSuccessfull And bShouldPlot Then
                ' Drawn over prices with PlotPriceIndicator, so no scale call follows. The
                ' volume and volatility indicators do call PlotFullScaleAuto after
                ' PlotFullIndicator.
                .PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If
        End With
        Return bSuccessfull
    End Function

End Class
#End Region

#Region " Weighted Moving Average "
''' <summary>
''' Weighted moving average of closes over Periods bars, drawn over prices.
''' </summary>
Public NotInheritable Class CWeightedMovAvg
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkOrange}
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default of 14 lies inside 1 to 300. The lower bound 1 matches the minimum
        ' ValidParameters accepts.
        Dim afParamValue() As Single = {14}
        Dim afOptPStep() As Single = {6}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {4}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {1}
        Dim afAbsPDspMax() As Single = {300}

        Call Me.InitializeIndicator(enuIndicatorType.itMOV_AVG)
        Call Me.InitializeDescription("Moving Average (Weighted)", "WMA", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing

        With oDP
            With oIndicators
                ' Plot calculates directly and draws only when the calculation reports
                ' success; otherwise nothing is drawn.
                If .indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                    Call oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Then sErrorDescription = "Periods cannot be less than one (1)." : Return False

        Return True
    End Function

    ''' <summary>
    ''' Lets the users know if this function can be used as an entry filter (e.g., price next bar equal/greater).
    ''' </summary>
    ''' <param name="oDP">the data pack that holds the data to func</param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator">the array of which to fill up the weighted moving average of the closes (Long)</param>
    ''' <param name="afShortIndicator">the array of which to fill up the weighted moving average of the closes (Short)</param>
    ''' <param name="bSeperateArrays">The user wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    ''' <returns>Returns TRUE if execution was successfull; FALSE otherwise.</returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean

        With oDP
            bSuccess = oIndicators.indWeightedMovAvg(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            ' This runs whether or not the calculation succeeded. On failure the short side
            ' gets whatever the long array was left holding.
            afShortIndicator = afLongIndicator
        End With
        bSeperateArrays = False
        Return bSuccess
    End Function

End Class
#End Region

#Region " WildersVolatility "
''' <summary>
''' Wilder's volatility from high, low and close over Periods bars, drawn with an automatic
''' scale. The short name shown is ATR.
''' </summary>
Public NotInheritable Class CWildersVolatility
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkOrange}
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default of 14 lies inside 2 to 100. The lower bound 2 matches the minimum
        ' ValidParameters accepts.
        Dim afParamValue() As Single = {14}
        Dim afOptPStep() As Single = {6}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {4}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {2}
        Dim afAbsPDspMax() As Single = {100}

        Call Me.InitializeIndicator(enuIndicatorType.itVOLATILITY)
        Call Me.InitializeDescription("WildersVolatility", "ATR", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing

        With oDP
            With oIndicators
                If .indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                    Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                End If
            End With
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 2 Then sErrorDescription = "Periods cannot be less than two (2)." : Return False

        Return True
    End Function

    ''' <summary>
    ''' Lets the users know if this function can be used as an entry filter (e.g., price next bar equal/greater).
    ''' </summary>
    ''' <param name="oDP">the data pack that holds the data to func</param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator">the array of which to fill up the volatility values (Long)</param>
    ''' <param name="afShortIndicator">the array of which to fill up the volatility values (Short)</param>
    ''' <param name="bSeperateArrays">The user wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    ''' <returns>Returns TRUE if execution was successfull; FALSE otherwise.</returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean

        With oDP
            bSuccess = oIndicators.indWildersVolatility(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            ' On failure afShortIndicator is left as the caller passed it.
            If bSuccess Then afShortIndicator = afLongIndicator
        End With
        bSeperateArrays = False
        Return bSuccess
    End Function

End Class
#End Region

#Region " Williams %R "
''' <summary>
''' Williams %R from high, low and close over Periods bars, drawn with a custom -20 and -80
''' scale.
''' </summary>
Public NotInheritable Class CWILLR
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkOrange}
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default of 14 lies inside 2 to 100. The lower bound 2 matches the minimum
        ' ValidParameters accepts.
        Dim afParamValue() As Single = {14}
        Dim afOptPStep() As Single = {6}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {4}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {2}
        Dim afAbsPDspMax() As Single = {100}

        Call Me.InitializeIndicator(enuIndicatorType.itOVERBOUGHT_OVERSOLD)
        Call Me.InitializeDescription("Williams %R", "WILLR", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing
        Dim afScale(0 To 1) As Single
        Dim asLabels(0 To 1) As String

        With oDP
            With oIndicators
                If .indWillR(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                    Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    ' Williams %R runs from -100 to 0, and these are the -20 and -80 levels.
                    ' Each label must sit at the same index as its value, and the count 2
                    ' passed below must equal the length of both arrays. This custom scale
                    ' takes the place of PlotFullScaleAuto.
                    afScale(1) = -80 : afScale(0) = -20
                    asLabels(1) = "-80"
                    asLabels(0) = "-20"

                    'Draw a Custom Scale
                    Call oPlot.PlotFullScaleCustom(2, afScale, asLabels, afIndicator, afIndicator, False, oPlot.Palette(CallaRo.enuPCDPalette.PCD_PALETTE_INDICATORS))

                End If
            End With
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 2 Then sErrorDescription = "Periods cannot be less than two (2)." : Return False

        Return True
    End Function


    ''' <summary>
    ''' Lets the users know if this function can be used as an entry filter (e.g., price next bar equal/greater).
    ''' </summary>
    ''' <param name="oDP">the data pack that holds the data to func</param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator">the array of which to fill up the Williams %R values (Long)</param>
    ''' <param name="afShortIndicator">the array of which to fill up the Williams %R values (Short)</param>
    ''' <param name="bSeperateArrays">The user wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    ''' <returns>Returns TRUE if execution was successfull; FALSE otherwise.</returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean

        With oDP
            bSuccess = oIndicators.indWillR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            If bSuccess Then afShortIndicator = afLongIndicator
        End With
        bSeperateArrays = False
        Return bSuccess
    End Function

End Class
#End Region

#Region " Worst Draw Down "
''' <summary>
''' Maximum drawdown of closes, drawn over prices. It has no parameters.
''' </summary>
Public NotInheritable Class CWorstDrawDown
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkRed}
        Dim aoLineStyle(0 To cnNUM_LINES - 1) As enuLineStyle

        Call Me.InitializeIndicator(enuIndicatorType.itVOLATILITY)
        Call Me.InitializeDescription("Max Draw Down", "MDD", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol, aoLineStyle, Nothing)
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afWorstDrawDown() As Single = Nothing

        With oDP
            ' Drawdown needs only closes and has no parameters, which is why ValidParameters
            ' always returns True.
            If oIndicators.indMaxDrawDown(0, oDP.NumRec, .ArrClose, afWorstDrawDown) Then
                Call oPlot.PlotPriceIndicator(0, .NumRec - 1, afWorstDrawDown, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean
        With oDP
            bSuccess = oIndicators.indMaxDrawDown(0, oDP.NumRec, .ArrClose, afLongIndicator)
            ' Clone gives the short side its own copy of the drawdown values, so writing to
            ' one array leaves the other unchanged. The other indicators here hand the same
            ' array to both sides.
            If bSuccess Then afShortIndicator = CType(afLongIndicator.Clone, Single())
        End With
        bSeperateArrays = False
        Return bSuccess
    End Function


End Class
#End Region

#Region " Zero Lag Exponential Moving Average "
''' <summary>
''' Zero-lag exponential moving average of closes over Periods bars, drawn over prices.
''' </summary>
Public NotInheritable Class CZeroLagExpMovAvg
    Inherits CIndicatorBase

    Public Sub New()
        Const cnNUM_LINES As Integer = 1
        Const cnNUM_PARAMS As Integer = 1
        Dim asLineDescrip() As String = {"Indicator"}
        Dim aoLineCol() As Color = {Color.DarkMagenta}
        Dim asParamDescrip() As String = {"Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.ipInteger}
        ' The default of 14 lies inside 1 to 300. The lower bound 1 matches the minimum
        ' ValidParameters accepts.
        Dim afParamValue() As Single = {14}
        Dim afOptPStep() As Single = {6}
        Dim afOptPStop() As Single = {22}
        Dim afDfltPDspMin() As Single = {4}
        Dim abDfltPDspNA() As Boolean = {True}
        Dim afAbsPDspMin() As Single = {1}
        Dim afAbsPDspMax() As Single = {300}

        Call Me.InitializeIndicator(enuIndicatorType.itMOV_AVG)
        Call Me.InitializeDescription("Moving Average (Zero Lag Exponential)", "ZMA", "")
        Call Me.InitializeDisplaySettings(cnNUM_LINES, asLineDescrip, aoLineCol)
        Call Me.InitializeParameters(cnNUM_PARAMS, asParamDescrip, aeParamType, afParamValue)
        Call Me.InitializeParameterDisplaySettings(afAbsPDspMin, afAbsPDspMax, Nothing, Nothing, Nothing, Nothing)
        Call Me.InitializeOptimization(afOptPStep, afOptPStop, afDfltPDspMin, abDfltPDspNA)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing

        With oDP
            With oIndicators
                If .indZeroLagExponentialMovingAverage(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                    Call oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))

                End If
            End With
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Then sErrorDescription = "Periods cannot be less than one (1)." : Return False

        Return True
    End Function

    ''' <summary>
    ''' Lets the users know if this function can be used as an entry filter (e.g., price next bar equal/greater).
    ''' </summary>
    ''' <param name="oDP">the data pack that holds the data to func</param>
    ''' <param name="oIndicators"></param>
    ''' <param name="afLongIndicator">the array of which to fill up the zero lag moving average of the closes (Long)</param>
    ''' <param name="afShortIndicator">the array of which to fill up the zero lag moving average of the closes (Short)</param>
    ''' <param name="bSeperateArrays">The user wants to user SEPERATE ARRAYS for long and short trades; False if the arrays should be the same.</param>
    ''' <returns>Returns TRUE if execution was successfull; FALSE otherwise.</returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean
        With oDP
            bSuccess = oIndicators.indZeroLagExponentialMovingAverage(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            If bSuccess Then afShortIndicator = afLongIndicator
        End With
        bSeperateArrays = False
        Return bSuccess
    End Function

End Class
#End Region
