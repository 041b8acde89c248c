' Compares the chart's closing prices with the closes of a reference symbol over a set period, in
' either price or percent, and plots the result. The constructor declares three parameters: a
' period, a reference symbol whose default text is set through InitializeParametersString, and a
' unit picked from a two-item list. Plot and GetEntryFilterData share the private PlotIndicator.
' It fetches the reference series through modMain.GetClose, calls indRelativeStrength, pads the
' output to the record count, and draws only when asked and given a plot object.
Option Strict off
Option Explicit On

Public NotInheritable Class CRelativeStrength : Inherits CallaRo.CIndicatorBase

' *******************************************************************************
' * Properitary parameters for this indicator
' * note: parameters are zero based
' *******************************************************************************
    Private Const mnPARAM_PERIOD As Integer = 0
    ''' <summary>
    ''' The symbol parameter carries its value as a string, so its numeric default in
    ''' InitializeParameters is 0 and the text is set separately.
    ''' </summary>
    Private Const mnPARAM_SYMBOL As Integer = 1
    Private Const mnPARAM_UNIT As Integer = 2
    ''' <summary>
    ''' The lowest finite Single value, written into positions the calculation did not fill.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38

    ''' <summary>
    ''' Against the S&amp;P 500 ($SPX, the script language's default reference) over 21 periods, in
    ''' percent (enuUnitType.unitPercent = 2; 1 compares the prices themselves).
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim asParamName() As String = {"Period", "Reference Symbol", "Unit"}
        Dim anParamType() As CallaRo.enuParamType = {CallaRo.enuParamType.Period, CallaRo.enuParamType.SYMBOL_REFERENCE, CallaRo.enuParamType.List}
        Dim anListValues()() As Integer = {Nothing, Nothing, New Integer() {1, 2}}
        Dim asListNames()() As String = {Nothing, Nothing, New String() {"Price", "Percent"}}

        InitializeIndicator(CallaRo.enuIndicatorType.Oscillator)
        InitializeDescription("Relative Strength", "RS", "")
        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Green})
        InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {21, 0, CallaRo.enuUnitType.unitPercent})
        InitializeParametersString(1, New Integer() {mnPARAM_SYMBOL}, New String() {"$SPX"})
        ' Minimum and maximum per parameter are Period 2 to 100, Symbol 0 to 0 and Unit 1 to 2.
        ' Only the Unit slot gets list values and names: 1 for Price and 2 for Percent.
        InitializeParameterDisplaySettings(New Single() {2, 0, 1}, New Single() {100, 0, 2}, Nothing, New Integer() {0, 0, 2}, anListValues, asListNames)
    End Sub
' ******************************************************************************

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bValidParameters As Boolean

        If Me.ParameterValue(mnPARAM_PERIOD) < 2 Then
            sErrorDescription = "Period must be greater than two (2)."
        ElseIf Me.ParameterValue(mnPARAM_PERIOD) > 100 Then
            sErrorDescription = "Period must be greater than one hundred (100)."
        ElseIf (Me.ParameterValue(mnPARAM_UNIT) < 1) Or (Me.ParameterValue(mnPARAM_UNIT) > 2) Then
            sErrorDescription = "Invalid Unit value!"
        Else
            bValidParameters = True
        End If

        Return bValidParameters

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIndicator() As Single

        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False

        If (PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)) Then
            ' One array serves both directions, which matches bSeperateArrays being set to False
            ' above.
            afShortIndicator = afLongIndicator
            Return True
        End If
        Return False
    End Function

    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim sSymbol As String
        Dim lRecUnit As Integer, lPeriod As Integer, lFormatCount As Integer
        Dim bIndicatorExists As Boolean
        Dim afData() As Single
        Dim eUnit As CallaRo.enuUnitType
        Dim i As Integer, lCalcCount As Integer

        ' Obtain Parameters to Become Variables
        eUnit = CType(CInt(Me.ParameterValue(mnPARAM_UNIT)), CallaRo.enuUnitType)

        ' Check validity of actual data
        With oDP
            If .NumRec <= 0 Then Return False

            lPeriod = CInt(Me.ParameterValue(mnPARAM_PERIOD))

            ' Check for sufficient number of records
            If lPeriod >= .NumRec Then Return False

            sSymbol = Me.ParameterValueString(mnPARAM_SYMBOL)

            ' store the number of non adjusted records in the file.
            lFormatCount = .NumRec

            ' obtain the price series we are interested in and store it in an array
            afData = modMain.GetClose(oDP, sSymbol, String.Empty, String.Empty)

            ' Check that we have retrieved a valid array
            If afData IsNot Nothing Then

                ' Start of indicator calcualtions
                With oIndicators
                    ' lRecUnit keeps its default of zero, so the calculation starts at the first
                    ' record and covers lFormatCount records.
                    bIndicatorExists = .indRelativeStrength(lRecUnit, lFormatCount, lPeriod, eUnit, oDP.ArrClose, afData, afIndicator)
                End With

                ' redimension the array to include offset and values not calculated
                If afIndicator.Length < oDP.NumRec Then
                    lCalcCount = afIndicator.Length
                    ReDim Preserve afIndicator(oDP.NumRec - 1)
                    For i = lCalcCount To oDP.NumRec - 1
                        afIndicator(i) = FLT_FLOOR
                        If (i > 0) Then
                            If (i + 1 = oDP.NumRec) Then
                                afIndicator(i) = afIndicator(i - 1)
                            End If
                        End If
                    Next
                End If

                '////////////////////////////////////////////////////////////////////////////////////////////////
                '// PlotStyle
                '/////////////////////////////////////////////////////////////////////////////////////////////////
                If bIndicatorExists And bShouldPlot And Not IsNothing(oPlot) Then
                    With oPlot
                        ' Drawing starts after the first lPeriod records. With period 21 and 100
                        ' records it spans records 21 to 99.
                        .PlotFullIndicator(lRecUnit + lPeriod, lFormatCount + lRecUnit - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                        .PlotFullScaleAuto(afIndicator, afIndicator)
                    End With
                End If
            End If
        End With


        Return bIndicatorExists

    End Function

End Class
