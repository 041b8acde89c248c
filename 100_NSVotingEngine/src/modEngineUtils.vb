''' <summary>
''' Small helpers the engine's files call and no folder holds, written for this project from their
''' callers: a pair's spread price from its two legs, and a system's measurement named
''' "system.measurement".
''' </summary>
Friend Module modEngineUtils

    ''' <summary>
    ''' The spread of a pair from its legs' prices: each leg is its price times its weight and price
    ''' factor, and the two are combined by the pair's operation (the first leg's value alone when
    ''' the data is no pair or has no operation)
    ''' </summary>
    Friend Function CalculateSpreadValue(ByVal fPrice1 As Single, ByVal fPrice2 As Single, ByVal fWeight1 As Single, ByVal fWeight2 As Single,
                                         ByVal nOperation As enuSpreadOperation, ByVal dPriceFactor1 As Double, ByVal dPriceFactor2 As Double,
                                         ByVal bIsPairTrader As Boolean) As Single
        Dim dLeg1 As Double = fPrice1 * fWeight1 * dPriceFactor1
        Dim dLeg2 As Double = fPrice2 * fWeight2 * dPriceFactor2
        If Not bIsPairTrader Then Return CSng(dLeg1)
        Select Case nOperation
            Case enuSpreadOperation.Addition : Return CSng(dLeg1 + dLeg2)
            Case enuSpreadOperation.SubtractionAB : Return CSng(dLeg1 - dLeg2)
            Case enuSpreadOperation.SubtractionBA : Return CSng(dLeg2 - dLeg1)
            Case enuSpreadOperation.Multiplication : Return CSng(dLeg1 * dLeg2)
            Case enuSpreadOperation.DivisionAB : Return If(dLeg2 = 0, 0, CSng(dLeg1 / dLeg2))
            Case enuSpreadOperation.DivisionBA : Return If(dLeg1 = 0, 0, CSng(dLeg2 / dLeg1))
            Case Else : Return CSng(dLeg1)
        End Select
    End Function

    ''' <summary>
    ''' True when sMeasurement names one of sSystem's measurements ("system.measurement", the case
    ''' ignored): sProgID is then the system's key and sItem the measurement's name
    ''' </summary>
    Friend Function IsMeasurement(ByVal sSystem As String, ByVal sMeasurement As String, ByRef sProgID As String, ByRef sItem As String) As Boolean
        If sSystem Is Nothing OrElse sMeasurement Is Nothing Then Return False
        If Not sMeasurement.StartsWith(sSystem & ".", StringComparison.OrdinalIgnoreCase) OrElse sMeasurement.Length <= sSystem.Length + 1 Then Return False
        sProgID = sSystem
        sItem = sMeasurement.Substring(sSystem.Length + 1)
        Return True
    End Function

End Module
