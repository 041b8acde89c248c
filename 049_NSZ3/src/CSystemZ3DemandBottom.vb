Imports CallaRo

''' <summary>
''' A long is marked when close falls to the demand level, and a short when close rises above the
''' rally high.
''' </summary>
Public Class CSystemZ3DemandBottom
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' The five zone parameters that RunSignals reads: pivot sense (in ATRs), ATR periods, pivot
    ''' tolerance and projection (in bars), excursion (in ATRs).
    ''' </summary>
    Public Sub New()
       Dim asParamName() As String = {"Sensitivity", "ATR Periods", "Pivot Tolerance", "Projection", "Excursion Tolerance"}
       Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
       Dim afParamValue() As Single = {1.5F, 14, 3, 20, 2}

       Call MyBase.InitializeSystem(enuSystemClass.NONE)
       Call MyBase.InitializeDescription("Z3 Demand Bottom", "Z3-DB", "Long when the close falls to the demand level, short when it rises above the rally high")
       Call MyBase.InitializeDisplaySettings(0)
       Call MyBase.InitializeParameters(5, asParamName, anParamType, afParamValue)
    End Sub

    ''' <summary>
    ''' Warmup is the largest of the five parameters after CInt rounding. For 1.5, 14, 3, 20 and 2
    ''' it is 20.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return (System.Math.Max(CInt(afMaxParm(0)), _
                                System.Math.Max(System.Math.Max(CInt(afMaxParm(1)), _
                                                                CInt(afMaxParm(2))), _
                                                System.Math.Max(CInt(afMaxParm(3)), _
                                                                CInt(afMaxParm(4)))) _
                               ) _
               )
   End Function

   Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                      ByVal lEndRec As Integer, _
                                      ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal oSignals As CallaRo.CSignalsBase, _
                                      ByVal oIndicators As CallaRo.CIndicatorLibBase)
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
   End Sub

   Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, _
                                   oSignals As CallaRo.CSignalsBase, _
                                   oIndicators As CallaRo.CIndicatorLibBase, _
                                   oPlot As CallaRo.CSystemPlotBase)
      Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
   End Sub

   Private Sub RunSignals(ByVal lStartRec As Integer, _
                          ByVal lEndRec As Integer, _
                          ByVal oDP As CallaRo.CNSDPBase, _
                          ByVal oSignals As CallaRo.CSignalsBase, _
                          ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                          ByVal oPlot As CallaRo.CSystemPlotBase, _
                          ByVal bPlot As Boolean)

      ' array of indicators long plot, formatted as long indicator plot
      Dim afIndicatorLong() As Single
      ' array of indicators short plot, formatted as short indicator plot
      Dim afIndicatorShort() As Single
      Dim lNumRecords As Integer
      Dim afHigh() As Single
      Dim afLow() As Single
      Dim nTempSignal As Integer
      Dim afClose() As Single
      Dim aHigh As Single()
      Dim alow As Single()
      Dim aPrice As Single()
      Dim nLoopCount As Integer
      Dim i As Integer
      Dim nWarmupPeriod As Integer
      Dim nRecords As Integer

      ' Sized here because Demand writes these arrays by bar index and never resizes them.
      Dim anLongAnchor() As Integer = New Integer(0 To oDP.NumRec - 1) {}
      Dim anShortAnchor() As Integer = New Integer(0 To oDP.NumRec - 1) {}

      ' ------------------------------
      ' Local system parameters
      ' ------------------------------
      Dim fPivotSense As Single = ParameterValue(0)
      Dim nATRPeriods As Integer = CInt(Me.ParameterValue(1))
      Dim nPivotTolerance As Integer = CInt(Me.ParameterValue(2))
      Dim nProjection As Integer = CInt(Me.ParameterValue(3))
      Dim fExcursion As Single = Me.ParameterValue(4)

      nWarmupPeriod = WarmupPeriod(mafParamValue)
      nRecords = lEndRec - lStartRec + 1
      ' There must be more records than the warmup. Records 0 to 99 are 100 records, which passes
      ' a warmup of 20.
      If (nRecords <= 0) Or (nRecords <= nWarmupPeriod) Then
         Return
      End If

      ' adust loop count by the warmup period
      If (nRecords <= 0) Or (nWarmupPeriod < 1) Then
         ' A warmup below 1 would let the loop read index lStartRec - 1, which is -1 when
         ' lStartRec is 0.
         Return
      End If

      If lEndRec < 0 Then
         Return
      End If

      If lStartRec < 0 Then
         Return
      End If

      If lStartRec > lEndRec Then
         Return
      End If

      ' afIndicatorLong receives the demand level and afIndicatorShort the rally high. On False no
      ' signal is added.
      If Not Demand(fPivotSense, _
                          nATRPeriods, _
                          nPivotTolerance, _
                          nProjection, _
                          fExcursion, _
                          oDP, _
                          oIndicators, _
                          afIndicatorLong, _
                          afIndicatorShort, _
                          anLongAnchor, _
                          anShortAnchor) Then
         Exit Sub
      End If

      afClose = oDP.ArrClose()
      afLow = oDP.ArrLow()
      afHigh = oDP.ArrHigh()


      ' A bar is tested only while the demand level equals the previous bar's value. Bars before 2
      ' * nATRPeriods + 1 hold zero.
      For i = (lStartRec + nWarmupPeriod) To lEndRec
         ' -----------------------------------------
         ' LONG SIGNAL GENERATION (CONDITION #1 )
         ' -----------------------------------------
         If afIndicatorLong(i) = afIndicatorLong(i - 1) Then
            ' NOTE: the next row defines the signal condition #2!
            ' You have to hard code the price level for which the indicator
            ' signals crossing. In the example below, the price level
            ' is the lowest low of the current bar. If you have a plotted
            ' horiontal line, you need to enter the value of that line. For example,
            ' if you have a "50" line and want a long signal to be generated
            ' when the price crosses above the 50 line, you would enter a "50" below.
            ' just a simple code box to show an entry:
            If afClose(i - 1) > afIndicatorLong(i - 1) _
            AndAlso afClose(i) <= afIndicatorLong(i) Then
               ' Long marker at the bar low when close moves from above the level to at or below
               ' it.
               oSignals.AddSignalToPlot(enuSignals.Long, i, _
                                        afLow(i), enuPCDChartZone.Price)
            ElseIf afClose(i - 1) < afIndicatorShort(i - 1) _
            AndAlso afClose(i) > afIndicatorShort(i) Then

               ' Short marker at the bar high. With no active zone both levels are 0, so neither
               ' test fires for positive prices.
               oSignals.AddSignalToPlot(enuSignals.Short, i, _
                                        afHigh(i), enuPCDChartZone.Price)
            End If
            ' ------------------------------------------
            ' SHORT SIGNAL GENERATION (CONDITION #1 )
            ' ------------------------------------------
         End If
      Next i

      Return

   End Sub

   Public Overrides ReadOnly Property AdvisorText As String
      Get
         Return "a Z3-DB"
      End Get
   End Property

End Class
