Imports CallaRo

''' <summary>
''' Signals around the supply level: a long when close falls to it, and a short when close reaches
''' it from below.
''' </summary>
Public Class CSystemZ3SupplyTop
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
       Call MyBase.InitializeDescription("Z3 Supply Top", "Z3-ST", "Signals when the close crosses the second line of a supply zone")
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

   Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal oSignals As CallaRo.CSignalsBase, _
                                      ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                      ByVal oPlot As CallaRo.CSystemPlotBase)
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

      ' Supply writes these arrays by bar index without resizing them, so they are sized to NumRec
      ' here.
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
      ' Needs more records than the warmup. Records 0 to 99 with warmup 20 test bars 20 to 99.
      If (nRecords <= 0) Or (nRecords <= nWarmupPeriod) Then
         Return
      End If

      ' adust loop count by the warmup period
      If (nRecords <= 0) Or (nWarmupPeriod < 1) Then
         ' A warmup below 1 would let i - 1 reach -1 when lStartRec is 0.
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

      ' The outputs are swapped. afIndicatorShort receives the supply level, and afIndicatorLong
      ' the base low, which is not used here.
      If Not Supply(fPivotSense, _
                     nATRPeriods, _
                     nPivotTolerance, _
                     nProjection, _
                     fExcursion, _
                     oDP, _
                     oIndicators, _
                     afIndicatorShort, _
                     afIndicatorLong, _
                     anLongAnchor, _
                     anShortAnchor) Then
         Exit Sub
      End If

      afClose = oDP.ArrClose()
      afLow = oDP.ArrLow()
      afHigh = oDP.ArrHigh()


      ' Tested only while the supply level is unchanged from the previous bar. It is zero before 2
      ' * nATRPeriods + 1 and once the zone expires.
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
            AndAlso afClose(i) <= afIndicatorShort(i) Then
               ' Inclusive crossing: a close equal to the level counts.
               oSignals.AddSignalToPlot(enuSignals.Long, i, _
                                        afLow(i), enuPCDChartZone.Price)
               ' ------------------------------------------
               ' SHORT SIGNAL GENERATION (CONDITION #1 )
               ' ------------------------------------------
            ElseIf afClose(i - 1) < afIndicatorShort(i - 1) _
            AndAlso afClose(i) >= afIndicatorShort(i) Then
               ' Also inclusive. A close equal to the level after a close below it gives a short.
               oSignals.AddSignalToPlot(enuSignals.Short, i, _
                                        afHigh(i), enuPCDChartZone.Price)
            End If
         End If
      Next i

      Return
   End Sub

   Public Overrides ReadOnly Property AdvisorText As String
      Get
         Return "a Z3-ST"
      End Get
   End Property

End Class
