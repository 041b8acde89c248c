Imports System.Drawing
Imports CallaRo


''' <summary>
''' Moneyflowindex Trendline Breakout combination trade system.
''' </summary>
''' <remarks>
''' Each indicator generates trade signals separately and if 
''' a confirming signal is present, the system produces a trade signal.
''' </remarks>
Public Class CSystemMFITLB
    Inherits CSystemBase

    Private mnSystemParms As Integer
    Private mnSystemLines As Integer

    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ''' <summary>
    ''' MFI values run from 0 to 100. The center value of 50 is passed to FilterSignals.
    ''' </summary>
    Private Const mfCENTER_VALUE As Single = 50.0#
    Private Const mfLOWEST_VALUE As Single = 0.0#
    Private Const mfHIGHEST_VALUE As Single = 100.0#
    Private Const mfINCREMENT_VALUE As Single = 1.0#

    Private Const mfSHORT_ABOVE As Single = 0.0#
    Private Const mfLONG_BELOW As Single = 0.0#


    Private moInd As New GartaRa.CMoneyFlowIndex
    Private moTrendlines As New CPatternTrendlines

    ''' <summary>
    ''' Create a MFI Trendline Breakout system
    ''' </summary>
    Public Sub New()
        Dim typDummyParmsList As modTLBSystemUtils.structParms
        Dim typDummyLinesList As modTLBSystemUtils.structLines

        'Set the bounds 
        modTLBSystemUtils.PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, typDummyParmsList, typDummyLinesList)


        'Over ride editable parameters
        modTLBSystemUtils.OverrideEditableParameters(moTrendlines)

        ' This count is read only after PrepTLBParms has filled mnNumSystemParms and
        ' OverrideEditableParameters has run on moTrendlines.
        Dim nNumSystemParms As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

        ' A VB bound of count - 1 gives exactly count elements. A count of zero gives empty
        ' arrays.
        Dim arrParameterNames(nNumSystemParms - 1) As String
        Dim arrParameterTypes(nNumSystemParms - 1) As enuParamType

        Dim arrParameterValues(nNumSystemParms - 1) As Single
        Dim arrParameterMin(nNumSystemParms - 1) As Single
        Dim arrParameterMax(nNumSystemParms - 1) As Single
        Dim arrParameterShadow(nNumSystemParms - 1) As Boolean
        Dim arrParameterOptimize(nNumSystemParms - 1) As Boolean
        Dim arrParameterStep(nNumSystemParms - 1) As Single
        Dim arrItemList(nNumSystemParms - 1)() As String
        Dim arrDisplayedNames(nNumSystemParms - 1)() As Integer
        Dim arrDisplayOrder(nNumSystemParms - 1) As Integer

        Dim nNumSystemLines As Integer = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        Dim arrLineNames(nNumSystemLines - 1) As String
        Dim typLineColor(nNumSystemLines - 1) As Color
        Dim typLineStyle(nNumSystemLines - 1) As enuLineStyle

        ' The system's own parameters sit after the indicator and trendline parameters, so this
        ' offset is where they begin. For example, 1 + 2 + 2 parameters gives a total of 5 and an
        ' offset of 3. The buy level is then read from index 3 and the sell level from index 4.
        mnSystemParms = nNumSystemParms - mnNumSystemParms
        mnSystemLines = nNumSystemLines - mnNumSystemLines

        'Load the parameter arrays with information
        modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nNumSystemParms, _
                       arrParameterNames, _
                       arrParameterTypes, arrParameterValues, _
                       arrParameterMin, arrParameterMax, _
                       arrParameterShadow, arrParameterOptimize, arrParameterStep, _
                       arrItemList, arrDisplayedNames, arrDisplayOrder, _
                       typDummyParmsList)

        'Load the trading line information
        modTLBSystemUtils.LoadLines(moInd, moTrendlines, nNumSystemLines, arrLineNames, typLineColor, typLineStyle, typDummyLinesList)

        'Initialize indicator parameters
        arrParameterMin(0) = 6
        arrParameterMin(1) = 1
        arrParameterMin(2) = 2
        arrParameterMin(3) = mfLOWEST_VALUE
        arrParameterMin(4) = mfLOWEST_VALUE

        ' With min 6, max 38 and step 4, the optimizer tries 6, 10, ..., 38, which is nine
        ' periods. Index 0 is the only parameter marked for optimization.
        arrParameterMax(0) = 38
        arrParameterMax(1) = 7
        arrParameterMax(2) = 4
        arrParameterMax(3) = mfHIGHEST_VALUE
        arrParameterMax(4) = mfHIGHEST_VALUE

        arrParameterValues(0) = 20
        arrParameterValues(1) = 7
        arrParameterValues(2) = 2
        ' The buy and sell level defaults span the full 0 to 100 MFI range.
        arrParameterValues(3) = mfLOWEST_VALUE
        arrParameterValues(4) = mfHIGHEST_VALUE

        arrParameterOptimize(0) = True
        arrParameterOptimize(1) = False
        arrParameterOptimize(2) = False
        arrParameterOptimize(3) = False
        arrParameterOptimize(4) = False


        arrParameterStep(0) = 4.0#
        arrParameterStep(1) = 1.0#
        arrParameterStep(2) = 1.0#
        arrParameterStep(3) = 1.0#
        arrParameterStep(4) = 1.0#


        'Assign the description.
        Dim sPreDescription As String
        Dim sDescription As String
        Dim sShortDescription As String

        'Create a concatenated name for machine use
        sPreDescription = moInd.Name & "-" & moTrendlines.Name

        'Short name for interface
        sDescription = "MFI-TLB"

        'Create a long descriptive name
        sShortDescription = IIf(moInd.Description = "", moInd.Name, moInd.Description) & " - " & moTrendlines.Description


        MyBase.InitializeDescription(sPreDescription, sDescription, sShortDescription)

        'Load the parameters
        MyBase.InitializeParameters(nNumSystemParms, arrParameterNames, arrParameterTypes, arrParameterValues)

        'Load the display information
        MyBase.InitializeDisplaySettings(nNumSystemLines, arrLineNames, typLineColor, typLineStyle, Nothing)

        'Write the parameter display format information
        MyBase.InitializeParameterDisplaySettings(arrParameterMin, arrParameterMax, arrParameterShadow, arrDisplayOrder, arrDisplayedNames, arrItemList)

        ' Optimization reuses the same min and max arrays as the parameter display.
        MyBase.InitializeOptimization(arrParameterMin, arrParameterMax, arrParameterStep, arrParameterOptimize)
    End Sub

    ''' <summary>
    ''' Create signals for a MFI/Trendline breakout.
    ''' </summary>
    ''' <param name="nStartRec">Starting record to consider</param>
    ''' <param name="nEndRec">Ending record to consider</param>
    ''' <param name="oDP">Dataprovider containing security update data</param>
    ''' <param name="oSignals">Signals library to receive completed signals</param>
    ''' <param name="oIndicators">Indicator library of calculated indicators for access</param>
    Public Overrides Sub CreateSignals( _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase)

        Dim arrMFI() As Single

        Dim nRatioBand As Boolean = False

        Dim nMFI As Integer

        Dim fBuySignalLevel, fSellSignalLevel As Single


        Dim bHoldMiddle As Boolean = True

        ' Edited values must reach moInd and moTrendlines before the MFI period is read from
        ' moInd.
        modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

        nMFI = moInd.ParameterValue(0)


        fBuySignalLevel = MyBase.ParameterValue(mnSystemParms + 0)
        fSellSignalLevel = MyBase.ParameterValue(mnSystemParms + 1)

        ' MFI is computed over the whole series, not just nStartRec to nEndRec, so the earlier
        ' records are available as history. If the calculation fails, no signals are produced.
        If oIndicators.indMoneyFlowIndex(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, nMFI, arrMFI) = False Then Exit Sub


        Dim typPatternResults() As CPatternBase.TypePatternResult = _
            modTLBSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, arrMFI)

        'filter the signals
        typPatternResults = modTLBSystemUtils.FilterSignals( _
            nStartRec, nEndRec, fBuySignalLevel, fSellSignalLevel, mfCENTER_VALUE, bHoldMiddle, oDP, arrMFI, typPatternResults)

        ' Only the results that survive FilterSignals are recorded.
        modTLBSystemUtils.RecordSignals(typPatternResults, oDP, oSignals, arrMFI)

    End Sub

    ''' <summary>
    ''' Create a plot and associated signals for a MFI/Trendline Breakout system
    ''' </summary>
    ''' <param name="oDP">DataProvider with security price data</param>
    ''' <param name="oSignals">Signal library to receive generated signals</param>
    ''' <param name="oIndicators">Indicator library to get calculated indicators from</param>
    ''' <param name="oPlot">Plot to outline on</param>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim arrMFI() As Single
        Dim arrTrendlineUp() As Single
        Dim arrTrendlineDn() As Single

        Dim bCreateSignals As Boolean = True

        Dim bForecast As Boolean = False

        Dim nMFI As Integer

        Dim fBuySignalLevel, fSellSignalLevel As Single

        Dim typPatternResults() As CPatternBase.TypePatternResult

        Dim bHoldMiddle As Boolean = False

        'Copy any changes to parameters into the component indicators.
        modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)
        'Copy any updates to lines
        modTLBSystemUtils.WriteLinesBack(Me, moInd, moTrendlines)

        nMFI = moInd.ParameterValue(0)


        fBuySignalLevel = MyBase.ParameterValue(mnSystemParms + 0)
        fSellSignalLevel = MyBase.ParameterValue(mnSystemParms + 1)


        ' The MFI period must lie between 1 and NumRec, or nothing is plotted.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        If oDP.NumRec <= 0 Then Exit Sub


        If oIndicators.indMoneyFlowIndex(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, nMFI, arrMFI) = False Then Exit Sub

        ' Array assignment shares the same array rather than copying it. Any write through the
        ' trendline arrays also changes arrMFI.
        arrTrendlineUp = arrMFI
        arrTrendlineDn = arrMFI

        ' The plot runs over every record, with oPlot passed and the plot flag set to True.
        typPatternResults = modTLBSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, arrMFI)

        'filter the signals
        typPatternResults = modTLBSystemUtils.FilterSignals(0, oDP.NumRec - 1, fBuySignalLevel, fSellSignalLevel, mfCENTER_VALUE, bCreateSignals, oDP, arrMFI, typPatternResults)

        modTLBSystemUtils.RecordSignals(typPatternResults, oDP, oSignals, arrMFI)

        'plot the indicator components
        moInd.Plot(oDP, oIndicators, oPlot, Nothing)

        modTLBSystemUtils.PlotSignals(typPatternResults, oDP, oSignals, oIndicators, oPlot, bCreateSignals, moTrendlines, moInd, arrMFI, arrTrendlineUp, arrTrendlineDn, bForecast)

        If bHoldMiddle Then
            modTLBSystemUtils.PlotPivots(arrMFI, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, arrTrendlineUp, arrTrendlineDn, oIndicators)
        End If

    End Sub

End Class
