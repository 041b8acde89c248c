' Computes an upper and a lower moving average envelope band from two chosen price arrays and
' either draws them or returns them as entry-filter data. The constructor registers six parameters
' whose positions match the index constants below. Plot and GetEntryFilterData both go through
' PlotIndicator: Plot passes Nothing for the band arrays and asks it to draw, while
' GetEntryFilterData passes the caller's arrays and no plot object.
Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Moving average envelope with separate price fields for the two bands, a period, percentages
''' above and below, and a record offset.
''' </summary>
Public NotInheritable Class CMovingAverageEnvelope
    Inherits CIndicatorBase

    ''' <summary>
    ''' These indices address mafParamValue and must stay in the same order as the name, type,
    ''' default and range arrays built in the constructor.
    ''' </summary>
    Private Const mnPARAM_PRICEH As Integer = 0
    Private Const mnPARAM_PRICEL As Integer = 1
    Private Const mnPARAM_MA_PERIODS As Integer = 2
    Private Const mnPARAM_PCT_ABOVE As Integer = 3
    Private Const mnPARAM_PCT_BELOW As Integer = 4
    Private Const mnPARAM_OFFSET As Integer = 5

    ' The standard envelope: 2.5 percent above the 20-period average of the highs and below that
    ' of the lows
    Public Sub New()
        MyBase.New()

        Dim asParamName() As String = {"High Field", "Low Field", "Periods", "Percent Above", "Percent Below", "Offset"}
        Dim anParamType() As enuParamType = {enuParamType.List, enuParamType.List, enuParamType.Period, enuParamType.Percentage, enuParamType.Percentage, enuParamType.Integer}
        ' Only the two field parameters are lists; the other entries are Nothing so every array
        ' still has one slot per parameter.
        Dim anListValues()() As Integer = {New Integer() {0, 1, 2, 3}, New Integer() {0, 1, 2, 3}, Nothing, Nothing, Nothing, Nothing}
        Dim asListNames()() As String = {New String() {"Open", "High", "Low", "Close"}, New String() {"Open", "High", "Low", "Close"}, Nothing, Nothing, Nothing, Nothing}

        SeparateArrays = True
        InitializeIndicator(enuIndicatorType.Price)
        InitializeDescription("Moving Average Envelope", "MAENV", "")
        InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Orange, Color.Orange})
        ' The field defaults are the enum values, so they are stored as 1 (High) and 2 (Low).
        InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {enuPriceField.High, enuPriceField.Low, 20, 2.5F, 2.5F, 0})
        ' The second array holds the upper limits, so periods run from 2 to 200, both percentages
        ' from 0 to 25, and the offset from -22 to 22.
        InitializeParameterDisplaySettings(New Single() {0, 0, 2, 0, 0, -22}, New Single() {3, 3, 200, 25, 25, 22}, Nothing, New Integer() {4, 4, 0, 0, 0, 0}, anListValues, asListNames)
    End Sub

    Public Enum enuPriceField
        Open = 0
        High = 1
        Low = 2
        Close = 3
    End Enum

    ''' <summary>
    ''' Checks run in order, and the first failure sets the message and returns False. The two
    ''' percentages are not checked here.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Both field indices accept 0 to 3 inclusive.
        If(mafParamValue(mnPARAM_PRICEH) < 0 OrElse mafParamValue(mnPARAM_PRICEH) > 3) Then
            sErrorDescription = "High Field must be (0=Open, 1=High, 2=Low, 3=Close)"
            Return False
        End if

        If(mafParamValue(mnPARAM_PRICEL) < 0 OrElse mafParamValue(mnPARAM_PRICEL) > 3) Then
            sErrorDescription = "Low Field must be (0=Open, 1=High, 2=Low, 3=Close)"
            Return False
        End if

        ' A fractional value such as 2.4 passes this check and is later rounded to 2 by CInt.
        If(mafParamValue(mnPARAM_MA_PERIODS) < 2) Then
            sErrorDescription = "Periods must be greater than one (1)"
            Return False
        End if
    
        ' The offset is accepted from -22 to 22 inclusive.
        If(mafParamValue(mnPARAM_OFFSET) < -22) Then
            sErrorDescription = "Offset must be greater than negative twenty two (-22)"
            Return False
        End if

        If(mafParamValue(mnPARAM_OFFSET) > 22) Then
            sErrorDescription = "Offset must be less than twenty two (22)"
            Return False
        End if
    
        ' This is reached only when every check above has passed.
        ValidParameters = True

    End Function

    Public Overrides Sub Plot(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotExBase,
                ByVal oSignals As CVoteLineBase)
        ' Both band arrays are passed as Nothing, and drawing is requested.
        PlotIndicator(oDP, Nothing, Nothing, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByRef afLongIndicator() As Single,
                ByRef afShortIndicator() As Single,
                ByRef bSeperateArrays As Boolean) As Boolean

        ' Entry-filter data is only produced for an offset of zero or more. A negative offset
        ' returns False before any computation.
        If(mafParamValue(mnPARAM_OFFSET) < 0) Then
	        Return False
        End If

        ' The two bands come back as two distinct arrays rather than one shared series.
        bSeperateArrays = True

        ' The plot object is Nothing, but the drawing branch is skipped because bShouldPlot is
        ' False.
        Return PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

    End Function

    Private Function PlotIndicator(
                ByVal oDP As CNSDPBase,
                ByRef afLongIndicator() As Single,
                ByRef afShortIndicator() As Single,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotBase,
                ByVal bShouldPlot As Boolean) As Boolean

        Dim afArrayH() As Single
        Dim afArrayL() As Single
  
        Dim bRetVal As Boolean
        ' By default both bands are drawn through the last record.
        Dim nEndRec As Integer = oDP.NumRec - 1

        ' This repeats the period check so that invalid parameters return False before the library
        ' is called.
        If(mafParamValue(mnPARAM_MA_PERIODS) < 2) Then Return False
        ' With no records there is nothing to compute, and nEndRec would be -1.
        If(oDP.NumRec < 1) Then Return False
    
        ' Any stored value outside 0 to 3, such as 4, falls to Case Else, and the method returns
        ' False.
        Select Case CType(mafParamValue(mnPARAM_PRICEH), enuPriceField)
        Case enuPriceField.Open
            afArrayH = oDP.ArrOpen()
        Case enuPriceField.High
            afArrayH = oDP.ArrHigh()
        Case enuPriceField.Low
            afArrayH = oDP.ArrLow()
        Case enuPriceField.Close
            afArrayH = oDP.ArrClose()
        Case Else
            Return False
        End Select
    
        Select Case CType(mafParamValue(mnPARAM_PRICEL), enuPriceField)
        Case enuPriceField.Open
            afArrayL = oDP.ArrOpen()
        Case enuPriceField.High
            afArrayL = oDP.ArrHigh()
        Case enuPriceField.Low
            afArrayL = oDP.ArrLow()
        Case enuPriceField.Close
            afArrayL = oDP.ArrClose()
        Case Else
            Return False
        End Select

        ' The range starts at record 0 and covers all NumRec records. CInt rounds to even, so a
        ' period of 20.5 becomes 20.
        bRetVal = oIndicators.indMovingAverageEnvelope(0, oDP.NumRec, afArrayH, afArrayL,
					 CInt(mafParamValue(mnPARAM_MA_PERIODS)),
					 CInt(mafParamValue(mnPARAM_OFFSET)),
					 mafParamValue(mnPARAM_PCT_ABOVE),
					 mafParamValue(mnPARAM_PCT_BELOW),
					 afLongIndicator, afShortIndicator)

        ' Drawing happens only when the computation succeeded and the caller requested a plot.
        If(bRetVal = True And bShouldPlot = True) Then

            ' A negative offset trims that many records from the plotted end. With 100 records and
            ' an offset of -5, records 0 to 94 are drawn.
            If(Me.ParameterValue(mnPARAM_OFFSET) < 0) Then
                nEndRec = nEndRec + CInt(Me.ParameterValue(mnPARAM_OFFSET))
            End if

            ' Line slot 0 is the Upper band and slot 1 the Lower band, matching the order of the
            ' display names set in the constructor.
            oPlot.PlotPriceIndicator(0, nEndRec, afLongIndicator,
				  manLineColor(0), manLineStyle(0), manLineWidth(0))

            oPlot.PlotPriceIndicator(0, nEndRec, afShortIndicator,
				  manLineColor(1), manLineStyle(1), manLineWidth(1))

        End If

        ' The library's result is returned whether or not anything was drawn.
        Return bRetVal

    End Function

End Class
