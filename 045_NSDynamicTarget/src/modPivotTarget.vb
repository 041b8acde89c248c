Imports CallaRo

''' <summary>
''' The pivot target that both exits are built on. The routine they call is in no folder of the
''' project (nor are the CPivotTarget and CPivotDirection indicators that 085 names with the same
''' parameters: Sensitivity, ATR Periods, Cycles, All Cycles, Target); it is written here for this
''' project from its callers.
''' Pivots: a swing ends at its extreme once price turns against it by Sensitivity times the ATR
''' (over ATR Periods bars) of the bar. The target of a bar is projected from the last confirmed
''' low pivot upward (bLower False) or from the last confirmed high pivot downward (bLower True)
''' by fTargetPercent percent of the mean height of the last nCycles swings (of all swings when
''' bAllCycles is set). Bars before the first completed swing get 0.
''' </summary>
Module modPivotTarget

  ''' <summary>
  ''' Fills afTarget with the target of each bar and anDirection with the direction of the swing
  ''' in progress (1 up from a low pivot, -1 down from a high pivot, 0 before the first pivot).
  ''' Returns False when the bars or the parameters allow no pivots.
  ''' </summary>
  Public Function CalculatePivotTarget(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCycles As Integer, _
                                       ByVal bAllCycles As Boolean, ByVal fTargetPercent As Single, ByVal oDP As CNSDPBase, _
                                       ByVal bLower As Boolean, ByRef afTarget() As Single, ByRef anDirection() As Integer) As Boolean
    Dim nNumRec As Integer = oDP.NumRec
    If nNumRec < 2 Or fSensitivity <= 0 Or nATRPeriods <= 0 Then Return False

    Dim afSwings As New List(Of Single)
    Dim nDirection As Integer = 0
    Dim fHigh As Single = oDP.High(0), fLow As Single = oDP.Low(0)
    Dim fLastHigh As Single = 0, fLastLow As Single = 0
    Dim bHighPivot As Boolean = False, bLowPivot As Boolean = False

    ReDim afTarget(nNumRec - 1)
    ReDim anDirection(nNumRec - 1)

    For n As Integer = 1 To nNumRec - 1
      Dim fReversal As Single = fSensitivity * oDP.ATREx(n, nATRPeriods)
      Dim bNewLow As Boolean = False, bNewHigh As Boolean = False

      Select Case nDirection
        Case 0
          ' Before the first pivot both extremes run; the first turn decides the direction.
          If oDP.High(n) >= fLow + fReversal Then
            bNewLow = True
          ElseIf oDP.Low(n) <= fHigh - fReversal Then
            bNewHigh = True
          Else
            fHigh = Math.Max(fHigh, oDP.High(n))
            fLow = Math.Min(fLow, oDP.Low(n))
          End If
        Case 1
          If oDP.High(n) > fHigh Then
            fHigh = oDP.High(n)
          ElseIf oDP.Low(n) <= fHigh - fReversal Then
            bNewHigh = True
          End If
        Case -1
          If oDP.Low(n) < fLow Then
            fLow = oDP.Low(n)
          ElseIf oDP.High(n) >= fLow + fReversal Then
            bNewLow = True
          End If
      End Select

      If bNewHigh Then
        ' The rising swing ends at its high; the falling one starts from this bar's low.
        If bLowPivot Then afSwings.Add(fHigh - fLastLow)
        fLastHigh = fHigh
        bHighPivot = True
        nDirection = -1
        fLow = oDP.Low(n)
      ElseIf bNewLow Then
        If bHighPivot Then afSwings.Add(fLastHigh - fLow)
        fLastLow = fLow
        bLowPivot = True
        nDirection = 1
        fHigh = oDP.High(n)
      End If

      anDirection(n) = nDirection
      If afSwings.Count > 0 Then
        Dim nUsed As Integer = afSwings.Count
        If Not bAllCycles Then nUsed = Math.Min(Math.Max(nCycles, 1), afSwings.Count)
        Dim fSwing As Single = afSwings.Skip(afSwings.Count - nUsed).Average()
        If bLower Then
          afTarget(n) = fLastHigh - fSwing * fTargetPercent / 100
        Else
          afTarget(n) = fLastLow + fSwing * fTargetPercent / 100
        End If
      End If
    Next

    Return True
  End Function

End Module
