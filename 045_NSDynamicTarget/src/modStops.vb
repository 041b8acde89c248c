Imports CallaRo

''' <summary>
''' The contingency level that both exits fall back on. The platform's parts each carried this
''' function in a module of their own (100_NSVotingEngine and 028_NSRS1 modStops, Friend there);
''' this is 100's copy, which this part's stops call.
''' </summary>
Module modStops

  ''' <summary>
  ''' Returns a stop price, or a target price when bLossStop is False, rounded to the tick size:
  ''' fLevel in the unit nUnit away from the entry value.
  ''' </summary>
  Public Function GetContingencyLevel(ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByVal nUnit As enuPriceUnit, _
                             ByVal fLevel As Single, ByVal fEntryValue As Single, ByVal nATRPeriods As Integer, _
                              ByVal bLossStop As Boolean, ByVal oDP As CNSDPBase) As Single
    Dim fLossLevel As Single, fNumLevel As Single

    If nUnit = enuPriceUnit.enuPriceUnitATR Then
      ' Uses the ATR of the record before entry. If the ATR is out of range or not positive, the
      ' distance falls back to 1% of the entry price.
      fNumLevel = oDP.ATREx(nEntryRec - 1, nATRPeriods)
      If fNumLevel > -1.0E+38 And fNumLevel < 1.0E+38 And fNumLevel > 0 Then
        fLossLevel = fLevel * fNumLevel
      Else
        fLossLevel = fEntryValue * 0.01F
      End If
    ElseIf nUnit = enuPriceUnit.enuPriceUnitPercent Then
      fLossLevel = fEntryValue * fLevel / 100
    ElseIf nUnit = enuPriceUnit.enuPriceUnitPip And oDP.SymbolType = enuSymbolType.SYMBOL_TYPE_FX Then
      fLossLevel = fLevel * CSng(oDP.ProfitData.Pip)
    Else
      fLossLevel = fLevel
    End If

    If bLossStop = True Then
      ' A long loss stop goes below entry, a short one above.
      GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong = True, -fLossLevel, fLossLevel)), oDP.TickSize)
    Else
      ' A target goes the other way: above entry for a long, below entry for a short.
      GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong = True, fLossLevel, -fLossLevel)), oDP.TickSize)
    End If
  End Function

End Module
