' Written for this project from their callers in COptionable (the chain's and the historical
' chain's sort orders) and COptionsDataManager: the option-contract comparers and DateAsInteger.

''' <summary>Contracts by expiration date, then by strike</summary>
Public Class COptionContractDateStrikeComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = CType(x, IOption), oY As IOption = CType(y, IOption)
        Dim nResult As Integer = oX.ExpirationDate.CompareTo(oY.ExpirationDate)
        If nResult = 0 Then nResult = oX.StrikePrice.CompareTo(oY.StrikePrice)
        Return nResult
    End Function

End Class

''' <summary>Contracts by how far their strike lies from the stock's price (at the money first), then by expiration date</summary>
Public Class COptionContractITMComparer
    Implements IComparer

    Private ReadOnly mfStock As Single

    Public Sub New(ByVal fStock As Single)
        mfStock = fStock
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = CType(x, IOption), oY As IOption = CType(y, IOption)
        Dim nResult As Integer = Math.Abs(oX.StrikePrice - mfStock).CompareTo(Math.Abs(oY.StrikePrice - mfStock))
        If nResult = 0 Then nResult = oX.ExpirationDate.CompareTo(oY.ExpirationDate)
        Return nResult
    End Function

End Class

''' <summary>A date kept as one integer (yyyymmdd)</summary>
Public Structure DateAsInteger
    Public Value As Integer
End Structure
