' Charts a theoretical call option price for every bar of the loaded data. The constructor
' registers one plotted line and one days-to-expiration parameter with the base class, and
' ValidParameters refuses a non-positive value. Plot asks GetEntryFilterData for the series and
' draws it. That method prices a call for each bar on the bar's date, passing the bar's close in
' both price positions and an expiration that many days later.
Imports System.Drawing

Public Class CTheoreticalCall
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        'call base class to initialize parameters and various settings
        Dim sDescriptionOfIndicator As [String] = "Theoretical Call indicator"
        ' Each of these arrays holds one entry, matching the count of 1 passed to
        ' InitializeDisplaySettings and InitializeParameters, so adding a line or parameter means
        ' growing them together.
        Dim sLineDescriptions As [String]() = New [String]() {"Theoretical Call"}
        Dim acLineColors As Color() = New Color() {Color.Silver}
        Dim aeLineStyles As CallaRo.enuLineStyle() = New CallaRo.enuLineStyle(0) {}   'initialized to enuLineStyle.kStyleSolid(0)
        Dim afLineWidths As Short() = New Short() {1}
        Dim asParameterNames As [String]() = New [String]() {"Days to Expiration"}
        Dim aeParameterTypes As CallaRo.enuParamType() = New CallaRo.enuParamType() {CallaRo.enuParamType.kTypeDaysToExpiration}
        Dim afParameterDefaultVals As [Single]() = New [Single]() {10F}
        Dim afParameterIncrementVals As [Single]() = New [Single]() {1.0F}
        Dim afParameterMaxVals As [Single]() = New [Single]() {50F}
        ' Optimization runs from 5 to 50 days in steps of 5, while manual entry steps by 1 up to
        ' 50 from a default of 10.
        Dim afOptimizeStart As [Single]() = New [Single]() {5.0F}
        Dim afOptimizeMax As [Single]() = New [Single]() {50.0F}
        Dim afOptimizeIncr As [Single]() = New [Single]() {5.0F}
        Dim abReverseOrderOptimization As [Boolean]() = New [Boolean](0) {}    'initialized to False (0)
        Dim abDontDisplayParameter As Boolean() = New Boolean(0) {} 'initialized to False (0)

        'don't separate entry and filter arrays
        Me.SeparateArrays = False

        'initialize indicator, its description, id, and display settings
        Me.InitializeIndicator(CallaRo.enuIndicatorType.kBasic)
        Me.InitializeDescription("Theoretical Call", "CallTh", sDescriptionOfIndicator)
        Me.InitializeDisplaySettings(1, sLineDescriptions, acLineColors, aeLineStyles, afLineWidths)

        'initialize parameters and their display settings
        Me.InitializeParameters(1, asParameterNames, aeParameterTypes, afParameterDefaultVals)
        Me.InitializeParameterDisplaySettings(afParameterIncrementVals, _
            afParameterMaxVals, abDontDisplayParameter)

        'initialize optimization settings
        Me.InitializeOptimization(afOptimizeStart, afOptimizeMax, afOptimizeIncr, abReverseOrderOptimization)
    End Sub

    Public Overrides Function ValidParameters( ByRef sErrorDescription As String ) As Boolean
        'always return True unless you specify individual parameter restrictions
        If ParameterValue(0) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameter value must be positive."
            Return False
        End If
    End Function

    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, oSignals As CallaRo.CVoteLineBase)
        Dim bSeparateArrays As Boolean
        Dim afEntry() As Single, afFilter() As Single

        ' A False result means there is no option data or no records, so nothing is drawn.
        If Not Me.GetEntryFilterData(oDP, oIndicators, afEntry, afFilter, bSeparateArrays) Then
            Return
        End If

        ' Only the entry array is drawn, and it also sets the scale; afFilter is not used.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afEntry, Me.ArrLineColor(0), Me.ArrLineStyle(0), _
            Me.ArrLineWidth(0), afEntry, afEntry)
        oPlot.PlotFullScaleAuto(afEntry, afEntry)
    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim iRec As Integer
        Dim iDaysToExp As Integer

        If oDP.OptionData Is Nothing Then
            Return False
        End If

        ' iRec first gives the last index to size the array, then becomes the loop counter.
        iRec = oDP.NumRec - 1

        If iRec < 0 Then
            Return False
        End If

        ReDim afLongIndicator(iRec)

        ' CInt rounds a fractional setting, so 10.6 becomes 11 days; with the default of 10, each
        ' bar is priced as expiring ten days after its own date.
        iDaysToExp = CInt(Me.ParameterValue(0))

        For iRec = 0 To oDP.NumRec - 1
            ' True selects the call, where the put class passes False; the same close fills both
            ' price arguments.
            afLongIndicator(iRec) = oDP.OptionData.OptionPrice(oDP.Date(iRec), _
                True, oDP.Close(iRec), oDP.Date(iRec).AddDays(iDaysToExp), oDP.Close(iRec))
        Next iRec
        ' Arrays are reference types, so both outputs share one array, in line with
        ' bSeperateArrays being False.
        afShortIndicator = afLongIndicator

        bSeperateArrays = False
        Return True
    End Function
End Class
