''' <summary>
''' Bear Power: a single line computed from each bar's low and close over a moving-average period.
''' It is drawn on a chart and also supplied as an entry-filter series.
''' </summary>
Public NotInheritable Class CBearPower
    Inherits CallaRo.CIndicatorBase
    ''' <summary>
    ''' The default period is 14. Optimization sweeps 6 to 22 in steps of 4, a range that includes
    ''' the default.
    ''' </summary>
    Sub New()
        MyBase.New()

        InitializeIndicator(CallaRo.enuIndicatorType.MOMENTUM)

        '   Description
        '       - Basic Information: (Name, Brief Name, Date Written)
        '       - Detailed Explanation
        '       - Hot Keys (Optional)
        Me.InitializeDescription("Bear Power", "BEAR", "")

        '   Display Settings
        '       - Number of Lines
        '       - Indicator and Line Names ()
        '       - Default Colors (Optional)
        Me.InitializeDisplaySettings(1, _
                                     New String() {"Indicator"}, _
                                     New Color() {Color.Green})


        '   Parameters
        '       - Number of parameters
        '       - Parameter Names
        '       - Parameter Value Types
        '       - Parameter Default Values
        Me.InitializeParameters(1, _
                                New String() {"Moving Average Periods"}, _
                                New CallaRo.enuParamType() {CallaRo.enuParamType.INTEGER}, _
                                New Single() {14.0F})



        '   Parameter Settings for Display in Interface 
        '       - Parameter Increments
        '       - Parameter Default Values
        '       - Parameter Visibility
        '       - Parameter Groups
        '       - Parameter Value Labels
        Me.InitializeParameterDisplaySettings(New Single() {1.0F}, _
                                              New Single() {100.0F})


        '   Optimization Settings
        '       - Optimizable Flags
        '       - Optimization Starting Values
        '       - Optimization Ending Values
        '       - Optimization Step Values
        Me.InitializeOptimization(New Single() {6.0F}, _
                                  New Single() {22.0F}, _
                                  New Single() {4.0F}, _
                                  New Boolean() {True})
    End Sub

    ''' <summary>
    ''' Nothing is drawn when indBearPower returns False. oPlot is used with no Nothing check, so
    ''' callers of Plot must supply one.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim cDP As CallaRo.CNSDPBase = oDP
        Dim nOffset As Integer = 0
        Dim nNumRec As Integer = cDP.NumRec
        Dim afBEARPOW() As Single

        '   This first step loads the arrays with the price
        '   daya from the data array.
        If (oIndicators.indBearPower(nOffset, nNumRec, cDP.ArrLow(), cDP.ArrClose,
                                     CInt(mafParamValue(0)), afBEARPOW)) Then

            oPlot.PlotFullIndicator(0, cDP.NumRec - 1, afBEARPOW, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afBEARPOW, afBEARPOW)

            ' The same array is passed for both scale inputs, so the pane's scale comes from this
            ' one line.
            oPlot.PlotFullScaleAuto(afBEARPOW, afBEARPOW)

        End If
        cDP = Nothing
    End Sub

    ' -----------------------------------------------------------------------------------------------------------------
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '   Check to see if the parameters are within the proper range. The errordescription will be displayed below the
        '   indicator settings if the ValidParameters returns false, which helps the user change the parameters
        '   properly.

        If ((mafParamValue(0)) < 1) Then
            ' This test runs on the Single before CInt rounds it. A value of 0.5 is rejected here,
            ' although CInt(0.5) would give 0.
            sErrorDescription = "Periods cannot be less than one (1)."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function GetEntryFilterData(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim cDP As CallaRo.CNSDPBase = oDP
        Dim nOffset As Integer = 0
        Dim nNumRec As Integer = cDP.NumRec
        ' CInt rounds half to even, so a period of 14.5 becomes 14 and 15.5 becomes 16.
        Dim bReturn As Boolean = oIndicators.indBearPower(nOffset, nNumRec, cDP.ArrLow(), cDP.ArrClose,
                                      CInt(mafParamValue(0)), afLongIndicator)
        If bReturn Then
            ' Long and short refer to one array, not two copies, so a change to one is seen in the
            ' other. bSeperateArrays = False tells the caller to treat them as a single series.
            afShortIndicator = afLongIndicator
        End If
        bSeperateArrays = False
        cDP = Nothing

        Return bReturn
    End Function


End Class
