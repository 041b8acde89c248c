' Charts a theoretical put option price for every bar, built the same way as the call indicator
' except for its colour, names and the False flag given to OptionPrice. The constructor registers
' one line and one days-to-expiration parameter, and ValidParameters refuses a non-positive value.
' Plot draws what GetEntryFilterData returns. That method prices each bar on its own date with the
' close as both price arguments and an expiration the chosen number of days ahead.
Imports System.Drawing

Public Class CTheoreticalPut
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        'call base class to initialize parameters and various settings
        Dim sDescriptionOfIndicator As [String] = "Theoretical Put indicator"
        ' One line and one parameter, so every array here has a single element to match the counts
        ' of 1 passed below.
        Dim sLineDescriptions As [String]() = New [String]() {"Theoretical Put"}
        Dim acLineColors As Color() = New Color() {Color.SandyBrown}
        Dim aeLineStyles As CallaRo.enuLineStyle() = New CallaRo.enuLineStyle(0) {}   'initialized to enuLineStyle.kStyleSolid(0)
        Dim afLineWidths As Short() = New Short() {1}
        Dim asParameterNames As [String]() = New [String]() {"Days to Expiration"}
        Dim aeParameterTypes As CallaRo.enuParamType() = New CallaRo.enuParamType() {CallaRo.enuParamType.kTypeDaysToExpiration}
        Dim afParameterDefaultVals As [Single]() = New [Single]() {10F}
        Dim afParameterIncrementVals As [Single]() = New [Single]() {1.0F}
        Dim afParameterMaxVals As [Single]() = New [Single]() {50F}
        ' The optimizer covers 5 to 50 days by 5, wider steps than the manual increment of 1.
        Dim afOptimizeStart As [Single]() = New [Single]() {5.0F}
        Dim afOptimizeMax As [Single]() = New [Single]() {50.0F}
        Dim afOptimizeIncr As [Single]() = New [Single]() {5.0F}
        Dim abReverseOrderOptimization As [Boolean]() = New [Boolean](0) {}    'initialized to False (0)
        Dim abDontDisplayParameter As Boolean() = New Boolean(0) {} 'initialized to False (0)

        'don't separate entry and filter arrays
        Me.SeparateArrays = False

        'initialize indicator, its description, id, and display settings
        Me.InitializeIndicator(CallaRo.enuIndicatorType.kBasic)
        Me.InitializeDescription("Theoretical Put", "PutTh", sDescriptionOfIndicator)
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

        ' Nothing is plotted when no option data is attached or the data has no records.
        If Not Me.GetEntryFilterData(oDP, oIndicators, afEntry, afFilter, bSeparateArrays) Then
            Return
        End If

        ' afEntry serves as the line and the scale data, and the returned filter array is ignored.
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

        iRec = oDP.NumRec - 1

        If iRec < 0 Then
            Return False
        End If

        ' The upper bound of NumRec - 1 gives exactly one slot per record.
        ReDim afLongIndicator(iRec)

        ' With the default of 10, a bar's put is priced as expiring ten days after that bar;
        ' fractional values are rounded by CInt.
        iDaysToExp = CInt(Me.ParameterValue(0))

        For iRec = 0 To oDP.NumRec - 1
            ' False selects the put, where the call class passes True here.
            afLongIndicator(iRec) = oDP.OptionData.OptionPrice(oDP.Date(iRec), _
                False, oDP.Close(iRec), oDP.Date(iRec).AddDays(iDaysToExp), oDP.Close(iRec))
        Next iRec
        ' Both outputs now refer to the same array, which matches bSeperateArrays set to False.
        afShortIndicator = afLongIndicator

        bSeperateArrays = False
        Return True
    End Function
End Class
