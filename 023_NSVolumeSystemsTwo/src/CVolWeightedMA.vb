Option Strict Off
Option Explicit On

Imports System.Drawing
Imports CallaRo

''' <summary>
''' Moving average of the close in which each close is weighted by its bar's volume.
''' </summary>
Public Class CVolWeightedMA
    Inherits CIndicatorBase
    '***********************************************************
    ' PURPOSE:  Determine Volume Weighted Mvg average data
    ' default parameters are:
    '    14 periods
    '
    ' REVISIONS:
    '***********************************************************
    Public Sub New()
        Const sFAMILY As String = "Volume Weighted Moving Average"
        Dim sLineLabels() As String = {"VWMA"}
        Dim anLineColors() As Color = {Color.Blue}
        Dim anLineStyles(0) As enuLineStyle
        Dim anLineWidths() As Short = {1}
        Dim sParamNames() As String = {"Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Int}
        ' The default is 14 periods.
        Dim afDefaultParamValues() As Single = {14}
        Dim afDefaultWFStart() As Single = {2}
        Dim afDefaultWFEnd() As Single = {100}
        Dim afDefaultWFInc() As Single = {2}
        Dim afDefaultMCLowerValue() As Single = {100}
        Dim afDefaultMCUpperValue() As Single = {1}
        ' One element per parameter. False by default, so Monte Carlo and walk forward are off.
        Dim abMCEnabled(0) As Boolean  'no monte carlo on this parameter
        Dim abWFEnabled(0) As Boolean  'no walk forward on this parameter

        InitializeIndicator(enuIndicatorType.IndicatorOnPrice)

        ' set the description of the indicator
        InitializeDescription("Volume Weighted Moving Average", "VWMA", sFAMILY)

        ' One line, matching the single label.
        InitializeDisplaySettings(1, sLineLabels, anLineColors, _
                                  anLineStyles, anLineWidths)

        ' Initialize parameters
        InitializeParameters(1, sParamNames, _
                             aenuParamTypes, afDefaultParamValues)

        InitializeParameterDisplaySettings(afDefaultWFStart, _
                                           afDefaultWFEnd, abWFEnabled)

        ' Initialize optimization values
        InitializeOptimization(afDefaultWFInc, _
                               afDefaultMCLowerValue, afDefaultMCUpperValue, abMCEnabled)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return MyBase.WarmupPeriod(afMaxParam)
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot( _
        ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afVWMA() As Single      ' calcultion array
        Dim lWarmupPeriods As Integer
        ' for code readability
        lWarmupPeriods = CInt(ParameterValue(0))
        ReDim afVWMA(oDP.NumRec - 1)

        ' Covers the whole data set. If there are fewer records than Periods, it returns False and
        ' nothing is plotted.
        If Not CalculateVolumeWeightedAverage(0, oDP.NumRec, oDP.ArrClose(), oDP.ArrVolume(), lWarmupPeriods, afVWMA) Then
            Exit Sub
        End If

        ' Drawn with the price, not in a separate pane.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afVWMA, ArrLineColor(0), _
                                    ArrLineStyle(0), ArrLineWidth(0))
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                        ByVal oIndicators As CIndicatorLibBase, _
                        ByRef afLongIndicator() As Single, _
                        ByRef afShortIndicator() As Single, _
                        ByRef bSeperateArrays As Boolean) As Boolean

        ' ---------------------------------------------
        'redim the array so it is the exact same size as the data points
        ' ----------------------------------------------
        ReDim afLongIndicator(oDP.NumRec - 1)

        ' ---------------------------------------------
        ' calculate the VWMA, using the closing price as the test value
        ' ----------------------------------------------
        If Not CalculateVolumeWeightedAverage(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, CInt(ParameterValue(0)), _
                            afLongIndicator) Then
            ' On failure afLongIndicator is left as a full-length array of zeros and
            ' afShortIndicator is not assigned.
            GetEntryFilterData = False
            Exit Function
        End If


        ' ---------------------------------------------
        ' return the array for both long and short signals, the testing is based on price
        ' ----------------------------------------------
        afLongIndicator = afLongIndicator
        ' Both outputs refer to the same array object.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True
    End Function
    '**************************************************************************
    ' PURPOSE:
    '    calculates the moving average of a series of numbers over a given time
    '    period using the Volume Weighted moving average method.
    ' PARAMETERS:
    '    nStartRec - first record to calculate.  MA values will be stored in
    '       this array starting at nStartRec.
    '    nNumRec - number of records to calculate
    '    afValues - array of values to use in the calculation
    '    afWeights - array of weight to use in the calculation
    '    nPeriods - number of periods
    '
    ' RETURNS:
    '    afVWMA - array of moving average values
    '
    ' COMMENTS:
    '
    ' MODIFICATIONS:
    '
    ' 8/13/2018    Zero division fixed
    ' 06/05/09     Added bounds to loop
    '**************************************************************************
    Public Shared Function CalculateVolumeWeightedAverage(ByVal nStartRec As Integer, _
                                       ByVal nNumRec As Integer, _
                                       ByVal afValues() As Single, _
                                       ByVal afWeights() As Single, _
                                       ByVal nPeriods As Integer, _
                                       ByVal afVWMA() As Single) _
                                       As Boolean
        Dim fSum As Single          ' Numerator of VWMA, to maintain multiplication results
        Dim fSumWeights As Single   ' Denominator of VWMA, will be sum of weights
        Dim lRecNum As Integer      ' Record number

        ' validate parameters
        If afValues Is Nothing OrElse afValues.Length < nStartRec + nNumRec Then
            ' Values and weights must each hold at least nStartRec + nNumRec elements.
            Return False
        End If
        If afWeights Is Nothing OrElse afWeights.Length < nStartRec + nNumRec Then
            Return False
        End If
        ' At least nPeriods records are needed. Zero or negative periods are rejected below.
        If nPeriods > nNumRec Then
            Return False
        End If
        If nPeriods <= 0 Then
            Return False
        End If

        ' ----------------------------------------------
        ' Warmup periods get the average of the records so far
        ' ----------------------------------------------
        For lRecNum = nStartRec To nStartRec + nPeriods - 1
            ' Warmup records get the weighted average of all records so far. Closes 10 and 12 with
            ' volumes 100 and 300 give (1000 + 3600) / 400 = 11.5.
            fSum += afValues(lRecNum) * afWeights(lRecNum)
            fSumWeights += afWeights(lRecNum)
            ' If the volume so far is zero, the value is 0 instead of a division by zero.
            If fSumWeights <> 0 Then
                afVWMA(lRecNum) = fSum / fSumWeights
            Else
                afVWMA(lRecNum) = 0
            End If

        Next

        ' ----------------------------------------------
        ' Now take the avg for the specified periods
        ' ----------------------------------------------
        For lRecNum = nStartRec + nPeriods To nStartRec + nNumRec - 1
            ' Sliding window: add the newest record and drop the one nPeriods back. With 3
            ' periods, record 5 averages records 3 to 5.
            fSum += afValues(lRecNum) * afWeights(lRecNum)
            fSum -= afValues(lRecNum - nPeriods) * afWeights(lRecNum - nPeriods)
            fSumWeights += afWeights(lRecNum)
            fSumWeights -= afWeights(lRecNum - nPeriods)
            ' A window whose volume totals zero gives 0, which plots as a drop to zero.
            If fSumWeights <> 0 Then
                afVWMA(lRecNum) = fSum / fSumWeights
            Else
                afVWMA(lRecNum) = 0
            End If
        Next

        ' Only afVWMA elements nStartRec to nStartRec + nNumRec - 1 are written.
        Return True
    End Function
End Class
