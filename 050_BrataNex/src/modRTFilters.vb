' Builds two per-bar series for bars 0 to lEndRec from the data provider's prices: a 12-bar range
' ratio and a gap filter driven by large open-to-previous-close gaps.
Imports CallaRo


Public Module modRTFilters

    ''' <summary>
    ''' Any failed indicator call returns False at once, leaving the ByRef arrays allocated but only
    ''' partly filled.
    ''' </summary>
    Public Function GetRTFilters(ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afHighGapFilter() As Single, ByRef afR2V() As Single) As Boolean

        Dim afCrazyGapFilter(lEndRec) As Single
        afHighGapFilter = New Single(lEndRec) {}

        Dim afHighestHigh12() As Single = New Single(lEndRec) {}
        Dim afLowestLow12() As Single = New Single(lEndRec) {}
        Dim afHighMinusLow() As Single = New Single(lEndRec) {}
        Dim afHighLowMA As Single() = New Single(lEndRec) {}
        afR2V = New Single(lEndRec) {}

        Dim afHigh() As Single = oDP.ArrHigh()
        Dim afLow() As Single = oDP.ArrLow()
        Dim afOpen() As Single = oDP.ArrOpen()
        Dim afClose() As Single = oDP.ArrClose()

        'highest high 12/lowest low 12 spread compared to 12 bar average of high-low

        'calc highest high 12
        If Not oIndicators.indHighestHigh(0, lEndRec + 1, afHigh, 12, afHighestHigh12) Then
            Return False
        End If

        'calc lowest low 12
        If Not oIndicators.indLowestLow(0, lEndRec + 1, afLow, 12, afLowestLow12) Then
            Return False
        End If

        For i As Integer = 0 To lEndRec
            afHighMinusLow(i) = afHigh(i) - afLow(i)
        Next

        If Not oIndicators.indSimpleMovAvg(0, lEndRec + 1, afHighMinusLow, 12, afHighLowMA) Then
            Return False
        End If

        ' Starts at 1 because each gap test reads the previous close, so index 0 of both series
        ' stays 0.
        For i As Integer = 1 To lEndRec

            ' With ATREx(i, 14) at 1.5 the limit is 3, so an open 3.2 away from the previous close
            ' flags 1.
            If System.Math.Abs(afOpen(i) - afClose(i - 1)) > oDP.ATREx(i, 14) * 2 Then
                afCrazyGapFilter(i) = 1
            Else
                afCrazyGapFilter(i) = 0
            End If

            ' A zero average leaves the ratio at 0; highest 110, lowest 100 and average 4 give
            ' 2.5.
            If afHighLowMA(i) <> 0 Then
                afR2V(i) = (afHighestHigh12(i) - afLowestLow12(i)) / afHighLowMA(i)
            End If

        Next

        If Not oIndicators.indHighestHigh(0, lEndRec + 1, afCrazyGapFilter, 12, afHighGapFilter) Then
            Return False
        End If

        Return True

    End Function

End Module
