' Computes an adaptive moving average of one chosen price series (open, high, low or close) and
' either draws it over the price chart or returns it as entry-filter data. The four index
' constants address the parameter slots, so their order must match the name, type and default
' arrays built in the constructor. Plot and GetEntryFilterData both go through PlotIndicator,
' which repeats the period checks, picks the price array and calls the indicator library; only the
' drawing step depends on its flag.
Option Strict On
Option Explicit On

Imports CallaRo


Public NotInheritable Class CMovingAverageAdaptive
    Inherits CIndicatorBase

    ''' <summary>
    ''' These are slot indexes into mafParamValue and follow the order of asParamName, so slot 0 is
    ''' the price field and slot 3 the slow period.
    ''' </summary>
    Private Const mnPARAM_PRICEFIELD As Integer = 0
    Private Const mnPARAM_EFF_PERIOD As Integer = 1
    Private Const mnPARAM_F_PERIODS As Integer = 2
    Private Const mnPARAM_S_PERIODS As Integer = 3

    ' Kaufman's standard: efficiency over 10 periods between a fast 2 and a slow 30, on the close
    Public Sub New()
        MyBase.New()

        Dim asParamName() As String = {"Price Field", "Efficiency Periods", "Fast Periods", "Slow Periods"}
        Dim anParamType() As enuParamType = {enuParamType.List, enuParamType.Period, enuParamType.Period, enuParamType.Period}
        ' The list values and names line up with enuPriceField, so list entry 0 is Open and entry
        ' 3 is Close.
        Dim anListValues()() As Integer = {New Integer() {0, 1, 2, 3}, Nothing, Nothing, Nothing}
        Dim asListNames()() As String = {New String() {"Open", "High", "Low", "Close"}, Nothing, Nothing, Nothing}

        InitializeIndicator(enuIndicatorType.Price)
        InitializeDescription("Adaptive Moving Average", "AMA", "")
        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Blue})
        ' The defaults are in slot order: the price field as Close (3), then efficiency 10, fast 2
        ' and slow 30.
        InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {enuPriceField.Close, 10, 2, 30})
        InitializeParameterDisplaySettings(New Single() {0, 2, 2, 2}, New Single() {3, 100, 100, 200}, Nothing, New Integer() {4, 0, 0, 0}, anListValues, asListNames)
    End Sub

    Public Enum enuPriceField
        Open = 0
        High = 1
        Low = 2
        Close = 3
    End Enum

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' The field is held as a Single, so the range test accepts values from 0 up to but not
        ' including 4.
        If(mafParamValue(mnPARAM_PRICEFIELD) < 0 Or mafParamValue(mnPARAM_PRICEFIELD) >= 4) Then
            sErrorDescription = "Price Field must be (0=Open, 1=High, 2=Low, 3=Close)"
            Return False
        End If

        If(mafParamValue(mnPARAM_EFF_PERIOD) < 2) Then
	        sErrorDescription = "Efficiency Periods must be greater than one (1)"
	        Return False
        End If

        If(mafParamValue(mnPARAM_F_PERIODS) < 2) Then
	        sErrorDescription = "Fast Periods must be greater than one (1)"
	        Return False
        End If

        If(mafParamValue(mnPARAM_S_PERIODS) < 2) Then
	        sErrorDescription = "Slow Periods must be greater than one (1)"
	        Return False
        End If
    
      ValidParameters = True

    End Function

    Public Overrides Sub Plot(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotExBase,
                ByVal oSignals As CVoteLineBase)
        PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByRef afLongIndicator() As Single,
                ByRef afShortIndicator() As Single,
                ByRef bSeperateArrays As Boolean) As Boolean

        bSeperateArrays = False

        If(Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)) Then Return False

        ' Long and short point at the same array, which matches bSeperateArrays being False.
        afShortIndicator = afLongIndicator
        Return True

    End Function

    Private Function PlotIndicator(
                ByVal oDP As CNSDPBase,
                ByRef afIndicator() As Single,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotBase,
                ByVal bShouldPlot As Boolean) As Boolean

        Dim afArray() As Single = Nothing
        Dim bRetVal As Boolean = False

        ' These checks repeat ValidParameters so the library never sees a period below 2. The last
        ' check also needs the largest period to fit the data: with a slow period of 30 and 25
        ' records, the method returns False before any calculation.
        If(mafParamValue(mnPARAM_S_PERIODS) < 2) Then Return False
        If(mafParamValue(mnPARAM_F_PERIODS) < 2) Then Return False
        If(mafParamValue(mnPARAM_EFF_PERIOD) < 2) Then Return False
        If(oDP.NumRec < 1) Then Return False
        If(Math.Max(Math.Max(mafParamValue(mnPARAM_S_PERIODS), mafParamValue(mnPARAM_F_PERIODS)), mafParamValue(mnPARAM_EFF_PERIOD)) > oDP.NumRec) Then Return False
    
        Select Case CType(mafParamValue(mnPARAM_PRICEFIELD), enuPriceField)
        Case enuPriceField.Open
	        afArray = oDP.ArrOpen()
        Case enuPriceField.High
	        afArray = oDP.ArrHigh()
        Case enuPriceField.Low
	        afArray = oDP.ArrLow()
        Case enuPriceField.Close
	        afArray = oDP.ArrClose()
        Case Else
            Return False
        End Select

        ' Records 0 through NumRec go to the library with the fast, slow and efficiency periods in
        ' that order, rounded to Integer. The result lands in afIndicator, which is ByRef, so the
        ' caller of GetEntryFilterData receives it.
        bRetVal = oIndicators.indMovingAverageAdaptive(0, oDP.NumRec, afArray,
					 CInt(mafParamValue(mnPARAM_F_PERIODS)),
					 CInt(mafParamValue(mnPARAM_S_PERIODS)),
					 CInt(mafParamValue(mnPARAM_EFF_PERIOD)),
					 afIndicator)

        ' When this is called from GetEntryFilterData, bShouldPlot is False and oPlot is Nothing,
        ' so this test keeps the plot object from being touched.
        If(bRetVal = True And bShouldPlot = True) Then
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, 
				  manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If

        Return bRetVal

    End Function

End Class
