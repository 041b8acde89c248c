' Holds one set of implied-volatility figures (five values A to E, their average and two sums) and
' moves it to and from a binary stream. Every method takes the price type, and only
' enuOptionableStatsV2 brings the two sums into emptiness, reading, writing, size and the rounded
' comparison. FromBinary and ToBinary must keep the same field order, and Size reports the byte
' count ToBinary writes for the same type.
Imports System.IO

Public Structure TypeIVParams
  Implements IComparable

  Public fIVA As Single
  Public fIVB As Single
  Public fIVC As Single
  Public fIVD As Single
  Public fIVE As Single
  Public fIVAvg As Single
  Public fVolSum As Single      ' Fractional (used from version 1.1.23.0)
  Public fOISum As Single      ' Fractional (used from version 1.1.23.0)

  ' IsEmpty, ToBinary, FromBinary
  Public Function IsEmpty(nPriceType As enuPriceType) As Boolean
    ' Under enuOptionableStatsV2 the two sums must also be zero. For other types they are ignored,
    ' so a set whose only nonzero values are the sums still counts as empty there.
    If nPriceType = enuPriceType.enuOptionableStatsV2 Then
      Return (fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso _
      fIVE = 0 AndAlso fIVAvg = 0 AndAlso fVolSum = 0 AndAlso fOISum = 0)
    Else
      Return (fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso _
      fIVE = 0 AndAlso fIVAvg = 0)
    End If
  End Function

  Public Sub FromBinary(oBin As BinaryReader, nPriceType As enuPriceType)
    fIVA = oBin.ReadSingle()
    fIVB = oBin.ReadSingle()
    fIVC = oBin.ReadSingle()
    fIVD = oBin.ReadSingle()
    fIVE = oBin.ReadSingle()
    fIVAvg = oBin.ReadSingle()

    ' The sums are read only for V2. For any other type they keep whatever the structure held
    ' before the call.
    If nPriceType = enuPriceType.enuOptionableStatsV2 Then
      fVolSum = oBin.ReadSingle()
      fOISum = oBin.ReadSingle()
    End If
  End Sub

  Public Sub ToBinary(oBin As BinaryWriter, nPriceType As enuPriceType)
    oBin.Write(fIVA)
    oBin.Write(fIVB)
    oBin.Write(fIVC)
    oBin.Write(fIVD)
    oBin.Write(fIVE)
    oBin.Write(fIVAvg)

    ' This order must mirror FromBinary exactly, or a reader would consume bytes that belong to
    ' the next value in the stream.
    If nPriceType = enuPriceType.enuOptionableStatsV2 Then
      oBin.Write(fVolSum)
      oBin.Write(fOISum)
    End If
  End Sub

  ' Size
  Public Shared Function Size(nPriceType As enuPriceType) As Integer
    If nPriceType = enuPriceType.enuOptionableStatsV2 Then
      ' A Single is 4 bytes, so V2 gives 8 × 4 = 32 and every other type 6 × 4 = 24, matching what
      ' ToBinary writes.
      Return 8 * Len(CType(0, Single))
    Else
      Return 6 * Len(CType(0, Single))
    End If
  End Function

  ' CompareTo functions
  Public Function CompareTo(ByVal tParams As TypeIVParams, nPriceType As enuPriceType, nDecimals As Integer) As Integer
    ' Fields are compared in declaration order, each rounded to nDecimals first, and the first
    ' difference decides. With nDecimals 2, 0.251 and 0.249 both round to 0.25, so the comparison
    ' falls through to the next field.
    Dim nTest As Integer

    nTest = Math.Round(fIVA, nDecimals).CompareTo(Math.Round(tParams.fIVA, nDecimals))
    If nTest <> 0 Then Return nTest

    nTest = Math.Round(fIVB, nDecimals).CompareTo(Math.Round(tParams.fIVB, nDecimals))
    If nTest <> 0 Then Return nTest

    nTest = Math.Round(fIVC, nDecimals).CompareTo(Math.Round(tParams.fIVC, nDecimals))
    If nTest <> 0 Then Return nTest

    nTest = Math.Round(fIVD, nDecimals).CompareTo(Math.Round(tParams.fIVD, nDecimals))
    If nTest <> 0 Then Return nTest

    nTest = Math.Round(fIVE, nDecimals).CompareTo(Math.Round(tParams.fIVE, nDecimals))
    If nTest <> 0 Then Return nTest

    nTest = Math.Round(fIVAvg, nDecimals).CompareTo(Math.Round(tParams.fIVAvg, nDecimals))
    If nTest <> 0 Then Return nTest

    If nPriceType = enuPriceType.enuOptionableStatsV2 Then
      nTest = Math.Round(fVolSum, nDecimals).CompareTo(Math.Round(tParams.fVolSum, nDecimals))
      If nTest <> 0 Then Return nTest

      nTest = Math.Round(fOISum, nDecimals).CompareTo(Math.Round(tParams.fOISum, nDecimals))
      If nTest <> 0 Then Return nTest
    End If

    Return 0
  End Function

  ''' <summary>
  ''' Compares exactly, without rounding. Unlike the overload above, it always includes the two
  ''' sums, whatever the price type.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim tIV As TypeIVParams
    Dim nTest As Integer

    tIV = CType(obj, TypeIVParams)

    nTest = fIVA.CompareTo(tIV.fIVA)
    If nTest <> 0 Then Return nTest

    nTest = fIVB.CompareTo(tIV.fIVB)
    If nTest <> 0 Then Return nTest

    nTest = fIVC.CompareTo(tIV.fIVC)
    If nTest <> 0 Then Return nTest

    nTest = fIVD.CompareTo(tIV.fIVD)
    If nTest <> 0 Then Return nTest

    nTest = fIVE.CompareTo(tIV.fIVE)
    If nTest <> 0 Then Return nTest

    nTest = fIVAvg.CompareTo(tIV.fIVAvg)
    If nTest <> 0 Then Return nTest

    nTest = fVolSum.CompareTo(tIV.fVolSum)
    If nTest <> 0 Then Return nTest

    nTest = fOISum.CompareTo(tIV.fOISum)
    If nTest <> 0 Then Return nTest

    Return 0
  End Function

  ' ToString
  Public Overrides Function ToString() As String
    Return String.Format("IVA={0},IVB={1},IVC={2},IVD={3},IVE={4},IVAvg={5},VolAvg={6},OIAvg={7}", _
      Format(fIVA, "G"), Format(fIVB, "G"), Format(fIVC, "G"), Format(fIVD, "G"), Format(fIVE, "G"), _
      Format(fIVAvg, "G"), Format(fVolSum, "G"), Format(fOISum, "G"))
  End Function
End Structure
