Imports CallaRo

''' <summary>
''' Signals around the rally high of a demand zone. Close falling through it gives a long, and close
''' rising through it gives a short.
''' </summary>
Public Class CSystemZ3DemandTop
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
       Call MyBase.InitializeDescription("Z3 Demand Top", "Z3-DT", "Signals when the close crosses the rally high of a demand zone")
       Call MyBase.InitializeDisplaySettings(0)
       Call MyBase.InitializeParameters(5, asParamName, anParamType, afParamValue)
    End Sub

    ''' <summary>
    ''' Largest of the five parameters after CInt rounding. For 1.5, 14, 3, 20 and 2 it is 20.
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

      ' Demand writes these arrays by bar index without resizing them, so they must already hold
      ' NumRec elements.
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
      ' Needs more records than the warmup. A range of 0 to 99 with warmup 20 tests bars 20 to 99.
      If (nRecords <= 0) Or (nRecords <= nWarmupPeriod) Then
         Return
      End If

      ' adust loop count by the warmup period
      If (nRecords <= 0) Or (nWarmupPeriod < 1) Then
         ' Keeps i - 1 at or above lStartRec in the loop below.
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

      ' Only the rally high in afIndicatorShort drives signals here. A False result adds no
      ' signal.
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


      ' Tested only while the rally high is unchanged from the previous bar. It is zero before bar
      ' 2 * nATRPeriods + 1 and while no zone is active.
      For i = (lStartRec + nWarmupPeriod) To lEndRec
         ' -----------------------------------------
         ' LONG SIGNAL GENERATION (CONDITION #1 )
         ' -----------------------------------------
         If afIndicatorShort(i) = afIndicatorShort(i - 1) Then
            ' NOTE: the next row defines the signal condition #2!
            ' You have to hard code the price level for which the indicator
            ' signals crossing. In the example below, the price level
            ' is the lowest low of the current bar. If you have a plotted
            ' horiontal line, you need to enter the value of that line. For example,
            ' if you have a "50" line and want a long signal to be generated
            ' when the price crosses above the 50 line, you would enter a "50" below.
            ' just a simple code box to show an entry:
            If afClose(i - 1) > afIndicatorShort(i - 1) _
            AndAlso afClose(i) < afIndicatorShort(i) Then
               ' Strict crossing: a close exactly equal to the rally high gives no long.
               oSignals.AddSignalToPlot(enuSignals.Long, i, _
                                        afLow(i), enuPCDChartZone.Price)
               ' ------------------------------------------
               ' SHORT SIGNAL GENERATION (CONDITION #1 )
               ' ------------------------------------------
            ElseIf afClose(i - 1) < afIndicatorShort(i - 1) _
            AndAlso afClose(i) > afIndicatorShort(i) Then
               ' When the rally high is 0, neither crossing can fire for positive prices.
               oSignals.AddSignalToPlot(enuSignals.Short, i, _
                                        afHigh(i), enuPCDChartZone.Price)
            End If
         End If
      Next i

      Return
   End Sub

   Public Overrides ReadOnly Property AdvisorText As String
      Get
         Return "a Z3-DT"
      End Get
   End Property

End Class
