Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CParabolicSAR
    Inherits CIndicatorBase

    ''' <summary>
    ''' These are slots in mafParamValue: 0 is the step and 1 is the maximum. The parameter, display
    ''' and optimization arrays below all use this order.
    ''' </summary>
    Private Const mnSAR_PARAM_STEP As Integer = 0
    Private Const mnSAR_PARAM_MAX As Integer = 1

    Public Sub New()
        InitializeIndicator(enuIndicatorType.CAT_PRICE_OVERLAY)

        InitializeDescription("Parabolic SAR (Stop And Reverse)", _
  						"SAR", "")

        InitializeDisplaySettings(2, _
                                  New String() {"Upward Line", "Downward Line"}, _
                                  New Color() {Color.Green, Color.FromArgb(255, 255, 127, 0)}, _
                                  New enuLineStyle(1) {}, _
                                  Nothing)

        InitializeParameters(2, _
                             New String() {"SAR Step", "SAR Maximum"}, _
                             New enuParamType(1) {}, _
                             New Single() {0.02F, 0.2F})

        InitializeParameterDisplaySettings(New Single() {0.01F, 0.1F},
                                           New Single() {0.03F, 0.2F},
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           Nothing)

        InitializeOptimization(New Single() {0.01F, 0.1F}, _
                               New Single() {0.03F, 0.2F}, _
                               New Single() {0.01F, 0.05F}, _
                               New Boolean() {True, True})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Only the step is checked; the maximum is passed through as set.
        If(mafParamValue(mnSAR_PARAM_STEP) <= 0) Then
            sErrorDescription = "Step must be greater than zero (0)."
            Return False
        End If

        ValidParameters = True

    End Function

    Public Overrides Sub Plot(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotExBase,
                ByVal oSignals As CVoteLineBase)

        ' The method returns without drawing when there are no records, when the step is negative,
        ' or when the record count is below the step value.
        If(oDP.NumRec <= 0 Or oDP.NumRec < mafParamValue(0) Or mafParamValue(0) < 0) Then
            Return
        End If

        ' Nothing is passed for the SAR array, so the computed series lives only inside
        ' PlotStopAndReverse.
        PlotStopAndReverse(0, 
	        oDP.NumRec, 
	        oDP.ArrHigh, 
	        oDP.ArrLow, 
	        oDP.ArrClose, 
	        mafParamValue(mnSAR_PARAM_STEP), 
	        mafParamValue(mnSAR_PARAM_MAX), 
	        Nothing, 
	        oPlot, 
	        oIndicators, 
	        True)

    End Sub

    Public Overrides Function GetEntryFilterData(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByRef afLongIndicator() As Single,
                ByRef afShortIndicator() As Single,
                ByRef bSeperateArrays As Boolean) As Boolean

        Dim bRetVal As Boolean

        bRetVal = oIndicators.indParabolicSAR(	0, 
    								    oDP.NumRec, 
    								    oDP.ArrHigh, 
    								    oDP.ArrLow, 
    								    oDP.ArrClose, 
    								    mafParamValue(mnSAR_PARAM_STEP), 
    								    mafParamValue(mnSAR_PARAM_MAX), 
    								    afLongIndicator)

        If bRetVal Then
            ' Long and short share the one SAR array, which matches bSeperateArrays being False.
            afShortIndicator = afLongIndicator
        End If

        bSeperateArrays = False

        Return bRetVal

    End Function

    Private Function PlotStopAndReverse(
        ByVal nStartRec As Integer, 
        ByVal nNumRec As Integer, 
        ByVal afHigh() As Single, 
        ByVal afLow() As Single, 
        ByVal afArrClose() As Single, 
        ByVal fSARStep As Single, 
        ByVal fSARMax As Single, 
        ByRef afParabolicSAR() As Single, 
        ByVal oPlot As CSystemPlotBase, 
        ByVal oIndicators As CIndicatorLibBase, 
        ByVal bShouldPlot As Boolean) As Boolean

        Dim nRetVal As Boolean

        Dim nIndex As Integer
        Dim bPreCross As Boolean
        Dim nLastCrossIndex As Integer
        Dim Stop_Reverse_Status As Short
        Dim colBullStop As New Collection
        Dim colBearStop As New Collection

        nRetVal = oIndicators.indParabolicSAR(nStartRec, nNumRec, afHigh, afLow, afArrClose, fSARStep, fSARMax, afParabolicSAR)
    
        If(nRetVal = True And bShouldPlot = True) Then

            ' The walk assumes an upward trend at the first record. Each flip closes the current
            ' segment and stores it as an inclusive {start, end} index pair. Because
            ' nLastCrossIndex starts at 0, the first stored segment begins at record 1.
            Stop_Reverse_Status = 1

            For nIndex = nStartRec To nStartRec + nNumRec - 1

                If(Stop_Reverse_Status = 1) Then

                    If(afLow(nIndex) < afParabolicSAR(nIndex)) Then
                        Stop_Reverse_Status = -1

                        ' bPreCross is only ever assigned False, so every flip records a segment.
                        ' A trace over records 0 to 9: a low under the SAR at 4 stores bull {1,
                        ' 4}, and a high over it at 7 stores bear {5, 7}. The flip record itself
                        ' gets the old trend's colour.
                        If(bPreCross = False) Then
                            colBullStop.Add(New Integer(){nLastCrossIndex + 1, nIndex})
                            nLastCrossIndex = nIndex
                        End If

                        bPreCross = False
                    End If

                Else

                    If(afHigh(nIndex) > afParabolicSAR(nIndex)) Then
                        Stop_Reverse_Status = 1

                        If(bPreCross = False) Then
                            colBearStop.Add(New Integer(){nLastCrossIndex + 1, nIndex})
                            nLastCrossIndex = nIndex
                        End If

                        bPreCross = False

                    End If
        
                End If
    
            Next
   
            ' complete last cycle segment of array
            If(nLastCrossIndex + 1 < nStartRec + nNumRec - 1) Then
                If(nStartRec + nNumRec - 1 -(nLastCrossIndex + 1) > 0) Then
                    If(Stop_Reverse_Status = 1) Then
                        Call oPlot.PlotPriceIndicator(nLastCrossIndex + 1,
							  nStartRec + nNumRec - 1,
							  afParabolicSAR,
							  manLineColor(0),
							  manLineStyle(0),
							  manLineWidth(0))
                    Else
                        call oPlot.PlotPriceIndicator(nLastCrossIndex + 1,
							  nStartRec + nNumRec - 1,
							  afParabolicSAR,
							  manLineColor(1),
							  manLineStyle(1),
							  manLineWidth(1))
                    End if
                End if
            End if

            For Each arCrosses As Integer() In colBullStop
                Call oPlot.PlotPriceIndicator(arCrosses(0),
							arCrosses(1),
							afParabolicSAR,
							manLineColor(0),
							manLineStyle(0),
							manLineWidth(0))
            Next

            For Each arCrosses As Integer() In colBearStop
                Call oPlot.PlotPriceIndicator(arCrosses(0),
							arCrosses(1),
							afParabolicSAR,
							manLineColor(1),
							manLineStyle(1),
							manLineWidth(1))
            Next

        End If

        ' The result reflects only the library call; drawing does not change it.
        PlotStopAndReverse = nRetVal

    End Function

End Class
