' Holds one quote as six Singles: open, high, low, close, volume and open interest. The binary
' form is 24 bytes in the order close, open, high, low, volume, open interest, which differs from
' the declared order. FromBinary and ToBinary must keep that order in step, and Size reports the
' 24 bytes. The IComparable overload compares all six fields exactly, while the three-argument
' overload rounds prices and scales volume first, so near-equal quotes can match.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports System.IO
''' <summary>
''' Sequential layout fixes the in-memory field order for interop; it does not affect the stream
''' order used by ToBinary.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
<Guid("B342B8BA-8A5C-440C-A4E5-C5A0EB01347D")>
Public Structure TypeQuoteInfo
    Implements IComparable

    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single

    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Me.fOpen = fOpen
        Me.fHigh = fHigh
        Me.fLow = fLow
        Me.fClose = fClose
        Me.fVolume = fVolume
        Me.fOpenInt = fOpenInt
    End Sub

    Public Function IsNullQuote() As Boolean
        ' Open interest is ignored, so a quote whose only non-zero field is fOpenInt still counts
        ' as null.
        IsNullQuote = (fOpen = 0.0! And fHigh = 0.0! And fLow = 0.0! And fClose = 0.0! And fVolume = 0.0!)
    End Function

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        fClose = oBin.ReadSingle
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fVolume = oBin.ReadSingle
        fOpenInt = oBin.ReadSingle

    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(fClose) 'fClose	Single
        oBin.Write(fOpen) 'fOpen	Single
        oBin.Write(fHigh) 'fHigh	Single
        oBin.Write(fLow) 'fLow	Single
        oBin.Write(fVolume) 'fVolume	Single
        oBin.Write(fOpenInt) 'fOpenInt	Single

    End Sub

    Public Shared Function Size() As Integer
        Dim mnDimension As Integer = 6
        Dim fSingle As Single
        ' Len of a Single is 4, giving 6 × 4 = 24.
        Return mnDimension * Len(fSingle)


    End Function

    Public Function CompareTo(ByVal tQuote As TypeQuoteInfo, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer
        Dim nresult As Integer
        ' Prices are compared after Math.Round to nDecimals, which uses banker's rounding. With
        ' nDecimals 2, 10.123 and 10.1249 both become 10.12 and tie.
        nresult = Math.Round(CDbl(fOpen), nDecimals).CompareTo(Math.Round(CDbl(tQuote.fOpen), nDecimals))
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = Math.Round(CDbl(fHigh), nDecimals).CompareTo(Math.Round(CDbl(tQuote.fHigh), nDecimals))
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = Math.Round(CDbl(fLow), nDecimals).CompareTo(Math.Round(CDbl(tQuote.fLow), nDecimals))
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = Math.Round(CDbl(fClose), nDecimals).CompareTo(Math.Round(CDbl(tQuote.fClose), nDecimals))
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        ' Volume is divided by nShares and rounded by CLng. With nShares 100, 1040 and 1049 both
        ' give 10 and tie, while 1060 gives 11. An nShares of 0 yields an infinite or NaN
        ' quotient, and CLng then throws OverflowException.
        nresult = CLng(fVolume / nShares).CompareTo(CLng(tQuote.fVolume / nShares))

        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        ' Open interest is compared exactly, without scaling.
        nresult = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        Return 0
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        Dim nresult As Integer
        ' obj must be a boxed TypeQuoteInfo, or CType throws InvalidCastException.
        With CType(obj, TypeQuoteInfo)
            nresult = Me.fOpen.CompareTo(.fOpen)
            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If

            nresult = Me.fHigh.CompareTo(.fHigh)
            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If

            nresult = Me.fLow.CompareTo(.fLow)
            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If

            nresult = Me.fClose.CompareTo(.fClose)
            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If
            nresult = Me.fVolume.CompareTo(.fVolume)

            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If
            nresult = Me.fOpenInt.CompareTo(.fOpenInt)
            If nresult <> 0 Then
                CompareTo = nresult
                Exit Function
            End If
        End With

        Return 0
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("O={0},H={1},L={2},C={3},V={4}, OI={5}", Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"), Format(fOpenInt, "G"))

    End Function
End Structure
