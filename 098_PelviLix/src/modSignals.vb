Option Explicit On

Imports System.Runtime.InteropServices

Imports CallaRo

Public Module modSignals
  Public Const SIG_LONG = &H1                               'hex 1
  Public Const SIG_SHORT = &H2                              'hex 2
  ''' <summary>
  ''' Part of SIG_SIG_MASK (7), so the backward signal searches treat a reset as a found signal.
  ''' </summary>
  Public Const SIG_RESET = &H4                              'hex 4 
  Public Const SIG_NONETRIGGERED = &H8

  'hex 1+2+4
  Public Const SIG_SIG_MASK = &H1 Or &H2 Or &H4

  Public Const SIG_PENDING_LONG = &H1000                    'hex 1000
  Public Const SIG_PENDING_SHORT = &H2000                   'hex 2000
  Public Const SIG_PENDING_EXIT = &H800                     'hex 800

  'hex 1000+2000+800
  Public Const SIG_PENDING_MASK = &H1000 Or &H2000 Or &H800

  ''' <summary>
  ''' Same bit as SIG_NONETRIGGERED.
  ''' </summary>
  Public Const SIG_ENTER = 8

  Public Const SIG_TRADING_LONG = 16384&    'hex 4000
  Public Const SIG_TRADING_SHORT = 32768&   'hex 8000

  'hex C000
  Public Const SIG_TRADING_MASK = &HC000&

  Public Const SIG_XLONG = &H200      'hex 200
  Public Const SIG_XSHORT = &H400    'hex 400
  Public Const SIG_XSIG_MASK = &H600  'hex 200+400

  'hex 1f0
  Public Const SIG_EXIT_MASK = &H1F0                         'hex 1F0

  Public Const SIG_ORDER_MASK = &HF0000           'hex F0000

  Public Const SIG_ORDER_ENTER_MASK = &H30000     'hex 30000
  Public Const SIG_ORDER_ENTER_LONG = &H10000
  Public Const SIG_ORDER_ENTER_SHORT = &H20000

  Public Const SIG_ORDER_EXIT_MASK = &HC0000      'hex C0000
  Public Const SIG_ORDER_EXIT_LONG = &H40000      'hex 40000
  Public Const SIG_ORDER_EXIT_SHORT = &H80000     'hex 80000

  Public Const SIG_ORDER_CANCELED = &H100000      'hex 100000
  'a lot of strategies reverse positions after stop is hit;
  'SIG_ORDER_REVERSING says that the position would not be re-entered if stop would not be hit
  Public Const SIG_ORDER_REVERSING = &H400000     'hexs 400000
  Public Const SIG_ORDER_REENTRY = &H200000       'hex  200000

  ''' <summary>
  ''' Order types form one 4-bit field of values 1 to 7, not independent flags, so compare the
  ''' masked field as SigOrderTypeName does. End-of-data is the field with all bits set.
  ''' </summary>
  Public Const SIG_ORDER_TYPE_MASK = &HF000000    'hex F000000
  Public Const SIG_ORDER_STOPMARKET = &H1000000   'hex 1000000
  Public Const SIG_ORDER_STOPLIMIT = &H2000000    'hex 2000000
  Public Const SIG_ORDER_MARKETONCLOSE = &H3000000
  Public Const SIG_ORDER_MARKETONOPEN = &H4000000
  Public Const SIG_ORDER_MARKETRANGE = &H5000000
  Public Const SIG_ORDER_LIMITRANGE = &H6000000
  Public Const SIG_ORDER_TRADEPLAN = &H7000000
  Public Const SIG_ORDER_ENDOFDATA = SIG_ORDER_TYPE_MASK

  ''' <summary>
  ''' These are values of the exit field under SIG_EXIT_MASK, not single flags.
  ''' </summary>
  Public Const SIG_CLOAKED_LONG = &HA0 '160
  Public Const SIG_CLOAKED_SHORT = &HB0

  Public Const ALL_EXIT_MASK = &HF0C09F0
  Public Const ALL_ENTRY_MASK = &H633E0F

  ''' <summary>
  ''' &amp;H8000 does not fit a positive Short, so these Short forms carrying the TRADING_SHORT bit
  ''' are negative; &amp;H8000S is -32768.
  ''' </summary>
  Public Const SIG_nSHORTENTERTRADINGSHORT As Short = &H800AS
  Public Const SIG_nTRADINGSHORTSHORT As Short = &H8002S
  Public Const SIG_nTRADINGSHORTXSHORT As Short = &H8400S                   ' 2to4 support
  Public Const SIG_nTRADINGSHORT As Short = &H8000S
  ''' <summary>
  ''' As Short these hex literals are negative. ID_ENTER_LONG is -1, counting down to ID_EXIT at -9,
  ''' then ID_NOSIG at -10 and ID_DASH at -11.
  ''' </summary>
  Public Const ID_ENTER_LONG As Short = &HFFFFS
  Public Const ID_ENTER_SHORT As Short = &HFFFES
  Public Const ID_LONG As Short = &HFFFDS
  Public Const ID_SHORT As Short = &HFFFCS
  Public Const ID_XLONG As Short = &HFFFBS
  Public Const ID_XSHORT As Short = &HFFFAS
  Public Const ID_IN_LONG As Short = &HFFF9S
  Public Const ID_IN_SHORT As Short = &HFFF8S
  Public Const ID_EXIT As Short = &HFFF7S
  Public Const ID_DASH As Short = &HFFF5S
  Public Const ID_NOSIG As Short = &HFFF6S

  <Guid("C1F643D3-C23A-41BD-983E-4F9B35E9BDA1")> _
  Public Enum enuSigSign
    ''' <summary>
    ''' enuShort is -1, the same value GetThePendingSignalType returns for short.
    ''' </summary>
    enuNone = 0
    enuLong = 1
    enuShort = -1
    eBuy = enuLong
    eSell = enuShort
    ' Other names of the same signs (100's blocks)
    [Long] = enuLong
    [Short] = enuShort
    SS_LONG = enuLong
    Long_Sig = enuLong
    eLong = enuLong
    enuUp = enuLong
    enuSigSignPos = enuLong
    Bullish = enuLong
    eSigEntry = enuLong
    Short_Sig = enuShort
    eShort = enuShort
    enuDn = enuShort
    enuSigSignNeg = enuShort
    Bearish = enuShort
    SS_NONE = enuNone
    N_A_Sig = enuNone
    Neutral = enuNone
    [Nothing] = enuNone
    eNone = enuNone
    eNA = enuNone
    enuNoSig = enuNone
    enuNeutral = enuNone
    NoSignal = enuNone
    CNoDirection = enuNone
    CBuySignal = enuLong
  End Enum

  Public Function ConvertSignalsToArray(ByVal anSig() As Integer, ByVal anRec() As Integer, _
                               ByVal nNumSig As Integer, ByVal nNumRec As Integer) As Integer()
    Dim nArrSignal() As Integer

    ReDim nArrSignal(nNumRec - 1)

    For i As Integer = 0 To nNumSig - 1
      ' Each anRec value must lie in 0..nNumRec - 1. Records without a signal stay 0, and a later
      ' entry for the same record overwrites an earlier one instead of combining.
      nArrSignal(anRec(i)) = anSig(i)
    Next
    Return nArrSignal
  End Function
  Public Function ConvertSignalsToArray(ByVal anSig() As Integer, ByVal anRec() As Short, _
                                 ByVal nNumSig As Integer, ByVal nNumRec As Integer) As Integer()
    Dim nArrSignal() As Integer

    ReDim nArrSignal(nNumRec - 1)

    For i As Integer = 0 To nNumSig - 1
      nArrSignal(anRec(i)) = anSig(i)
    Next
    Return nArrSignal
  End Function
  Public Function ConvertSignalsToArray(ByVal anSig() As enuSignals, ByVal anRec() As Integer, _
                   ByVal nNumSig As Integer, ByVal nNumRec As Integer) As Integer()
    Dim nArrSignal() As Integer

    ReDim nArrSignal(nNumRec - 1)

    For i As Integer = 0 To nNumSig - 1
      nArrSignal(anRec(i)) = anSig(i)
    Next
    Return nArrSignal
  End Function

  Public Sub ConvertSignalsToArray(ByVal anSigSrc() As enuSignals, ByVal anRecSrc() As Integer, _
                                   ByRef nNumSig As Integer, ByRef anSig() As Integer, ByRef anRec() As Short)
    Dim i As Integer, nCount As Integer, nCurrentRecnum As Integer = -1

    ReDim anSig(nNumSig - 1)
    ReDim anRec(nNumSig - 1)
    For i = 0 To nNumSig - 1
      ' Source records must be in ascending order. An entry whose record is not past the last kept
      ' one is ORed into that kept entry instead of starting a new one. Example: records 5, 5, 7
      ' with signals &H1, &H200, &H2 give anSig {&H201, &H2} and anRec {5, 7}.
      If nCount = 0 OrElse anRecSrc(i) > nCurrentRecnum Then
        anSig(nCount) = anSigSrc(i)
        anRec(nCount) = anRecSrc(i)
        nCurrentRecnum = anRecSrc(i)
        nCount += 1
      Else
        'Need this is some indicators signal XX appeared in prev record and XX|XL appeared in the next record 
        'engine uses of clean the data.
        anSig(nCount - 1) = anSig(nCount - 1) Or anSigSrc(i)
      End If
    Next
    ' nNumSig comes back as the merged count, but anSig and anRec keep the original length, and
    ' the slots from nNumSig on stay zero.
    nNumSig = nCount
  End Sub

  Public Function ConvertArrayToSignals(ByVal anSigSrc() As Integer, ByVal nNumRec As Integer, _
    ByRef anSig() As Integer, ByRef anRec() As Short) As Integer
    Dim i As Integer, nCount As Integer

    ' The arrays are sized for one signal per record, then trimmed to nCount. anRec holds Short
    ' values, so record indexes must not exceed 32767.
    ReDim anSig(nNumRec - 1)
    ReDim anRec(nNumRec - 1)

    For i = 0 To nNumRec - 1
      If anSigSrc(i) <> 0 Then
        anSig(nCount) = anSigSrc(i)
        anRec(nCount) = i
        nCount += 1
      End If
    Next

    If nCount > 0 Then
      ReDim Preserve anSig(nCount - 1)
      ReDim Preserve anRec(nCount - 1)
    Else
      ' With no nonzero record both arrays come back as Nothing, not empty, so check the returned
      ' count before indexing.
      anSig = Nothing
      anRec = Nothing
    End If
    Return nCount
  End Function

  'Returns SigSign for the IDealSignal.
  'Note, you can also use IDealSignal.SigSign instead of this function.
  Public Function SigSign(ByVal nSig As Integer) As modSignals.enuSigSign
    ' A nonzero And result counts as True. Long bits are tested first, so a value carrying both
    ' long and short bits reports long.
    If nSig And (SIG_PENDING_LONG Or SIG_LONG Or SIG_XLONG) Then Return enuSigSign.enuLong
    If nSig And (SIG_PENDING_SHORT Or SIG_SHORT Or SIG_XSHORT) Then Return enuSigSign.enuShort
    Return enuSigSign.enuNone
  End Function

  'Converts XLong into Long and XShort into Short and returns True
  Public Function MakeFullSignal(ByRef nSig As Integer) As Boolean
    ' Only one X bit is converted, XLONG first. Example: &H210 becomes &H11. With no X bit, or
    ' with zero, the result is False and nSig is unchanged.
    If nSig = 0 Then Return False

    If nSig And SIG_XLONG Then
      nSig = (nSig And Not SIG_XLONG) Or SIG_LONG
      Return True
    ElseIf nSig And SIG_XSHORT Then
      nSig = (nSig And Not SIG_XSHORT) Or SIG_SHORT
      Return True
    End If
  End Function

  'Returns SigSign for the IDealSignal.
  'Note, you can also use IDealSignal.PureSigSign instead of this function.
  Public Function PureSigSign(ByVal nSig As Integer) As modSignals.enuSigSign
    ' Unlike SigSign, the reinforcement bits XLONG and XSHORT do not count here.
    If nSig And (SIG_PENDING_LONG Or SIG_LONG) Then Return enuSigSign.enuLong
    If nSig And (SIG_PENDING_SHORT Or SIG_SHORT) Then Return enuSigSign.enuShort
    Return enuSigSign.enuNone
  End Function

  'Returns SigSign for the IDealSignal.
  'Note, you can also use IDealSignal.OrderSign instead of this function.
  Public Function OrderSign(ByVal nSig As Integer) As modSignals.enuSigSign
    If nSig And SIG_ORDER_ENTER_LONG Then Return enuSigSign.enuLong
    If nSig And SIG_ORDER_ENTER_SHORT Then Return enuSigSign.enuShort
    Return enuSigSign.enuNone
  End Function

  'Returns Signed Short signal
  'Note, you can also use IDealSignal.SignalEnum instead of this function
  Public Function SignalEnum(ByVal nSig As Integer) As enuSignals
    ' The order sets the priority: LONG, XLONG, SHORT, XSHORT. A value with both LONG and SHORT
    ' maps to enuLong.
    If nSig And SIG_LONG Then Return enuSignals.enuLong
    If nSig And SIG_XLONG Then Return enuSignals.enuXLong
    If nSig And SIG_SHORT Then Return enuSignals.enuShort
    If nSig And SIG_XSHORT Then Return enuSignals.enuXShort
    Return enuSignals.enuNoSignal
  End Function

  'Returns Signed Short signal
  'Note, you can also use IDealSignal.OrderSignal instead of this function
  Public Function OrderSignal(ByVal nSig As Integer) As enuSignals
    If nSig And SIG_ORDER_ENTER_LONG Then Return enuSignals.enuLong
    If nSig And SIG_ORDER_ENTER_SHORT Then Return enuSignals.enuShort
    Return enuSignals.enuNoSignal
  End Function

  'Returns first signal record to the left from nEndRec no more that nTolerance away.
  'Returns -1 if not found. EXIT-only signal is the signal which does not contain
  'Long, Short, XLong, or XShort bits
  'sigee GetSignal
  Public Function GetSignalRecord(ByVal nEndRec As Integer, ByVal anSig() As Integer, _
   ByVal nTolerance As Integer, ByVal bStopOnExit As Boolean) As Integer
    Dim i As Integer
    ' The scan runs from nEndRec back to nEndRec - nTolerance inclusive, clipped at 0, so it
    ' covers nTolerance + 1 records; nEndRec 10 with tolerance 3 checks 10, 9, 8, 7. nEndRec must
    ' be a valid index of anSig.
    Dim nStartRec As Integer = nEndRec - nTolerance
    If nStartRec < 0 Then nStartRec = 0
    For i = nEndRec To nStartRec Step -1
      ' SIG_SIG_MASK includes SIG_RESET, so a reset is also returned as found. The entry test
      ' comes before the exit test, so a record carrying both is returned rather than ending the
      ' search.
      If anSig(i) And (modSignals.SIG_XSIG_MASK Or modSignals.SIG_SIG_MASK) Then Return i
      If bStopOnExit AndAlso (anSig(i) And SIG_EXIT_MASK) Then Exit For
    Next
    Return -1
  End Function

  'Look for xSignal starting at position nRec and going backward no more than nTolerance records.
  'Return 0 if not found.
  'Search can be stopped if bStopOnExit is set to true and we encounter Exit-only signal
  'Exit-only signal is the signal which does not contain Long, Short, XLong, or XShort bits
  'sigee GetSignalRecord
  Public Function GetSignal(ByVal nRec As Integer, ByVal anSig() As Integer, _
   ByVal nTolerance As Integer, ByVal bStopOnExit As Boolean) As Integer
    Dim i As Integer
    Dim nStartRec As Integer = nRec - nTolerance
    If nStartRec < 0 Then nStartRec = 0
    ' Range and stop rules match GetSignalRecord. A found value always has a tested bit set, so 0
    ' can only mean nothing was found.
    For i = nRec To nStartRec Step -1
      If anSig(i) And (modSignals.SIG_XSIG_MASK Or modSignals.SIG_SIG_MASK) Then Return anSig(i)
      If bStopOnExit AndAlso (anSig(i) And SIG_EXIT_MASK) Then Exit For
    Next
    Return 0
  End Function

  'this is a variation of BinarySearch for Short numbers
  Public Function BinarySearchShort(ByVal anValues() As Integer, ByVal nValue As Integer, _
      ByVal nStart As Integer, ByVal nEnd As Integer, ByVal bDefaultHigh As Boolean) As Integer
    Dim nMid As Integer

    ' anValues must be sorted ascending within nStart..nEnd. Once the range is empty, nStart is
    ' where nValue would be inserted. With bDefaultHigh that index is returned, or -1 when it is
    ' past the end. Otherwise nStart - 1 is returned, which is -1 when every value is larger.
    If nEnd < nStart Then
      If bDefaultHigh Then
        If nStart > anValues.Length - 1 Then
          Return -1
        Else
          Return nStart
        End If
      Else
        Return nStart - 1
      End If
    End If

    ' The sum is divided as a Double and CInt rounds halves to even. Range 0..3 gives mid 2, 0..1
    ' gives mid 0, and 1..2 gives mid 2.
    nMid = CInt((nEnd + nStart) / 2)
    If nValue < anValues(nMid) Then
      Return BinarySearchShort(anValues, nValue, nStart, nMid - 1, bDefaultHigh)
    ElseIf nValue > anValues(nMid) Then
      Return BinarySearchShort(anValues, nValue, nMid + 1, nEnd, bDefaultHigh)
    Else
      Return nMid
    End If
  End Function

  '''<summary>Returns string name for the EXIT portion of the signal
  '''    the rightmost byte of the signal must be 0 (see SIG_EXIT_MASK)
  '''    for more details about signals sigBase.CIndicator.indSignals 
  '''</summary>
  Public Function SigExitName(ByVal lSig As Long) As String
    Dim sExitType As String

    ' Only bits &H1F0 choose the name, but the fallback text shows the whole signal value.
    Select Case lSig And SIG_EXIT_MASK
      Case enuStops.enuStopNone
        sExitType = ""
      Case enuStops.enuStopReversing
        sExitType = TL("Reversing Signal")
      Case enuStops.enuStopDefault
        sExitType = TL("System-Defined")
      Case enuStops.enuStopLoss
        sExitType = TL("Fixed Loss")
      Case enuStops.enuPivotStopLoss
        sExitType = TL("Pivot Fixed Loss")
      Case enuStops.enuInactivity
        sExitType = TL("Inactivity")
      Case enuStops.enuProfitTarget
        sExitType = TL("Fixed Profit")
      Case enuStops.enuPivotProfitTarget
        sExitType = TL("Pivot Profit")
      Case enuStops.enuTrailingStop
        sExitType = TL("Trailing Profit")
      Case enuStops.enuBreakEven
        sExitType = TL("Breakeven")
      Case enuStops.enuPivotTrailing
        sExitType = TL("Trailing Pivot")
      Case enuStops.enuNextPP
        sExitType = TL("Next Pivot Point")
      Case enuStops.enuMACrossover
        sExitType = TL("MA Crossover")
      Case enuStops.en2MACrossover
        sExitType = TL("2MA Crossover")
      Case enuStops.enuUserDefined
        sExitType = TL("User Defined")
      Case enuStops.enuRuleOfEights
        sExitType = TL("Rule of Eights")
      Case enuStops.enuNBars
        sExitType = TL("N-Bars")
      Case enuStops.enuTime
        sExitType = TL("Time Boundary")
      Case enuStops.enuPosStopLoss
        sExitType = TL("Position Fixed Loss")
      Case enuStops.enuPosProfitTarget
        sExitType = TL("Position Fixed Profit")
      Case enuStops.enuPosTrailingStop
        sExitType = TL("Position Fixed Trailing")
      Case enuStops.enuExpiration
        sExitType = TL("Option Expiration")
      Case enuStops.enuPositionStrike
        sExitType = TL("Position Strike")
      Case enuStops.enuBlockGenerated
        sExitType = TL("Orders Block Generated")
      Case enuStops.enuTradeplanGenerated
        sExitType = TL("Tradeplan Generated")
      Case enuStops.enuStopInTrade
        sExitType = TL("In Trade")
      Case Else
        sExitType = TL("EXIT-" & lSig)
    End Select

    Return sExitType
  End Function

  '''<summary>Returns string name for the order types of the signal
  '''    the rightmost byte of the signal must be 0 (see SIG_ORDER_MASK)
  '''    for more details about signals sigBase.CIndicator.indSignals 
  '''</summary>
  Public Function SigOrderName(ByVal lSig As Long) As String
    ' Only single values of the order field are named. A field with more than one bit set, such as
    ' &H50000, falls to Unknown.
    Select Case lSig And SIG_ORDER_MASK
      Case 0
        Return "N/A"
      Case SIG_ORDER_ENTER_LONG
        Return TL("Enter Long")
      Case SIG_ORDER_ENTER_SHORT
        Return TL("Enter Short")

      Case SIG_ORDER_EXIT_LONG
        Return TL("Exit Long")
      Case SIG_ORDER_EXIT_SHORT
        Return TL("Exit Short")
      Case SIG_ORDER_CANCELED
        Return TL("Cancelled")
      Case Else
        Return TL("Unknown:" & lSig)
    End Select

  End Function

  '''<summary>Returns string name for the order types of the signal.
  ''' See SIG_ORDER_TYPE_MASK
  '''    the rightmost byte of the signal must be 0 (see SIG_ORDER_MASK)
  '''    for more details about signals sigBase.CIndicator.indSignals 
  '''</summary>
  Public Function SigOrderTypeName(ByVal lSig As Long) As String
    Select Case lSig And SIG_ORDER_TYPE_MASK
      Case 0
        Return "N/A"
      Case SIG_ORDER_STOPMARKET
        Return TL("Stop Market")
      Case SIG_ORDER_STOPLIMIT
        Return TL("Stop Limit")
      Case SIG_ORDER_MARKETONCLOSE
        Return TL("Market Close")
      Case SIG_ORDER_MARKETONOPEN
        Return TL("Market Open")
      Case SIG_ORDER_MARKETRANGE
        Return TL("Market Range")
      Case SIG_ORDER_LIMITRANGE
        Return TL("Limit Range")
      Case SIG_ORDER_TRADEPLAN
        Return TL("Trade Plan")
      Case SIG_ORDER_ENDOFDATA
        Return TL("End-of-data")
      Case Else
        Return TL("Unknown:" & lSig)
    End Select

  End Function
  Public Sub TraceParams(ByVal sSystem As String, ByVal nNumParams As Integer, _
        ByVal asNames() As String, ByVal afValues() As Single)
    Dim nPar As Integer
    For nPar = 0 To nNumParams - 1
    Next
  End Sub

  'Trace Signals
  'assembly-based Trace function for objects IDealSignals and CSignalEx
  Public Sub TraceSignals(ByVal sSymbol As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, ByVal adDate() As Date, ByVal oSignals As CSignalsExBase)
    Dim anSig() As enuSignals, anRecNumbers() As Integer
    Dim nSig As Integer

    anSig = oSignals.ArrSignals
    anRecNumbers = oSignals.ArrRecordNumbers

    For nSig = 0 To oSignals.NumberOfSignals - 1
    Next
  End Sub

  ''' <summary> Outputs all signals genrated by CVoteLine and its children</summary>
  ''' <param name="oSignals">IDealSignals produced by system</param>
  ''' <param name="nPeriodicity">Periodicity to be used for filtering</param>
  ''' <param name="nCompression">Compression to be used for filtering</param>
  ''' <param name="dBTEndDate">Periodicity's endDate to be used when we display the statistics for the track</param>
  ''' <param name="nStartRec">First record to be used to trace signals</param>
  ''' <param name="nNumRec">Number of records to be used to trace signals</param>
  ''' <param name="adDate">Dates array for all records</param>
  Public Sub TraceSignals(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, _
  ByVal bVote As Boolean, ByVal bTracks As Boolean, ByVal bPassedOnly As Boolean, _
  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
  ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal adDate() As Date)

    Dim anVoteRec() As Integer = Nothing
    Dim anVoteSig() As Integer = Nothing

    Dim sName As String = Nothing

    Dim anParSig() As Short = Nothing
    Dim anParRecs() As Short = Nothing

    ' Nothing is traced unless votes or tracks are requested.
    If Not bVote And Not bTracks Then Return

    Dim nNumSig As Integer, nSig As Integer


    Dim bEnterPassed As Boolean, bExitPassed As Boolean
    Dim tStatsVote As TSTATS, tStatsTrack As TypeSysStats

    If bVote Then


      'cast to CVoteLineBase to ensure that thre is no overload problem
      DirectCast(oSignals, CVoteLineBase).VotedStatistics(nPeriodicity, nCompression, tStatsVote)

      ' DirectCast throws InvalidCastException when oSignals is not a CVoteLineBase.
      nNumSig = DirectCast(oSignals, CVoteLineBase).VotedSignals(nPeriodicity, nCompression, anVoteSig, anVoteRec, _
        Nothing, anParSig, anParRecs)

      For nSig = 0 To nNumSig - 1
      Next

    End If

    Dim nTrack As Integer
    If bTracks Then
      For nTrack = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
        nNumSig = oSignals.TrackSignals(nPeriodicity, nCompression, nTrack, sName, bEnterPassed, bExitPassed, _
                            enuPeriodicity.enuNone, 0, anVoteSig, anVoteRec, _
                            Nothing, Nothing)

        ' With bPassedOnly, a track where neither entry nor exit passed is skipped before its
        ' statistics are requested.
        If bPassedOnly Then
          If Not (bEnterPassed Or bExitPassed) Then Continue For
        End If

        oSignals.TrackStatistics(nPeriodicity, nCompression, nTrack, dBTEndDate, tStatsTrack)

        For nSig = 0 To nNumSig - 1
        Next

      Next
    End If
  End Sub

  'Returns string representing binary mask of the signals; bit by bit
  Public Function SigMaskToString(ByVal nSig As Integer) As String
    Dim sSig As String = ""

    If nSig And SIG_LONG Then sSig &= "LONG,"
    If nSig And SIG_SHORT Then sSig &= "SHORT,"
    If nSig And SIG_XLONG Then sSig &= "XLONG,"
    If nSig And SIG_XSHORT Then sSig &= "XSHORT,"

    If nSig And SIG_EXIT_MASK Then sSig &= "EXIT: " & SigExitName(nSig) & ","
    ' Both names are added when either field is nonzero, so one of them may read "N/A".
    If nSig And (SIG_ORDER_MASK Or SIG_ORDER_TYPE_MASK) Then sSig &= "ORDER: " & SigOrderName(nSig) & ";" & SigOrderTypeName(nSig) & ","

    ' Every name ends with a comma, the last one included. Pending and trading bits are not
    ' listed, so a value with only those gives "N/A".
    If sSig.Length = 0 Then sSig = "N/A"

    Return sSig
  End Function
  'Returns string headed representation of the signal. bIncludeExitName = True
  Public Function SigName(ByVal lSig As Integer, ByVal bIncludeExitName As Boolean) As String
    Dim sSig As String = ""
    Dim sExitName As String = ""

    If (lSig And SIG_LONG) = SIG_LONG Then
      sSig = sSig & "LONG "
    End If
    If (lSig And SIG_XLONG) = SIG_XLONG Then
      sSig = sSig & "XL "
    End If
    If (lSig And SIG_PENDING_LONG) = SIG_PENDING_LONG Then
      sSig = sSig & "PL "
    End If
    If (lSig And SIG_TRADING_LONG) = SIG_TRADING_LONG Then
      sSig = sSig & "TL "
    End If
    If (lSig And SIG_ORDER_ENTER_LONG) = SIG_ORDER_ENTER_LONG Then
      sSig = sSig & "OL "
    End If
    If (lSig And SIG_EXIT_MASK) = SIG_CLOAKED_LONG Then
      sSig &= "CLOAKED-LONG "
    End If

    If (lSig And SIG_SHORT) = SIG_SHORT Then
      sSig = sSig & "SHORT "
    End If
    If (lSig And SIG_XSHORT) = SIG_XSHORT Then
      sSig = sSig & "XS "
    End If
    If (lSig And SIG_PENDING_SHORT) = SIG_PENDING_SHORT Then
      sSig = sSig & "PS "
    End If
    If (lSig And SIG_TRADING_SHORT) = SIG_TRADING_SHORT Then
      sSig = sSig & "TS "
    End If
    If (lSig And SIG_ORDER_ENTER_SHORT) = SIG_ORDER_ENTER_SHORT Then
      sSig = sSig & "OS "
    End If
    If (lSig And SIG_EXIT_MASK) = SIG_CLOAKED_SHORT Then
      sSig &= "CLOAKED-SHORT "
    End If

    If (lSig And SIG_RESET) = SIG_RESET Then
      sSig = sSig & "RESET "
    End If
    If (lSig And SIG_ENTER) = SIG_ENTER Then
      sSig = sSig & "ENTER "
    End If

    If (lSig And SIG_ORDER_CANCELED) = SIG_ORDER_CANCELED Then
      sSig = sSig & "CANCEL "
    End If
    If (lSig And SIG_ORDER_EXIT_LONG) = SIG_ORDER_EXIT_LONG Then
      sSig = sSig & "OX-L "
    End If
    If (lSig And SIG_ORDER_EXIT_SHORT) = SIG_ORDER_EXIT_SHORT Then
      sSig = sSig & "OX-S "
    End If

    If bIncludeExitName Then
      sExitName = modSignals.SigExitName(lSig)
      If sExitName <> "" Then
        sSig = sSig & sExitName & " "
      End If
    End If
    ' Every tag ends with a space. With no matching bit the result is an empty string, not "N/A".
    Return sSig
  End Function

  Public Function MaskSignal(ByVal nSig As Short) As Short

    Dim nPrevSig As Short = ID_NOSIG

    ' Only the exact value 8 is a dash. Value 8 combined with any other bit falls through to the
    ' tests below.
    If nSig = &H8 Then
      nPrevSig = ID_DASH
    Else
      ' we found a long enter
      If (nSig And modSignals.SIG_LONG) = modSignals.SIG_LONG Then
        nPrevSig = ID_LONG
        ' we found a short enter
      ElseIf (nSig And modSignals.SIG_SHORT) = modSignals.SIG_SHORT Then
        nPrevSig = ID_SHORT
      ElseIf (nSig And modSignals.SIG_TRADING_LONG) = modSignals.SIG_TRADING_LONG Then
        nPrevSig = ID_IN_LONG
      ElseIf (nSig And modSignals.SIG_TRADING_SHORT) = modSignals.SIG_TRADING_SHORT Then
        nPrevSig = ID_IN_SHORT


      Else
        ' The exit field is compared whole, so only exactly &HA0 or &HB0 within bits &H1F0 counts
        ' as cloaked.
        Dim bCloakedLong As Boolean = (nSig And modSignals.SIG_EXIT_MASK) = SIG_CLOAKED_LONG
        Dim bCloakedShort As Boolean = (nSig And modSignals.SIG_EXIT_MASK) = SIG_CLOAKED_SHORT

        ' we found a long reenforcement
        If ((nSig And modSignals.SIG_XLONG) = modSignals.SIG_XLONG) Or bCloakedLong Then
          nPrevSig = ID_XLONG
          ' we found a short reenforcement
        ElseIf ((nSig And modSignals.SIG_XSHORT) = modSignals.SIG_XSHORT) Or bCloakedShort Then
          nPrevSig = ID_XSHORT
          ' we found an exit
        ElseIf (nSig And modSignals.SIG_EXIT_MASK) <> 0 And (nSig And modSignals.SIG_EXIT_MASK) <> modSignals.SIG_EXIT_MASK Then
          nPrevSig = ID_EXIT

        End If
      End If
    End If
    Return nPrevSig
  End Function
  'this signal is also used for enuPosAction. Do not change enum numbers

  Public Function MaskSignal(ByVal nSig As Integer, ByVal nDaysInSig As Integer) As Integer
    Dim nPrevSig As Integer = ID_NOSIG

    If nSig = 8 Then
      nPrevSig = ID_DASH
    Else
      ' Pending bits win over everything except the exact value 8. LONG, SHORT or an order-enter
      ' bit count as entries only when the exit field is empty; otherwise the value falls through
      ' to trading, reinforcement or exit.
      If nSig And SIG_PENDING_LONG Then
        nPrevSig = ID_ENTER_LONG
        ' we found a short enter
      ElseIf nSig And SIG_PENDING_SHORT Then
        nPrevSig = ID_ENTER_SHORT
        ' we found a long enter
      ElseIf ((nSig And modSignals.SIG_LONG) = modSignals.SIG_LONG Or (nSig And modSignals.SIG_ORDER_ENTER_LONG) = modSignals.SIG_ORDER_ENTER_LONG) And (nSig And modSignals.SIG_EXIT_MASK) = 0 Then
        nPrevSig = ID_LONG
        ' we found a short enter
      ElseIf ((nSig And modSignals.SIG_SHORT) = modSignals.SIG_SHORT Or (nSig And modSignals.SIG_ORDER_ENTER_SHORT) = modSignals.SIG_ORDER_ENTER_SHORT) And (nSig And modSignals.SIG_EXIT_MASK) = 0 Then
        nPrevSig = ID_SHORT
      ElseIf (nSig And modSignals.SIG_TRADING_LONG) = modSignals.SIG_TRADING_LONG Then
        nPrevSig = ID_IN_LONG
      ElseIf (nSig And modSignals.SIG_TRADING_SHORT) = modSignals.SIG_TRADING_SHORT Then
        nPrevSig = ID_IN_SHORT
        ' we found a long reenforcement
      ElseIf (nSig And modSignals.SIG_XLONG) = modSignals.SIG_XLONG Then
        nPrevSig = ID_XLONG
        ' we found a short reenforcement
      ElseIf (nSig And modSignals.SIG_XSHORT) = modSignals.SIG_XSHORT Then
        nPrevSig = ID_XSHORT
        ' we found an exit
      ElseIf (nSig And modSignals.SIG_EXIT_MASK) <> 0 And (nSig And modSignals.SIG_EXIT_MASK) <> modSignals.SIG_EXIT_MASK Then
        nPrevSig = ID_EXIT
      Else
      End If
    End If
    Return nPrevSig
  End Function

  ''' <summary>
  ''' nSig is expected to be a code from MaskSignal. Any other value, ID_NOSIG included, reads "No
  ''' Signal".
  ''' </summary>
  Public Function MaskSignalName(ByVal nSig As Integer) As String
    Select Case nSig
      Case modSignals.ID_DASH
        Return "Dash"
      Case modSignals.ID_LONG
        Return "Long"
      Case modSignals.ID_SHORT
        Return "Short"
      Case modSignals.ID_IN_LONG
        Return "InLong"
      Case modSignals.ID_IN_SHORT
        Return "InShort"
      Case modSignals.ID_ENTER_LONG
        Return "Penging Long"
      Case modSignals.ID_ENTER_SHORT
        Return "Penging Short"
      Case modSignals.ID_XLONG
        Return "Re-enforced Long"
      Case modSignals.ID_XSHORT
        Return "Re-enforced Short"
      Case modSignals.ID_EXIT
        Return "Exit"
      Case Else
        Return "No Signal"
    End Select
  End Function
  'otpCon is used to convert pending signals into ENTER signals
  'This function is designed to be used in optimization
  'TRUE: We need to convert pending signals;
  Public Function ConvertSignalToSignalEnum(ByVal lSignal As Integer, ByVal bLastbar As Boolean) As enuSignals
    Dim nPendingSignalType As Integer

    ' On any bar but the last, pending and order bits are ignored and only the plain direction
    ' bits decide.
    If bLastbar Then
      nPendingSignalType = GetThePendingSignalType(lSignal)

      ' GetThePendingSignalType also reports LONG or SHORT without the matching order-enter bit as
      ' pending. Because this test runs before the exit test, such a bar becomes pending even when
      ' an exit reason is set.
      If nPendingSignalType <> 0 Then
        If nPendingSignalType > 0 Then
          Return enuSignals.enuPendingLong
        Else
          Return enuSignals.enuPendingShort
        End If
      Else

        ' Exit fields of zero, all ones or enuStopReversing are not exits here. An exit counts as
        ' done only when an order-exit bit is present; otherwise it stays pending.
        If (lSignal And SIG_EXIT_MASK) AndAlso ((lSignal And SIG_EXIT_MASK) <> SIG_EXIT_MASK) AndAlso ((lSignal And SIG_EXIT_MASK) <> enuStops.enuStopReversing) Then
          If (lSignal And SIG_ORDER_EXIT_MASK) = 0 Then
            Return enuSignals.enuPendingExit
          Else
            Return enuSignals.enuExit
          End If
        ElseIf (lSignal And SIG_ORDER_ENTER_MASK) = SIG_ORDER_ENTER_LONG Then
          Return enuSignals.enuLong
        ElseIf (lSignal And SIG_ORDER_ENTER_MASK) = SIG_ORDER_ENTER_SHORT Then
          Return enuSignals.enuShort
        Else
          Return (modSignals.SignalEnum(lSignal))
        End If
      End If
    Else
      Return modSignals.SignalEnum(lSignal)
    End If
  End Function

  Public Function GetThePendingSignalType(ByVal lSig As Integer) As Integer
    ' Long is tested first, so a value carrying both long and short bits returns 1.
    If (lSig And SIG_PENDING_LONG) <> 0 Or ((lSig And SIG_LONG) <> 0 And (lSig And SIG_ORDER_ENTER_LONG) = 0) Then
      Return 1
    ElseIf (lSig And SIG_PENDING_SHORT) <> 0 Or ((lSig And SIG_SHORT) <> 0 And (lSig And SIG_ORDER_ENTER_SHORT) = 0) Then
      Return -1
    Else
      Return 0
    End If

  End Function

  ''' <summary>
  ''' nNumRec is a Short, so at most 32767 records are written.
  ''' </summary>
  Public Sub DumpSignals(ByRef anSig() As Short, _
                         ByVal nNumRec As Short, _
                         ByVal sPath As String)
    Dim i As Integer
    Dim n As Integer

    n = FreeFile()
    FileOpen(n, sPath, OpenMode.Output)
    For i = 0 To nNumRec - 1
      ' Each line is the zero-padded record and the hex value; record 7 holding -1 prints "007:
      ' FFFF". OpenMode.Output replaces any existing file.
      PrintLine(n, Format(i, "000") & ": " & Hex(anSig(i)))
    Next
    FileClose(n)
  End Sub


End Module
