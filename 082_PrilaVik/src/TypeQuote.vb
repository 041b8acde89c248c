' Holds one price record whose meaning depends on nPriceType: a plain close, OHLC with volume,
' optionable statistics (a rate plus call and put volatility sets), or a full option quote with
' open interest, bid, ask and greeks. The layout overlaps these views in the same memory, so only
' the fields of the current type are meaningful. CheckPrices runs the validation helpers in a
' fixed order against this quote's own values and writes any repairs into a separate copy.
' FromBinary, ToBinary and Size share one per-type field list, and the two CompareTo overloads
' compare either with rounding and volume scaling or exactly.
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Explicit offsets make fields of different price types share bytes. fIR sits on fOpen, tIVCalls
''' at offset 6 covers the bytes of fHigh through fIV, and tIVPuts starts on fDelta, so writing a
''' field in one view changes values in the other.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure TypeQuote
  Implements IComparable

  ' 54 bytes totally

  ' Common Price Functions
  <FieldOffset(0)> Public nPriceType As enuPriceType
  <FieldOffset(2)> Public fOpen As Single
  <FieldOffset(6)> Public fHigh As Single
  <FieldOffset(10)> Public fLow As Single
  <FieldOffset(14)> Public fClose As Single
  <FieldOffset(18)> Public fVolume As Single

  ' Optionable Stats
  <FieldOffset(2)> Public fIR As Single
  <FieldOffset(6)> Public tIVCalls As TypeIVParams
  <FieldOffset(38)> Public tIVPuts As TypeIVParams

  ' Options Quote
  <FieldOffset(22)> Public fOpenInt As Single
  <FieldOffset(26)> Public fBid As Single
  <FieldOffset(30)> Public fAsk As Single
  <FieldOffset(34)> Public fIV As Single
  <FieldOffset(38)> Public fDelta As Single
  <FieldOffset(42)> Public fGamma As Single
  <FieldOffset(46)> Public fTheta As Single
  <FieldOffset(50)> Public fVega As Single

  ''' <summary>
  ''' Copies only the five price and volume fields. Every other field of the target keeps its value.
  ''' </summary>
  Public Sub SetQuote(fOpen As Single, fHigh As Single, fLow As Single, fClose As Single, fVolume As Single)
    Me.fOpen = fOpen
    Me.fHigh = fHigh
    Me.fLow = fLow
    Me.fClose = fClose
    Me.fVolume = fVolume
  End Sub

  ' CheckPrices(TypeQuote, enuPriceMask, blnCorrected)
  Public Function CheckPrices(ByRef tCorrectedQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As enuPriceError
    bCorrected = False
    nPrice = enuPriceMask.enuNone

    ' Repairs start from this quote's OHLCV, so any price that no check touches keeps its original
    ' value in tCorrectedQuote.
    tCorrectedQuote.SetQuote(fOpen, fHigh, fLow, fClose, fVolume)

    ' Each helper reads this quote's original fields, not the repaired copy, and the first check
    ' that fires ends the chain. When the zero test reports a problem but the inner condition is
    ' false, no later check runs and enuNone is returned.
    If CheckForZeroPrices(False, tCorrectedQuote, nPrice, bCorrected) Then
      If (nPrice And enuPriceMask.enuClose) OrElse Not nPrice = enuPriceMask.enuClose Then Return modPrilaVikStorage.enuPriceError.enuZero
    ElseIf CheckForZeroPrices(True, tCorrectedQuote, nPrice, bCorrected) Then
      Return modPrilaVikStorage.enuPriceError.enuNegative
    ElseIf Not CheckForPriceSpikes(tCorrectedQuote, nPrice, bCorrected) Then
      Return modPrilaVikStorage.enuPriceError.enuSpike
    ElseIf Not CheckHighLowPrices(tCorrectedQuote, nPrice, bCorrected) Then
      Return modPrilaVikStorage.enuPriceError.enuHighLow
    End If

    Return modPrilaVikStorage.enuPriceError.enuNone
  End Function

  ' CheckForZeroPrices(Boolean, TypeQuote, enuPriceMask, Boolean)
  Public Function CheckForZeroPrices(bNegative As Boolean, ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean
    ' With bNegative False, each price equal to zero is flagged; with True, each price below zero.
    ' A flagged price is repaired only when the other three agree: O=0 with H=L=C=5 sets
    ' tNewQuote.fOpen to 5, sets the enuOpen bit and returns True. Every bad price adds its own
    ' bit, so several can be reported at once.
    bCorrected = False
    nPrice = enuPriceMask.enuNone

    If (Not bNegative And fOpen = 0) OrElse (bNegative And fOpen < 0) Then
      If fLow = fHigh And fLow = fClose Then
        tNewQuote.fOpen = fClose
        bCorrected = True
      End If
      nPrice = nPrice Or enuPriceMask.enuOpen
    End If

    If (Not bNegative And fHigh = 0) OrElse (bNegative And fHigh < 0) Then
      If fOpen = fLow And fOpen = fClose Then
        tNewQuote.fHigh = fClose
        bCorrected = True
      End If
      nPrice = nPrice Or enuPriceMask.enuHigh
    End If

    If (Not bNegative And fLow = 0) OrElse (bNegative And fLow < 0) Then
      If fOpen = fHigh And fOpen = fClose Then
        tNewQuote.fLow = fClose
        bCorrected = True
      End If
      nPrice = nPrice Or enuPriceMask.enuLow
    End If

    If (Not bNegative And fClose = 0) OrElse (bNegative And fClose < 0) Then
      If fOpen = fLow And fOpen = fHigh Then
        ' A bad close is filled from the open, because the close itself is the value being
        ' replaced.
        tNewQuote.fClose = fOpen
        bCorrected = True
      End If
      nPrice = nPrice Or enuPriceMask.enuClose
    End If

    ' This block runs in both modes and tests for exact zeros even when bNegative is True. A lone
    ' nonzero open with H=L=C=0, such as O=7, fills all three with 7. With bNegative True those
    ' zeros set no bits, so the function can return False while bCorrected is True.
    If (Not fOpen = 0) And (fHigh = 0 And fLow = 0 And fClose = 0) Then
      tNewQuote.fHigh = fOpen
      tNewQuote.fLow = fOpen
      tNewQuote.fClose = fOpen
      bCorrected = True
    End If

    ' CBool turns any set bit into True, and an empty mask gives False.
    Return CBool(nPrice)
  End Function

  ' CheckForPriceSpikes( TypeQuote, enuPriceMask, Boolean)
  Public Function CheckForPriceSpikes(ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean
    Dim fMaxDiffPct As Single
    Dim fAvgOther As Single

    bCorrected = False

    ' The allowed ratio shrinks as prices grow (see DetermineMaxDiffPct).
    fMaxDiffPct = DetermineMaxDiffPct()

    ' Each price is compared with the mean of the other three, relative to itself. For O=1 and
    ' H=L=C=10 the limit is 1.5 and |(1 − 10) / 1| = 9, so Open is reported. A zero price divides
    ' by zero: with positive other prices the ratio is infinite and the test fires, while four
    ' zeros give NaN, which compares False and passes.
    fAvgOther = (fHigh + fLow + fClose) / 3
    If Math.Abs((fOpen - fAvgOther) / fOpen) > fMaxDiffPct Then
      If fOpen = 0 And (fLow = fHigh And fLow = fClose) Then
        tNewQuote.fOpen = fClose
        bCorrected = True
      End If
      ' Only the first spiking price is reported, and nPrice is replaced rather than combined with
      ' earlier bits.
      nPrice = enuPriceMask.enuOpen
      Return False
    End If

    fAvgOther = (fOpen + fLow + fClose) / 3
    If Math.Abs((fHigh - fAvgOther) / fHigh) > fMaxDiffPct Then
      If fHigh = 0 And (fOpen = fLow And fOpen = fClose) Then
        tNewQuote.fHigh = fClose
        bCorrected = True
      End If
      nPrice = enuPriceMask.enuHigh
      Return False
    End If

    fAvgOther = (fOpen + fHigh + fClose) / 3
    If Math.Abs((fLow - fAvgOther) / fLow) > fMaxDiffPct Then
      If fLow = 0 And (fOpen = fHigh And fOpen = fClose) Then
        tNewQuote.fLow = fClose
        bCorrected = True
      End If
      nPrice = enuPriceMask.enuLow
      Return False
    End If

    fAvgOther = (fOpen + fHigh + fLow) / 3
    If Math.Abs((fClose - fAvgOther) / fClose) > fMaxDiffPct Then
      If fClose = 0 And (fOpen = fLow And fOpen = fHigh) Then
        tNewQuote.fClose = fOpen
        bCorrected = True
      End If
      nPrice = enuPriceMask.enuClose
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' The high is checked first, and a bad high returns before the low is examined, so a quote with
  ''' both wrong needs two calls. O=5, H=4, L=3, C=6 sets tNewQuote.fHigh to 6. On success nPrice is
  ''' left as the caller passed it.
  ''' </summary>
  Public Function CheckHighLowPrices(ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean
    bCorrected = False
    If fHigh < fOpen Or fHigh < fClose Or fHigh < fLow Then
      tNewQuote.fHigh = Math.Max(fOpen, Math.Max(fLow, fClose))
      nPrice = enuPriceMask.enuHigh
      bCorrected = True
      Return False
    ElseIf fLow > fOpen Or fLow > fClose Or fLow > fHigh Then
      tNewQuote.fLow = Math.Min(fOpen, Math.Min(fHigh, fClose))
      nPrice = enuPriceMask.enuLow
      bCorrected = True
      Return False
    End If

    Return True
  End Function

  '  DetermineMaxDiffPct
  Private Function DetermineMaxDiffPct() As Single
    Dim fTemp As Single

    ' The limit comes from the highest of the four prices and is a ratio, so 1.5 allows a 150%
    ' deviation. A highest price of 7 falls in the 5-to-10 band and yields 3, and one of 0.05
    ' yields 50.
    fTemp = Math.Max(fOpen, Math.Max(fHigh, Math.Max(fLow, fClose)))

    If fTemp < 0.001 Then
      Return 200
    ElseIf fTemp < 0.01 Then
      Return 100
    ElseIf fTemp < 0.1 Then
      Return 50
    ElseIf fTemp < 1 Then
      Return 25
    ElseIf fTemp < 5 Then
      Return 10
    ElseIf fTemp < 10 Then
      Return 3
    Else
      Return 1.5
    End If
  End Function

  ' IsEmpty, ToBinary, FromBinary
  Public Function IsEmpty(nPriceType As enuPriceType) As Boolean
    ' Both stats types hand the same price type to the two volatility sets, so V2 also requires
    ' their sums to be zero. Option quotes add open interest, IV, bid and ask to the check, but
    ' not the greeks.
    If nPriceType = enuPriceType.enuOptionableStats OrElse nPriceType = enuPriceType.enuOptionableStatsV2 Then
      Return (fIR = 0 AndAlso Me.tIVCalls.IsEmpty(nPriceType) AndAlso Me.tIVPuts.IsEmpty(nPriceType))
    ElseIf nPriceType = enuPriceType.enuOptionQuote Then
      Return (fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0 And fOpenInt = 0 And fIV = 0 And fBid = 0 And fAsk = 0)
    Else
      Return (fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0)
    End If
  End Function

  Public Sub FromBinary(oBin As BinaryReader, nPriceType As enuPriceType)
    ' The type is stored first, so later comparisons and ToString pick the same field set as the
    ' data just read.
    Me.nPriceType = nPriceType

    Select Case nPriceType
      Case enuPriceType.enuClose
        ' A close-only record stores one value, which is copied into open, high and low. fVolume
        ' is not read and keeps its prior value.
        fClose = oBin.ReadSingle
        fOpen = fClose
        fHigh = fClose
        fLow = fClose
      Case enuPriceType.enuOHLC
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fClose = oBin.ReadSingle
        fVolume = oBin.ReadSingle
      ' Both stats types read the rate and then the call and put sets, and each set decides for
      ' itself whether to read the two extra sums.
      Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
        fIR = oBin.ReadSingle
        Me.tIVCalls.FromBinary(oBin, nPriceType)
        Me.tIVPuts.FromBinary(oBin, nPriceType)
      Case enuPriceType.enuOptionQuote
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fClose = oBin.ReadSingle
        fVolume = oBin.ReadSingle
        fOpenInt = oBin.ReadSingle
        fBid = oBin.ReadSingle
        fAsk = oBin.ReadSingle
        fIV = oBin.ReadSingle
        fDelta = oBin.ReadSingle
        fGamma = oBin.ReadSingle
        fTheta = oBin.ReadSingle
        fVega = oBin.ReadSingle
      Case Else
        Throw New System.ApplicationException("Invalid price type value: " & nPriceType)
    End Select
  End Sub

  Public Sub ToBinary(oBin As BinaryWriter, nPriceType As enuPriceType)
    ' Writing also stamps nPriceType on this structure, so afterwards the instance reports the
    ' type it was written as.
    Me.nPriceType = nPriceType

    Select Case nPriceType
      Case enuPriceType.enuClose
        ' Only the close is written, so open, high, low and volume do not survive a round trip.
        oBin.Write(fClose)
      Case enuPriceType.enuOHLC
        oBin.Write(fOpen)
        oBin.Write(fHigh)
        oBin.Write(fLow)
        oBin.Write(fClose)
        oBin.Write(fVolume)
      Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
        oBin.Write(fIR)
        Me.tIVCalls.ToBinary(oBin, nPriceType)
        Me.tIVPuts.ToBinary(oBin, nPriceType)
      Case enuPriceType.enuOptionQuote
        oBin.Write(fOpen)
        oBin.Write(fHigh)
        oBin.Write(fLow)
        oBin.Write(fClose)
        oBin.Write(fVolume)
        oBin.Write(fOpenInt)
        oBin.Write(fBid)
        oBin.Write(fAsk)
        oBin.Write(fIV)
        oBin.Write(fDelta)
        oBin.Write(fGamma)
        oBin.Write(fTheta)
        oBin.Write(fVega)
      Case Else
        Throw New System.ApplicationException("Invalid price type value: " & nPriceType)
    End Select
  End Sub

  Public Shared Function Size(nPriceType As enuPriceType) As Integer
    Select Case nPriceType
      Case enuPriceType.enuClose
        ' A Single is 4 bytes: close takes 4, OHLC 20, option quote 52, and stats 4 + 2 × 24 = 52,
        ' or 4 + 2 × 32 = 68 for V2. Each size must equal what ToBinary writes.
        Return 1 * Len(CType(0, Single))
      Case enuPriceType.enuOHLC
        Return 5 * Len(CType(0, Single))
      Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
        Return Len(CType(0, Single)) + 2 * TypeIVParams.Size(nPriceType)
      Case enuPriceType.enuOptionQuote
        Return 13 * Len(CType(0, Single))
      Case Else
        Throw New System.ApplicationException("Invalid price type value: " & nPriceType)
    End Select
  End Function

  ' CompareTo functions
  Public Function CompareTo(ByVal tQuote As TypeQuote, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer
    ' The field set follows this instance's nPriceType, not tQuote's. Prices are rounded to
    ' nDecimals before comparing, and the first differing field decides.
    Dim nTest As Integer

    If nPriceType = enuPriceType.enuOptionableStats OrElse nPriceType = enuPriceType.enuOptionableStatsV2 Then
      nTest = Math.Round(fIR, nDecimals).CompareTo(Math.Round(tQuote.fIR, nDecimals))
      If nTest <> 0 Then Return nTest

      nTest = Me.tIVCalls.CompareTo(tQuote.tIVCalls, nPriceType, nDecimals)
      If nTest <> 0 Then Return nTest

      nTest = Me.tIVPuts.CompareTo(tQuote.tIVPuts, nPriceType, nDecimals)
      If nTest <> 0 Then Return nTest
    Else
      nTest = Math.Round(fOpen, nDecimals).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
      If nTest <> 0 Then Return nTest

      nTest = Math.Round(fHigh, nDecimals).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
      If nTest <> 0 Then Return nTest

      nTest = Math.Round(fLow, nDecimals).CompareTo(Math.Round(tQuote.fLow, nDecimals))
      If nTest <> 0 Then Return nTest

      nTest = Math.Round(fClose, nDecimals).CompareTo(Math.Round(tQuote.fClose, nDecimals))
      If nTest <> 0 Then Return nTest

      ' Compare volumes only to the hundred-shares unit.  Thus, if the volumes are equal 
      ' and less than a hundred, never mind.  One feed-provider might not be reporting in 
      ' hundreds, while another might.
      nTest = CLng(Math.Round(fVolume / nShares)).CompareTo(CLng(Math.Round(tQuote.fVolume / nShares)))
      If nTest <> 0 Then Return nTest

      ' The option-quote fields extend the comparison only for enuOptionQuote.
      If nPriceType = enuPriceType.enuOptionQuote Then
        nTest = Math.Round(fOpenInt, nDecimals).CompareTo(Math.Round(tQuote.fOpenInt, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fBid, nDecimals).CompareTo(Math.Round(tQuote.fBid, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fAsk, nDecimals).CompareTo(Math.Round(tQuote.fAsk, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fIV, nDecimals).CompareTo(Math.Round(tQuote.fIV, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fDelta, nDecimals).CompareTo(Math.Round(tQuote.fDelta, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fGamma, nDecimals).CompareTo(Math.Round(tQuote.fGamma, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fTheta, nDecimals).CompareTo(Math.Round(tQuote.fTheta, nDecimals))
        If nTest <> 0 Then Return nTest

        nTest = Math.Round(fVega, nDecimals).CompareTo(Math.Round(tQuote.fVega, nDecimals))
        If nTest <> 0 Then Return nTest
      End If
    End If

    Return 0
  End Function

  ''' <summary>
  ''' Compares exactly, without rounding or volume scaling. CType fails for a boxed value of any
  ''' other type.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim tQuote As TypeQuote
    Dim nTest As Integer

    tQuote = CType(obj, TypeQuote)

    If nPriceType = enuPriceType.enuOptionableStats OrElse nPriceType = enuPriceType.enuOptionableStatsV2 Then
      nTest = fIR.CompareTo(tQuote.fIR)
      If nTest <> 0 Then Return nTest

      nTest = tIVCalls.CompareTo(tQuote.tIVCalls)
      If nTest <> 0 Then Return nTest

      nTest = tIVPuts.CompareTo(tQuote.tIVPuts)
      If nTest <> 0 Then Return nTest
    Else
      nTest = fOpen.CompareTo(tQuote.fOpen)
      If nTest <> 0 Then Return nTest

      nTest = fHigh.CompareTo(tQuote.fHigh)
      If nTest <> 0 Then Return nTest

      nTest = fLow.CompareTo(tQuote.fLow)
      If nTest <> 0 Then Return nTest

      nTest = fClose.CompareTo(tQuote.fClose)
      If nTest <> 0 Then Return nTest

      nTest = fVolume.CompareTo(tQuote.fVolume)
      If nTest <> 0 Then Return nTest

      If nPriceType = enuPriceType.enuOptionQuote Then
        nTest = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nTest <> 0 Then Return nTest

        nTest = fBid.CompareTo(tQuote.fBid)
        If nTest <> 0 Then Return nTest

        nTest = fAsk.CompareTo(tQuote.fAsk)
        If nTest <> 0 Then Return nTest

        nTest = fIV.CompareTo(tQuote.fIV)
        If nTest <> 0 Then Return nTest

        nTest = fDelta.CompareTo(tQuote.fDelta)
        If nTest <> 0 Then Return nTest

        nTest = fGamma.CompareTo(tQuote.fGamma)
        If nTest <> 0 Then Return nTest

        nTest = fTheta.CompareTo(tQuote.fTheta)
        If nTest <> 0 Then Return nTest

        nTest = fVega.CompareTo(tQuote.fVega)
        If nTest <> 0 Then Return nTest
      End If
    End If

    Return 0
  End Function

  ' ToString
  Public Overrides Function ToString() As String
    ' The stats format shows only the two volatility sets, and fIR does not appear. The default
    ' branch covers close and OHLC records.
    Select Case nPriceType
      Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
        Return String.Format("IVC={0},IVP={1}", Me.tIVCalls.ToString, Me.tIVPuts.ToString)
      Case enuPriceType.enuOptionQuote
        Return String.Format("O={0},H={1},L={2},C={3},V={4},OI={5},Bid={6},Ask={7},IV={8},Delta={9},Gamma={10},Theta={11},Vega={12}", _
          Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"), _
          Format(fOpenInt, "G"), Format(fBid, "G"), Format(fAsk, "G"), Format(fIV, "G"), Format(fDelta, "G"), _
          Format(fGamma, "G"), Format(fTheta, "G"), Format(fVega, "G"))
      Case Else
        Return String.Format("O={0},H={1},L={2},C={3},V={4}", Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"))
    End Select
  End Function
End Structure
