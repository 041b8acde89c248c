Option Strict On

Imports CallaRo

''' <summary>
''' Standard-deviation bands around a VWAP that restarts at each boundary. Parameters: 0 boundary, 1
''' boundary periods, 2 band method, 3 deviation period, 4 deviation factor, 5 band choice. These
''' indices differ from the system and stop classes.
''' </summary>
Public Class CVWAPBandsIndicator
   Inherits CIndicatorBase

   Public Sub New()
      ' 6 parameters in the order the methods below read them (mafParamValue(0) to
      ' mafParamValue(5)) and 7 plot lines in the order they read manLineColor.
      Dim asPlotLabel() As String = {"VWAP", "VWAP -1", "VWAP -2", "VWAP -3", "VWAP +1", "VWAP +2", "VWAP +3"}
      Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red}
      Dim anLineStyle(6) As enuLineStyle
      Dim anLineWidth() As Short = {1, 1, 1, 1, 1, 1, 1}
      Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Deviation Periods", "Deviation Factor", "Bands"}
      Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum}
      Dim afParamDefault() As Single = {1, 1, 1, 20, 1, 0}
      Dim afParamMin() As Single = {1, 1, 1, 2, 0.5F, 0}
      Dim afParamMax() As Single = {4, 10, 3, 100, 3, 4}
      Dim afParamIncrement() As Single = {1, 1, 1, 1, 0.5F, 1}
      Dim abIncludeInOptimization(5) As Boolean
      Dim anNumEnumValues(5) As Integer
      Dim anEnumValue(5)() As Integer
      Dim asFieldEnumLabel(5)() As String
      anNumEnumValues(0) = 4
      anEnumValue(0) = New Integer() {1, 2, 3, 4}
      asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
      anNumEnumValues(2) = 3
      anEnumValue(2) = New Integer() {1, 2, 3}
      asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}
      anNumEnumValues(5) = 5
      anEnumValue(5) = New Integer() {0, 1, 2, 3, 4}
      asFieldEnumLabel(5) = New String() {"0 - All", "1 - VWAP +/-1", "2 - VWAP +/-2", "3 - VWAP +/-3", "4 - VWAP only"}

      InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
      InitializeDescription("VWAP Bands", "VWAPB", "Volume Weighted Average Price with standard deviation bands")
      InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
      InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
      InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
      InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
   End Sub

#Region "Methods"
   '**************************************************************************
   ' Determine the warmup period for the indicator.
   '**************************************************************************
   Public Overloads Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
      ' The warmup is the largest deviation period, the value that indVWAPBands requires to be
      ' positive.
      WarmupPeriod = CInt(afMaxParam(3))
   End Function

   Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
      ValidParameters = MyBase.ValidParameters(sErrorDescription)
   End Function

   Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal oPlot As CSystemPlotExBase, _
                             ByVal oSignals As CVoteLineBase)

      Dim afVWAP() As Single = Nothing
      Dim afStdL2() As Single = Nothing
      Dim afStdL1() As Single = Nothing
      Dim afStdH1() As Single = Nothing
      Dim afStdH2() As Single = Nothing
      Dim afStdH3() As Single = Nothing
      Dim afStdL3() As Single = Nothing
      Dim nBand As Integer = 0
      Dim anBoundary() As Integer = Nothing

      Dim nTimeframe As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)

      ' Computes from record 0 over all records, so every index that PlotBand reads is filled.
      If indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, nTimeframe, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(4), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afStdL3, afStdL2, afStdL1, afVWAP, afStdH1, afStdH2, afStdH3, anBoundary) Then
         CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afVWAP, anBoundary, manLineColor(0), manLineStyle(0), manLineWidth(0))

         nBand = CInt(mafParamValue(5))
         ' Band choice 0 draws all three pairs, 1 to 3 draw one pair, and any other value draws
         ' only the VWAP line.
         If nBand = 0 OrElse nBand = 1 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL1, anBoundary, manLineColor(1), manLineStyle(1), manLineWidth(1))
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH1, anBoundary, manLineColor(4), manLineStyle(4), manLineWidth(4))
         End If
         If nBand = 0 OrElse nBand = 2 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL2, anBoundary, manLineColor(2), manLineStyle(2), manLineWidth(2))
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH2, anBoundary, manLineColor(5), manLineStyle(5), manLineWidth(5))
         End If
         If nBand = 0 OrElse nBand = 3 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL3, anBoundary, manLineColor(3), manLineStyle(3), manLineWidth(3))
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH3, anBoundary, manLineColor(6), manLineStyle(6), manLineWidth(6))
         End If
      End If

   End Sub

   ''' <summary>
   ''' Calculate and return the data used to filter entries. When this data is not available return false.
   ''' </summary>
   ''' <param name="oDP">A reference to the data provider.</param>
   ''' <param name="oIndicators">A reference to the library of indicators available to a system.</param>
   ''' <param name="afLongIndicator">An array of values used to filter entry signals when going long.</param>
   ''' <param name="afShortIndicator">An array of values used to filter entry signals when going short.</param>
   ''' <param name="bSeperateArrays">When true, separate values are returned for long and short entries; otherwise false.</param>
   Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                ByVal oIndicators As CIndicatorLibBase,
                                                ByRef afLongIndicator() As Single,
                                                ByRef afShortIndicator() As Single,
                                                ByRef bSeperateArrays As Boolean) As Boolean
      Dim afVWAP() As Single = Nothing
      Dim afStdL2() As Single = Nothing
      Dim afStdL1() As Single = Nothing
      Dim afStdH1() As Single = Nothing
      Dim afStdH2() As Single = Nothing
      Dim afStdH3() As Single = Nothing
      Dim afStdL3() As Single = Nothing
      Dim anBoundary() As Integer = Nothing
      Dim nBand As Integer = 0

      If CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, CType(mafParamValue(0) + 1,
                                                                                 enuPeriodicity), CInt(mafParamValue(1)), CInt(mafParamValue(2)),
                                                                                 CInt(mafParamValue(3)), mafParamValue(4),
                                                                                 oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(),
                                                                                 afStdL3, afStdL2, afStdL1, afVWAP, afStdH1, afStdH2,
                                                                                 afStdH3, anBoundary) Then

         ' Bands 1 to 3 give the lower band to long entries and the upper band to short entries.
         ' Any other choice gives the VWAP array to both sides as one shared array.
         nBand = CInt(mafParamValue(5))
         If nBand = 1 Then
            afLongIndicator = afStdL1
            afShortIndicator = afStdH1
            bSeperateArrays = True
         ElseIf nBand = 2 Then
            afLongIndicator = afStdL2
            afShortIndicator = afStdH2
            bSeperateArrays = True
         ElseIf nBand = 3 Then
            afLongIndicator = afStdL3
            afShortIndicator = afStdH3
            bSeperateArrays = True
         Else
            afLongIndicator = afVWAP
            afShortIndicator = afVWAP
            bSeperateArrays = False
         End If

         Return True
      End If


      Return False
   End Function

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

#End Region

#Region "Class Variables"

   ''' <summary>
   ''' Builds seven arrays from one VWAP: band k is VWAP plus or minus k times the deviation times
   ''' fDeviationFactor. Example: VWAP 100, deviation 2 and factor 1.5 give H2 = 106 and L3 = 91.
   ''' All outputs span indexes 0 to nStartRec + nNumRec - 1. Each Exit Function returns the default
   ''' False.
   ''' </summary>
   Public Shared Function indVWAPBands(ByVal oDP As CNSDPBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal nStartRec As Integer, _
                                ByVal nNumRec As Integer, _
                                ByVal nBoundary As enuPeriodicity, _
                                ByVal nBoundaryPeriods As Integer, _
                                ByVal nMethod As Integer, _
                                ByVal nPeriods As Integer, _
                                ByVal fDeviationFactor As Single, _
                                ByVal adDate() As Date, _
                                ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal afVolume() As Single, _
                                ByRef afStdL3() As Single, _
                                ByRef afStdL2() As Single, _
                                ByRef afStdL1() As Single, _
                                ByRef afVWAP() As Single, _
                                ByRef afStdH1() As Single, _
                                ByRef afStdH2() As Single, _
                                ByRef afStdH3() As Single, _
                                ByRef anBoundary() As Integer) As Boolean


      Dim afSrcData() As Single
      Dim afStdDev() As Single
      Dim lRec As Integer

      'Test for valid Parameter values
      'nPeriods must be less than the available records to do the calculation.
      If nPeriods > (nStartRec + nNumRec) Or nPeriods <= 0 Then Exit Function
      ' afClose must hold at least nStartRec + nNumRec values.
      If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then Exit Function

      ' indVWAP fills anBoundary, and it is returned unchanged so callers can pass it to PlotBand.
      If Not CVWAPIndicator.indVWAP(oDP, nStartRec, nNumRec, adDate, afHigh, afLow, afClose, _
         afVolume, nBoundary, nBoundaryPeriods, afVWAP, anBoundary) Then Exit Function

      ' Indexed by absolute record so it lines up with afVWAP. Slots before nStartRec stay zero.
      ReDim afSrcData(nStartRec + nNumRec - 1)

      For lRec = nStartRec To nStartRec + nNumRec - 1
         'BandType=Standard Deviation of difference between VWAP and Close
         If nMethod = 2 Then
            afSrcData(lRec) = afVWAP(lRec) - afClose(lRec)
            'BandType=Standard Deviation of Close
         ElseIf nMethod = 3 Then
            afSrcData(lRec) = afClose(lRec)
            'BandType=Default or Standard Deviation of absolute difference 
         Else
            afSrcData(lRec) = System.Math.Abs(CSng(afVWAP(lRec) - afClose(lRec)))
         End If
      Next

      ' Same length as afVWAP, which is nStartRec + nNumRec.
      ReDim afStdDev(afVWAP.Length() - 1)

      If oIndicators.indStdDev(nStartRec, nNumRec, afSrcData, nPeriods, afStdDev) = False Then Exit Function

      'Set all invalid StdDev records to zero when band is invalid.
      For lRec = 0 To afStdDev.Length() - 1
         ' A MinValue deviation left in place, multiplied by up to 3 and by the factor, could
         ' overflow Single to infinity. Once it is zeroed, that record's bands sit on the VWAP.
         If afStdDev(lRec) = System.Single.MinValue Then afStdDev(lRec) = 0
      Next

      'Calculate StdDev Bands
      ReDim afStdL1(afVWAP.Length() - 1)
      ReDim afStdL2(afVWAP.Length() - 1)
      ReDim afStdL3(afVWAP.Length() - 1)
      ReDim afStdH1(afVWAP.Length() - 1)
      ReDim afStdH2(afVWAP.Length() - 1)
      ReDim afStdH3(afVWAP.Length() - 1)

      ' Only the requested range is filled. The band arrays keep zeros before nStartRec.
      For lRec = nStartRec To nStartRec + nNumRec - 1
         afStdL1(lRec) = afVWAP(lRec) - (afStdDev(lRec) * 1 * fDeviationFactor)
         afStdL2(lRec) = afVWAP(lRec) - (afStdDev(lRec) * 2 * fDeviationFactor)
         afStdL3(lRec) = afVWAP(lRec) - (afStdDev(lRec) * 3 * fDeviationFactor)
         'Std Dev Bands - Positive Plot
         afStdH1(lRec) = afVWAP(lRec) + (afStdDev(lRec) * 1 * fDeviationFactor)
         afStdH2(lRec) = afVWAP(lRec) + (afStdDev(lRec) * 2 * fDeviationFactor)
         afStdH3(lRec) = afVWAP(lRec) + (afStdDev(lRec) * 3 * fDeviationFactor)
      Next

      Return True


   End Function

#End Region

End Class

''' <summary>
''' Simple class for calculating VWAP.
''' Modified to handle missing data and exceptions properly and handle for Daily periodicity and backstepping.
''' </summary>
Public Class CVWAPIndicator
   Inherits CIndicatorBase

#Region "Constructors"
   '***************************************************************************
   ' Define how this indicator will be used to create signals for a strategy
   '***************************************************************************
   Public Sub New()
      ' One plot line and two parameters: 0 boundary (enumerated) and 1 boundary periods. Plot and
      ' GetEntryFilterData read them by these indices.
      Dim sLabel As String = "Volume Weighted Average Price"
      Dim asPlotLabel(0) As String
      Dim anLineColor(0) As System.Drawing.Color
      Dim anLineStyle(0) As enuLineStyle
      Dim anLineWidth(0) As Short
      Dim asFieldDisplayLabel(1) As String
      Dim anFieldType(1) As enuParamType
      Dim anNumEnumValues(0) As Integer
      Dim anEnumValue(0)() As Integer
      Dim asFieldEnumLabel(0)() As String
      Dim afParamDefault(1) As Single
      Dim afParamMax(1) As Single
      Dim afParamIncrement(1) As Single
      Dim afOptimizeMin(1) As Single
      Dim afOptimizeMax(1) As Single
      Dim afOptimizeIncrement(1) As Single
      Dim abIncludeInOptimization(1) As Boolean
      Dim abEnableInputParameter(1) As Boolean

      'Initialize the description of the indicator
      InitializeIndicator(enuIndicatorType.CshowProfit)
      InitializeDescription("VWAP", "VWAP", sLabel)


      'Initialize the Plot display settings

      'Initialize the plotlines
      ReDim asPlotLabel(0)
      asPlotLabel(0) = "VWAP"
      ReDim anLineColor(0)
      anLineColor(0) = System.Drawing.Color.Blue
      ReDim anLineStyle(0)
      ReDim anLineWidth(0)
      anLineWidth(0) = 1

      ' The plot count comes from the label array, so there is one line here.
      InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)


      'Initialize the parameter array

      'Entry Parameter Name
      asFieldDisplayLabel(0) = "Boundary"
      asFieldDisplayLabel(1) = "Boundary Periods"

      'Entry Parameter Field Type
      anFieldType(0) = enuParamType.Enumerator
      anFieldType(1) = enuParamType.NumericInput

      'Entry Parameter number of enumerated values
      anNumEnumValues(0) = 4

      'Entry Parameter enumerated values
      anEnumValue(0) = New Integer() {1, 2, 3, 4}

      'Entry Parameter enumerated labels
      asFieldEnumLabel(0) = New String(3) {}
      asFieldEnumLabel(0)(0) = "1 - Daily"
      asFieldEnumLabel(0)(1) = "2 - Weekly"
      asFieldEnumLabel(0)(2) = "3 - Monthly"
      asFieldEnumLabel(0)(3) = "4 - Quarterly"


      'Entry Parameter default value for the parameter range
      afParamDefault(0) = 1
      afParamDefault(1) = 1

      'Entry Parameter maximum value for the parameter range
      afParamMax(0) = 3
      afParamMax(1) = 100

      'Entry Parameter increment value for the parameter range
      afParamIncrement(0) = 1
      afParamIncrement(1) = 1


      'Entry Parameter optimization minimum value for the parameter range
      afOptimizeMin(0) = 1
      afOptimizeMin(1) = 1

      'Entry Parameter optimization maximum value for the parameter range
      afOptimizeMax(0) = 3
      afOptimizeMax(1) = 100

      'Entry Parameter optimization increment value for the parameter range
      afOptimizeIncrement(0) = 1
      afOptimizeIncrement(1) = 1

      'Entry Parameter flag to determine if this parameter should be include in optimization
      abIncludeInOptimization(0) = False
      abIncludeInOptimization(1) = False

      'Entry Parameter flag to determine if this parameter is enabled
      abEnableInputParameter(0) = False
      abEnableInputParameter(1) = False


      InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
      InitializeParameterDisplaySettings(afParamIncrement, afParamMax, abEnableInputParameter, anNumEnumValues, anEnumValue, asFieldEnumLabel)
      InitializeOptimization(afOptimizeIncrement, afOptimizeMax, afOptimizeMin, abIncludeInOptimization)


   End Sub
#End Region

#Region "Methods"
   '**************************************************************************
   ' Determine the warmup period for the indicator.
   '**************************************************************************
   Public Overloads Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
      ' One record, because indVWAP never averages the first record of its range.
      WarmupPeriod = 1
   End Function

   Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
      ValidParameters = MyBase.ValidParameters(sErrorDescription)
   End Function

   Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal oPlot As CSystemPlotExBase, _
                             ByVal oSignals As CVoteLineBase)

      Dim afVWAP() As Single = Nothing
      Dim anBoundary() As Integer = Nothing
      ' Same offset-by-one conversion as the band classes.
      Dim nTimeframe As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)

      If indVWAP(oDP, 0, oDP.NumRec, oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), nTimeframe, CInt(mafParamValue(1)), afVWAP, anBoundary) Then
         PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afVWAP, anBoundary, manLineColor(0), manLineStyle(0), manLineWidth(0))
      End If

   End Sub

   ''' <summary>
   ''' Draws afData as separate segments, one per boundary group in anBoundary, so the line is not
   ''' joined across a reset. anBoundary must hold at least nNumRec entries.
   ''' </summary>
   Public Shared Sub PlotBand(ByVal oPlot As CSystemPlotBase, _
                              ByVal nDataPeriod As enuPeriodicity, _
                              ByVal nBoundaryUsed As enuPeriodicity, _
                              ByVal nNumRec As Integer, _
                              ByVal afData() As Single, _
                              ByVal anBoundary() As Integer, _
                              ByVal nLineColor As Integer, _
                              ByVal nLineStyle As enuLineStyle, _
                              ByVal nLineWidth As Short)

      Dim nStartRec As Integer = -1
      Dim lRec As Integer

      If nNumRec = 0 Then Exit Sub


      'Test to see if the first boundary only covers a single record
      For lRec = 1 To nNumRec - 1
         If anBoundary(lRec) = 0 Then Continue For
         If anBoundary(lRec) = anBoundary(lRec - 1) Then Continue For
         ' The first nonzero change marks the start of the first full group. The next change gives
         ' that group's length.
         If nStartRec < 0 Then
            nStartRec = lRec
            Continue For
         End If
         'The first boundary cover only a single record, which could be a data error
         'Plot the whole range
         If lRec - nStartRec = 1 Then
            oPlot.PlotPriceIndicator(0, nNumRec - 1, afData, nLineColor, nLineStyle, nLineWidth)
            Exit Sub
         End If
         Exit For
      Next

      'Plot each boundary range, except the last
      If nStartRec < 0 Then nStartRec = 1
      ' Segments start at the first full group when one was found, so the leading zero group is
      ' not drawn. After the loop lRec equals nNumRec, so the final segment ends at
      ' nNumRec - 1. With nNumRec = 1 nothing is drawn.
      For lRec = 1 To nNumRec - 1
         If lRec - 1 < nStartRec OrElse anBoundary(lRec) = anBoundary(lRec - 1) Then Continue For
         oPlot.PlotPriceIndicator(nStartRec, lRec - 1, afData, nLineColor, nLineStyle, nLineWidth)
         nStartRec = lRec
      Next

      'Plot the final range
      If lRec - 1 >= nStartRec Then oPlot.PlotPriceIndicator(nStartRec, lRec - 1, afData, nLineColor, nLineStyle, nLineWidth)

   End Sub

   ''' <summary>
   ''' Calculate and return the data used to filter entries. When this data is not available return false.
   ''' </summary>
   ''' <param name="oDP">A reference to the data provider.</param>
   ''' <param name="oIndicators">A reference to the library of indicators available to a system.</param>
   ''' <param name="afLongIndicator">An array of values used to filter entry signals when going long.</param>
   ''' <param name="afShortIndicator">An array of values used to filter entry signals when going short.</param>
   ''' <param name="bSeperateArrays">When true, separate values are returned for long and short entries; otherwise false.</param>
   Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                ByVal oIndicators As CIndicatorLibBase,
                                                ByRef afLongIndicator() As Single,
                                                ByRef afShortIndicator() As Single,
                                                ByRef bSeperateArrays As Boolean) As Boolean
      ' indVWAP re-dimensions afLongIndicator itself. No boundary array is needed here, so Nothing
      ' is passed.
      ReDim afLongIndicator(oDP.NumRec - 1)
      'VWAP
      If CVWAPIndicator.indVWAP(oDP, 0, oDP.NumRec, oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(),
                                   oDP.ArrVolume(), CType(mafParamValue(0) + 1, enuPeriodicity), CInt(mafParamValue(1)),
                                   afLongIndicator, Nothing) Then
         ' Both sides share one array reference, which is why bSeperateArrays is False.
         afShortIndicator = afLongIndicator
         bSeperateArrays = False
         Return True
      Else
         Return False
      End If
   End Function

#End Region

#Region "Class Variables"
   ''' <summary>
   ''' This is the function that generates the VWAP data.
   ''' </summary>
   ''' <param name="oDP">The data provider from which to calculate VWAP.</param>
   ''' <param name="nStartRec">The row number from which to start calculating VWAP. </param>
   ''' <param name="nNumRec">Number of rows over which to calculate the VWAP.</param>
   ''' <param name="adDate">Array of dates from the data</param>
   ''' <param name="afHigh">Array of high data values from data.</param>
   ''' <param name="afLow">Array of low data values from data.</param>
   ''' <param name="afClose">Array of close data values from data.</param>
   ''' <param name="afVolume">Array of volume data values from data.</param>
   ''' <param name="nTimeframe">The periodicity of the boundary.</param>
   ''' <param name="nPeriods">Number of timeframe periods in each boundary.</param>
   ''' <param name="afVWAP">Array returning VWAP data over the defined range of values from datastream passed to it.</param>
   ''' <param name="anBoundary">Superdate grouping used for calculating the VWAP</param>
   ''' <returns>True when at least one VWAP value was calculated.</returns>
   Public Shared Function indVWAP(ByVal oDP As CNSDPBase,
                          ByVal nStartRec As Integer,
                          ByVal nNumRec As Integer,
                          ByVal adDate() As Date,
                          ByVal afHigh() As Single,
                          ByVal afLow() As Single,
                          ByVal afClose() As Single,
                          ByVal afVolume() As Single,
                          ByVal nTimeframe As enuPeriodicity,
                          ByVal nPeriods As Integer,
                          ByRef afVWAP() As Single,
                          ByRef anBoundary() As Integer) As Boolean


      Dim dBoundaryDate As DateTime = DateTime.MinValue
      Dim dPrevBoundaryDate As DateTime = DateTime.MinValue
      Dim nPeriodicBoundary As Integer
      Dim lRec As Integer
      Dim bSuccess As Boolean = False

      If oDP.Period.TimeBased = False Then
         'Invalid period type for VWAP - All series for Market Profile must be time-based
         Return False
      End If

      If nPeriods <= 0 Then
         'Invalid period type for VWAP - Number of periods must be greater than zero.
         Return False
      End If

      'Determine if the Open Close and Volume arrays of values are defined
      If afClose Is Nothing Then Exit Function
      'Determine if the arrays hold enough records
      If afClose.Length < nStartRec + nNumRec Then Exit Function

      Dim fTypicalPrice As Single
      Dim fPriceVolume As Single
      Dim fSumPriceVolume As Single = 0
      Dim fSumVolume As Single = 0

      'Get the TradePeriod
      Dim oTradePeriod As INSTradePeriodPC
      ' When the data's periodicity and compression already match the requested boundary, the
      ' provider's own trade period is reused. oDP must then be a COTDPBase, or CType throws
      ' InvalidCastException.
      If oDP.Periodicity <> nTimeframe OrElse Not (oDP.Compression = nPeriods) Then
         oTradePeriod = oDP.TradePeriod(nTimeframe, CShort(nPeriods))
      Else
         'Use the internal trade-period if the timeframe is the same.
         oTradePeriod = CType(oDP, COTDPBase).TradePeriodPC
      End If

      ' Sized to absolute indexes. Entries before nStartRec stay zero.
      ReDim afVWAP(nStartRec + nNumRec - 1)
      ReDim anBoundary(nStartRec + nNumRec - 1)
      ' The first record is never averaged. It only seeds dPrevBoundaryDate, so its volume counts
      ' toward no VWAP.
      afVWAP(nStartRec) = 0
      anBoundary(nStartRec) = 0
      nPeriodicBoundary = 0

      dPrevBoundaryDate = oTradePeriod.MakeTradeDate(adDate(nStartRec))

      For lRec = nStartRec + 1 To nStartRec + nNumRec - 1

         dBoundaryDate = oTradePeriod.MakeTradeDate(adDate(lRec))

         ' Only a later trade date opens a new group; an equal or earlier date extends the current
         ' one. Records before the first increase keep nPeriodicBoundary 0, so the partial leading
         ' group is written as zero with boundary 0.
         If dBoundaryDate > dPrevBoundaryDate Then
            'A new boundary starts, so restart the running totals
            nPeriodicBoundary += 1
            ' Example: H 12, L 9 and C 10.5 give a typical price of 10.5. With volume 200 the
            ' group starts at 2100 / 200 = 10.5.
            fTypicalPrice = (afHigh(lRec) + afLow(lRec) + afClose(lRec)) / 3
            fPriceVolume = fTypicalPrice * afVolume(lRec)
            fSumPriceVolume = fPriceVolume
            fSumVolume = afVolume(lRec)
            dPrevBoundaryDate = dBoundaryDate
         Else
            'Same boundary, so add to the running totals
            fTypicalPrice = (afHigh(lRec) + afLow(lRec) + afClose(lRec)) / 3
            ' Continuing the example: a next bar with typical price 11 and volume 100 gives (2100
            ' + 1100) / 300, about 10.67.
            fPriceVolume = fTypicalPrice * afVolume(lRec)
            fSumPriceVolume += fPriceVolume
            fSumVolume += afVolume(lRec)
         End If

         Dim fVWAP As Single
         ' Zero total volume writes 0 instead of dividing, which in Single would give NaN or
         ' infinity. Any record with positive volume sets the True result, even one in the leading
         ' group.
         If fSumVolume > 0 Then
            fVWAP = fSumPriceVolume / fSumVolume
            bSuccess = True
         Else
            fVWAP = 0F
         End If

         If nPeriodicBoundary > 0 Then
            afVWAP(lRec) = fVWAP
            anBoundary(lRec) = nPeriodicBoundary
         Else
            afVWAP(lRec) = 0F
         End If
      Next

      Return bSuccess

   End Function
#End Region

End Class
