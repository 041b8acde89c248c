' Holds three kinds of per-symbol market records: a single quote, a list of corrected bars, and a
' list of split ratios. It reads and writes them as binary records that begin with the symbol
' string. The list types then write an Int16 count followed by fixed-size entries. When
' bTimeStamps is set, every entry carries a posting date stored as an 8-byte OLE Automation
' double. Each Size function adds up exactly the parts its ToBinary writes. The list classes keep
' their arrays sorted with Array.Sort and search them with Array.BinarySearch, relying on the
' element structures' CompareTo and on the count field matching the array length.
Option Explicit On
Option Strict On

Imports CallaRo
Imports CallaRo.DefaultValues
Imports CallaRo.modOTError
Imports System.IO

''' <summary>
''' One symbol's quote together with the time it was posted; instances order by symbol through
''' CompareTo.
''' </summary>
Public Class CSymbolQuote : Implements IComparable

  ''' <summary>
  ''' Symbol information
  ''' </summary>
  ''' <remarks>Type is TypeSymbol</remarks>
  Public tSymbol As TypeSymbol

  ''' <summary>
  ''' When quote was posted (note this differs from the quote date)
  ''' </summary>
  ''' <remarks></remarks>
  Public dDatePosted As DateTime

  ''' <summary>
  ''' Quote values for symbol
  ''' </summary>
  ''' <remarks>Type is TypeQuote</remarks>
  Public tQuote As TypeQuote

  ''' <summary>
  ''' Leaves every field at its default; FromBinary fills only sSymbol, so country, exchange and
  ''' type stay unset on records built this way.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Create symbol quote
  ''' </summary>
  ''' <param name="sSymbol">Symbol</param>
  ''' <param name="sCountry">Country code</param>
  ''' <param name="sExchange">Exchange code</param>
  ''' <param name="nType">Symbol type</param>
  Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)

    Me.tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)

  End Sub

  ''' <summary>
  ''' Assigns all three fields from this instance, including the symbol, which CopyTo leaves alone.
  ''' </summary>
  Public Function Clone() As CSymbolQuote

    Dim oClone As New CSymbolQuote

    oClone.tSymbol = Me.tSymbol
    oClone.tQuote = Me.tQuote
    oClone.dDatePosted = Me.dDatePosted

    Return oClone

  End Function

  ''' <summary>
  ''' Forwards to TypeQuote.SetQuote on the stored quote; dDatePosted is not touched.
  ''' </summary>
  Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)

    Me.tQuote.SetQuote(fOpen, fHigh, fLow, fClose, fVolume)

  End Sub

  ''' <summary>
  ''' Read quote record from stream by calling TypeQuote.FromBinary()
  ''' </summary>
  ''' <param name="oBin"></param>
  ''' <remarks></remarks>
  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    Dim dDateTime As Double

    ' The order here (symbol string, quote, then optional date) must match ToBinary, since the
    ' stream has no tags to resynchronise on.
    Me.tSymbol.sSymbol = StringFromBinary(oBin)

    Me.tQuote.FromBinary(oBin, nPriceType)

    ' When bTimeStamps is False, dDatePosted keeps whatever value it held before the call.
    If bTimeStamps Then
      dDateTime = oBin.ReadDouble
      ' Only values strictly inside DateTime's OADate range are converted, because Date.FromOADate
      ' throws ArgumentException otherwise; anything else is traced and replaced by 1 Jan 1900.
      If dDateTime > Date.MinValue.ToOADate() And dDateTime < Date.MaxValue.ToOADate() Then
        Me.dDatePosted = Date.FromOADate(dDateTime)
      Else
        TraceWarning("CSymbolQuote.FromBinary", "Invalid OLE date value read: {0}.", dDateTime)
        Me.dDatePosted = New DateTime(1900, 1, 1)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Write quote record to stream by calling TypeQuote.ToBinary()
  ''' </summary>
  ''' <param name="oBin"></param>
  ''' <remarks></remarks>
  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    ' Same field order as FromBinary: symbol, quote, optional posting date.
    StringToBinary(Me.tSymbol.sSymbol, oBin)

    Me.tQuote.ToBinary(oBin, nPriceType)

    If bTimeStamps Then
      ' An out-of-range date is only logged; the value is still written, so the record length
      ' stays equal to what Size reports.
      If Me.dDatePosted <= Date.MinValue Or Me.dDatePosted >= Date.MaxValue Then
        LogMsg("CSymbolQuote.ToBinary", "{0}: Invalid date written - {1}.", Me.tSymbol.sSymbol, Me.dDatePosted)
      End If
      oBin.Write(CDbl(Me.dDatePosted.ToOADate()))
    End If

  End Sub

  ''' <summary>
  ''' Get byte length by calling TypeQuote.Size()
  ''' </summary>
  ''' <value>Record byte length</value>
  ''' <remarks></remarks>
  Public Function Size(ByVal bTimeStamps As Boolean, nPriceType As enuPriceType) As Integer

    Dim nRecLen As Integer

    ' Symbol part plus quote part for this price type, plus 8 bytes when the OADate double is
    ' present, mirroring ToBinary.
    nRecLen = Me.tSymbol.Size()
    nRecLen += TypeQuote.Size(nPriceType)

    If bTimeStamps Then
      nRecLen += Len(CDbl(0))
    End If

    Return nRecLen

  End Function

  ''' <summary>
  ''' Create a string representation of an intraday quote
  ''' </summary>
  ''' <returns>Comma-separated symbol, posting date and quote</returns>
  ''' <remarks></remarks>
  Public Overrides Function ToString() As String

    ' Produces "ABC,<posted date>,<quote text>", with the date in the current culture's default
    ' format.
    Return String.Format("{0},{1},{2}", Me.tSymbol.sSymbol, Me.dDatePosted, Me.tQuote.ToString())

  End Function

  ''' <summary>
  ''' Copies only the posting date and quote; oDst keeps its own tSymbol, so its place in a
  ''' symbol-sorted list is unaffected.
  ''' </summary>
  Public Sub CopyTo(ByVal oDst As CSymbolQuote)

    oDst.dDatePosted = Me.dDatePosted
    oDst.tQuote = Me.tQuote

  End Sub

  ''' <summary>
  ''' Accepts another CSymbolQuote, a TypeSymbol or a symbol String as the key; any other type fails
  ''' the DirectCast to String with InvalidCastException.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    If TypeOf obj Is CSymbolQuote Then
      Return Me.tSymbol.CompareTo(DirectCast(obj, CSymbolQuote).tSymbol)
    ElseIf TypeOf obj Is TypeSymbol Then
      Return Me.tSymbol.CompareTo(DirectCast(obj, TypeSymbol))
    Else
      Return Me.tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
    End If

  End Function

End Class

''' <summary>
''' One corrected bar plus the time the correction was posted; corrections are ordered and matched
''' by bar date only.
''' </summary>
Public Structure TypeCorrection : Implements IComparable

  Public tBar As TypeBar
  Public dDatePosted As DateTime

  ''' <summary>
  ''' Read correction record from stream
  ''' </summary>
  ''' <param name="oBin"></param>
  ''' <remarks></remarks>
  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    Dim dDateTime As Double

    ' Bar first, then the optional posting date; TypeCorrection.Size counts the same two parts.
    Me.tBar.FromBinary(oBin, nPriceType)

    If bTimeStamps Then
      dDateTime = oBin.ReadDouble
      ' Same rule as CSymbolQuote.FromBinary: out-of-range doubles become 1 Jan 1900 instead of
      ' throwing.
      If dDateTime > Date.MinValue.ToOADate() And dDateTime < Date.MaxValue.ToOADate() Then
        Me.dDatePosted = Date.FromOADate(dDateTime)
      Else
        TraceWarning("TypeCorrection.FromBinary", "Invalid OLE date value read: {0}.", dDateTime)
        Me.dDatePosted = New DateTime(1900, 1, 1)
      End If
    End If

  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    Me.tBar.ToBinary(oBin, nPriceType)

    If bTimeStamps Then
      ' No range check here; CSymbolCorrection.ToBinary logs out-of-range dates before calling
      ' this.
      oBin.Write(CDbl(Me.dDatePosted.ToOADate()))
    End If

  End Sub

  ''' <summary>
  ''' With timestamps the result is TypeBar.Size(nPriceType) + 8; without them it is just the bar
  ''' size.
  ''' </summary>
  Public Shared Function Size(ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean) As Integer

    Size = TypeBar.Size(nPriceType)

    If bTimeStamps Then
      Size += Len(CDbl(0))
    End If

  End Function

  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    ' Throws InvalidCastException when obj is not a TypeCorrection.
    Dim cc As TypeCorrection = DirectCast(obj, TypeCorrection)

    ' Order depends only on the bar dates via CompareDates, so two corrections for the same bar
    ' date compare equal whatever their prices or posting dates; CSymbolCorrection.Add relies on
    ' this to find the entry to replace.
    Dim nDateCmp As Integer = CompareDates(tBar.dDate, cc.tBar.dDate)

    If nDateCmp <> 0 Then
      Return nDateCmp
    Else
      ' Can't compare OHLCV, out of scope
      Return 0
    End If

  End Function

  Public Overrides Function ToString() As String

    ' Joins the posting date with element 0 of whatever TypeBar.ToString returns.
    Return String.Format("{0},{1}", Me.dDatePosted, Me.tBar.ToString()(0))

  End Function

End Structure

''' <summary>
''' A symbol's bar corrections kept sorted by bar date; the array is Nothing until the first Add and
''' again after the last Remove, and nNumCorrections equals its length.
''' </summary>
Public Class CSymbolCorrection : Implements IComparable

  Public tSymbol As TypeSymbol

  Public nNumCorrections As Integer
  Public atCorrections() As TypeCorrection

  Public Sub New()
  End Sub

  Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Me.tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)
  End Sub

  ''' <summary>
  ''' A date already present with an identical quote returns False and changes nothing. The same
  ''' date with a different quote replaces the entry in place and returns True. A new date is
  ''' appended and the list re-sorted; for example, with dates 1 and 3 Mar, adding 2 Mar lands at
  ''' index 2 and the sort moves it to index 1.
  ''' </summary>
  Public Function Add(ByVal tCorrection As TypeCorrection) As Boolean

    If Me.atCorrections IsNot Nothing Then

      ' Check if record already there (search sorted list)
      Dim nIndex As Integer = Array.BinarySearch(Me.atCorrections, tCorrection)
      ' BinarySearch returns a negative complement when the key is missing, so only nIndex >= 0 is
      ' a hit; it needs the array sorted, which the Sort after each append keeps.
      If nIndex >= 0 Then
        If Me.atCorrections(nIndex).tBar.tQuote.CompareTo(tCorrection.tBar.tQuote) = 0 Then
          Return False
        Else
          ' Replacing in place keeps the order, since the bar date, the only sort key, is
          ' unchanged.
          Me.atCorrections(nIndex) = tCorrection
          Return True
        End If
      End If

    End If

    ' Not already there, append date and adjustment factor
    ReDim Preserve Me.atCorrections(nNumCorrections)
    ' The ReDim Preserve just above, to upper bound nNumCorrections, grew the array by exactly one
    ' slot for this entry.
    Me.atCorrections(nNumCorrections) = tCorrection
    nNumCorrections += 1

    ' Sort list when there is more than one in it
    If nNumCorrections > 1 Then
      ' Sorting the first nNumCorrections elements covers the whole array because count and length
      ' are equal.
      Array.Sort(Me.atCorrections, 0, nNumCorrections)
    End If

    ' Complete 
    Return True

  End Function

  ''' <summary>
  ''' Wraps the bar and posting date into a TypeCorrection and defers to the single-record Add.
  ''' </summary>
  Public Function Add(ByVal dDatePosted As DateTime, ByVal tBar As TypeBar) As Boolean

    Dim tCorrection As New TypeCorrection

    tCorrection.dDatePosted = dDatePosted
    tCorrection.tBar = tBar

    Return Me.Add(tCorrection)

  End Function

  Public Function Add(ByVal atCorrections() As TypeCorrection, ByVal nNumCorrections As Integer) As Boolean

    Dim nIndex As Integer
    Dim bError As Boolean

    ' The result is True when at least one record was added or replaced, and False when every
    ' record was already present unchanged.
    For nIndex = 0 To nNumCorrections - 1
      bError = bError Or Me.Add(atCorrections(nIndex))
    Next

    Return bError

  End Function

  ''' <summary>
  ''' Linear scan matching the calendar date of tBar.dDate, ignoring time of day, prices and posting
  ''' date; only the first match is removed, and False means no list or no match.
  ''' </summary>
  Public Function Remove(ByVal tCorrection As TypeCorrection) As Boolean

    Dim nIndex As Integer = -1

    If Me.atCorrections IsNot Nothing Then

      ' Find index of record with matching dDate
      For nItem As Integer = 0 To Me.nNumCorrections - 1
        If Me.atCorrections(nItem).tBar.dDate.Date = tCorrection.tBar.dDate.Date Then
          nIndex = nItem
          Exit For
        End If
      Next

      ' Found it?
      If nIndex >= 0 Then
        ' Yes, compact
        Dim nCount As Integer = Me.nNumCorrections - 1 - nIndex
        ' Shifts later entries left over the removed slot; removing index 1 of 4 copies 2 items
        ' (indices 2 and 3 to 1 and 2), and the shrinking ReDim below drops the leftover last
        ' slot.
        Array.Copy(Me.atCorrections, nIndex + 1, Me.atCorrections, nIndex, nCount)
      Else
        ' Not found
        Return False
      End If

    Else
      ' Nothing to remove
      Return False
    End If

    ' One less adjustment factor
    Me.nNumCorrections -= 1

    ' Still got some left?
    If Me.nNumCorrections > 0 Then
      ' Yes, reduce
      ReDim Preserve Me.atCorrections(Me.nNumCorrections - 1)
    Else
      ' No, get rid of table
      Me.atCorrections = Nothing
    End If

    ' Complete
    Return True

  End Function

  ''' <summary>
  ''' Only the quote date decides which record goes; the prices and posting date are filled in but
  ''' never compared.
  ''' </summary>
  Public Function Remove(ByVal dDatePosted As DateTime, ByVal dQuoteDate As DateTime,
                         ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single) As Boolean

    Dim tCorrection As TypeCorrection

    tCorrection.dDatePosted = dDatePosted
    tCorrection.tBar.dDate = dQuoteDate
    tCorrection.tBar.tQuote.fOpen = fOpen
    tCorrection.tBar.tQuote.fHigh = fHigh
    tCorrection.tBar.tQuote.fLow = fLow
    tCorrection.tBar.tQuote.fClose = fClose
    tCorrection.tBar.tQuote.fVolume = fVolume

    Return Remove(tCorrection)

  End Function

  Public Function Remove(ByVal atCorrections() As TypeCorrection, ByVal nNumCorrections As Integer) As Boolean

    Dim nIndex As Integer
    Dim bError As Boolean

    ' Walks from last to first; each removal is independent, and the result is True if any of them
    ' succeeded.
    For nIndex = nNumCorrections - 1 To 0 Step -1
      bError = bError Or Me.Remove(atCorrections(nIndex))
    Next

    Return bError

  End Function

  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    Dim nIndex As Integer

    Me.tSymbol.sSymbol = StringFromBinary(oBin)

    ' The count is stored as an Int16; a count of zero makes the ReDim below use upper bound -1,
    ' giving an empty array rather than Nothing.
    Me.nNumCorrections = oBin.ReadInt16

    ' ReDim without Preserve discards the previous contents, so reading replaces the whole list.
    ReDim Me.atCorrections(Me.nNumCorrections - 1)

    For nIndex = 0 To Me.nNumCorrections - 1
      Me.atCorrections(nIndex).FromBinary(oBin, nPriceType, bTimeStamps)
    Next

  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean)

    Dim nIndex As Integer

    StringToBinary(Me.tSymbol.sSymbol, oBin)

    ' CShort throws OverflowException above 32767, which caps the list size this format can hold.
    oBin.Write(CShort(Me.nNumCorrections))

    For nIndex = 0 To Me.nNumCorrections - 1

      If bTimeStamps Then
        ' Out-of-range posting dates are logged per entry but still written.
        If Me.atCorrections(nIndex).dDatePosted <= Date.MinValue OrElse Me.atCorrections(nIndex).dDatePosted >= Date.MaxValue Then
          LogMsg("CSymbolCorrection.ToBinary", "{0}: Invalid date written - {1}.", Me.tSymbol.sSymbol, Me.atCorrections(nIndex).dDatePosted)
        End If
      End If
      Me.atCorrections(nIndex).ToBinary(oBin, nPriceType, bTimeStamps)

    Next

  End Sub

  ''' <summary>
  ''' Get byte length by calling TypeCorrection.Size()
  ''' </summary>
  ''' <value>Record byte length</value>
  ''' <remarks></remarks>
  Public Function Size(ByVal bTimeStamps As Boolean, nPriceType As enuPriceType) As Integer

    Dim nLength As Integer
    Dim nShortLen As Integer

    nLength = Me.tSymbol.Size()
    nShortLen = Len(CShort(0))

    ' Symbol size + 2 for the Int16 count + n × TypeCorrection.Size; for example, 3 timestamped
    ' corrections with a bar of B bytes give symbol + 2 + 3 × (B + 8).
    Return nLength + nShortLen + (Me.nNumCorrections * TypeCorrection.Size(nPriceType, bTimeStamps))

  End Function

  ''' <summary>
  ''' Return string representation of correction record
  ''' </summary>
  ''' <returns></returns>
  Public Overrides Function ToString() As String

    ' Starts as Nothing, so an empty list returns Nothing; VB's string + treats Nothing as empty
    ' on the first append.
    Dim sString As String = Nothing

    For i As Integer = 0 To Me.nNumCorrections - 1
      ' Each line is "SYMBOL,<correction>", with lines joined by CRLF and no trailing break.
      sString += Me.tSymbol.sSymbol & "," & atCorrections(i).ToString
      If i < Me.nNumCorrections - 1 Then sString += vbCrLf
    Next

    Return sString

  End Function

  Public Sub CopyTo(ByVal oDst As CSymbolCorrection)

    ' Resizes the destination to exactly nNumCorrections entries (an empty array when zero) and
    ' overwrites it; oDst.tSymbol is left unchanged.
    ReDim oDst.atCorrections(Me.nNumCorrections - 1)
    If Me.atCorrections IsNot Nothing Then Me.atCorrections.CopyTo(oDst.atCorrections, 0)
    oDst.nNumCorrections = Me.nNumCorrections

  End Sub

  ''' <summary>
  ''' Same key rules as CSymbolQuote.CompareTo: another container, a TypeSymbol, or a symbol String.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    If TypeOf obj Is CSymbolCorrection Then
      Return Me.tSymbol.CompareTo(CType(obj, CSymbolCorrection).tSymbol)
    ElseIf TypeOf obj Is TypeSymbol Then
      Return Me.tSymbol.CompareTo(DirectCast(obj, TypeSymbol))
    Else
      Return Me.tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
    End If

  End Function

End Class

''' <summary>
''' One split adjustment: its effective date, the ratio, and an optional posting time.
''' </summary>
Public Structure TypeSplit : Implements IComparable

  Public dDate As DateTime
  Public fRatio As Single ' Split adjustment factor
  Public dDatePosted As DateTime

  ''' <summary>
  ''' Sets the date and ratio only; dDatePosted keeps its value.
  ''' </summary>
  Public Sub SetSplit(ByVal dDate As DateTime, ByVal fRatio As Single)

    With Me
      .dDate = dDate
      .fRatio = fRatio
    End With

  End Sub

  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal bTimeStamps As Boolean)

    Dim dDateTime As Double

    dDateTime = oBin.ReadDouble
    ' The effective date is converted directly, so an out-of-range double makes Date.FromOADate
    ' throw ArgumentException.
    Me.dDate = Date.FromOADate(dDateTime)
    Me.fRatio = oBin.ReadSingle

    If bTimeStamps Then
      dDateTime = oBin.ReadDouble
      ' The posting date falls back to 1 Jan 1900 when outside the OADate range, as in the other
      ' readers.
      If dDateTime > Date.MinValue.ToOADate() And dDateTime < Date.MaxValue.ToOADate() Then
        Me.dDatePosted = Date.FromOADate(dDateTime)
      Else
        TraceWarning("CSymbolSplit.FromBinary", "Invalid OLE date value read: {0}.", dDateTime)
        Me.dDatePosted = New DateTime(1900, 1, 1)
      End If
    End If

  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal bTimeStamps As Boolean)

    ' Layout: 8-byte OADate, 4-byte Single ratio, then the optional 8-byte posting date.
    oBin.Write(CDbl(Me.dDate.ToOADate))
    oBin.Write(CSng(Me.fRatio))

    If bTimeStamps Then
      If Me.dDatePosted <= Date.MinValue Or Me.dDatePosted >= Date.MaxValue Then
        LogMsg("TypeSplit.ToBinary", "Invalid date written: {0}.", Me.dDatePosted)
      End If
      oBin.Write(CDbl(Me.dDatePosted.ToOADate))
    End If

  End Sub

  ''' <summary>
  ''' Len gives 8 for a Date, 4 for a Single and 8 for a Double, so a record is 20 bytes with
  ''' timestamps and 12 without, matching ToBinary.
  ''' </summary>
  Public Shared Function Size(ByVal bTimeStamps As Boolean) As Integer ' Record byte length

    Dim nSize As Integer

    If bTimeStamps Then
      nSize = Len(New Date) + Len(CSng(0)) + Len(CDbl(0))
    Else
      nSize = Len(New Date) + Len(CSng(0))
    End If

    Return nSize

  End Function

  ''' <summary>
  ''' Splits order by effective date, then by posting date, both via CompareDates; a bare Date
  ''' compares against the effective date only, and other types fail CType with
  ''' InvalidCastException.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    Dim nDateCmp As Integer

    If TypeOf obj Is TypeSplit Then

      ' Compare two splits
      nDateCmp = CompareDates(Me.dDate, CType(obj, TypeSplit).dDate)
      If nDateCmp = 0 Then
        Return CompareDates(Me.dDatePosted, CType(obj, TypeSplit).dDatePosted)
      Else
        Return nDateCmp
      End If

    Else

      ' Compare split to date
      Return CompareDates(Me.dDate, CType(obj, Date))

    End If

  End Function

  Public Overrides Function ToString() As String

    ' Produces "<posted>,<short date>,<ratio>", for example ending ",0.5"; the formats follow the
    ' current culture.
    Return String.Format("{0},{1},{2}", Me.dDatePosted, Me.dDate.ToShortDateString(), Me.fRatio)

  End Function

End Structure

''' <summary>
''' A symbol's split list, sorted by TypeSplit.CompareTo, with the same count and array conventions
''' as CSymbolCorrection.
''' </summary>
Public Class CSymbolSplit : Implements IComparable

  Public tSymbol As TypeSymbol
  Public nNumSplits As Integer
  Public atSplits() As TypeSplit

  Public Sub New()
  End Sub

  Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Me.tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)
  End Sub

  ''' <summary>
  ''' Linear scan ignoring time of day and posting date; ratios are rounded to three decimals first,
  ''' so 0.5 matches 0.5004 but not 0.501.
  ''' </summary>
  Public Function Contains(ByVal dDate As Date, ByVal fRatio As Single) As Boolean

    If Me.atSplits Is Nothing Then Return False

    For Each tSplit As TypeSplit In Me.atSplits
      If tSplit.dDate.Date = dDate.Date AndAlso Math.Round(tSplit.fRatio, 3) = Math.Round(fRatio, 3) Then
        Return True
      End If
    Next

    Return False

  End Function

  ''' <summary>
  ''' Matches on calendar date alone, whatever the ratio.
  ''' </summary>
  Public Function Contains(ByVal dDate As Date) As Boolean

    If Me.atSplits Is Nothing Then Return False

    For Each tSplit As TypeSplit In Me.atSplits
      If tSplit.dDate.Date = dDate.Date Then
        Return True
      End If
    Next

    Return False

  End Function

  ''' <summary>
  ''' Calendar-date lookup returning the single match; on no match it returns False and leaves
  ''' tSplit as passed in.
  ''' </summary>
  Public Function TryGetSplit(ByVal dDate As Date, ByRef tSplit As TypeSplit) As Boolean

    Dim bFoundIt As Boolean = False

    If Me.atSplits Is Nothing Then Return False

    For Each t As TypeSplit In Me.atSplits
      If t.dDate.Date = dDate.Date Then
        If bFoundIt Then
          ' A second split on the same day throws; tSplit already holds the first match, so the
          ' message shows both ratios.
          Throw New Exception(String.Format("{0} : Duplicate split/dividend on {1}, CurRatio={2}, PrevRatio={3}", Me.tSymbol.sSymbol, dDate.ToShortDateString(), t.fRatio, tSplit.fRatio))
        Else
          bFoundIt = True
          tSplit = t
        End If
      End If
    Next

    Return bFoundIt

  End Function

  ''' <summary>
  ''' BinarySearch compares both effective and posting date, so False comes back only when both
  ''' dates match and the ratio is equal. Anything else is appended and re-sorted, even when an
  ''' entry with the same dates but another ratio exists; TryGetSplit then throws for that date.
  ''' </summary>
  Public Function Add(ByVal tSplit As TypeSplit) As Boolean

    If Me.atSplits IsNot Nothing Then

      ' Yes, check if already there
      Dim nIndex As Integer = Array.BinarySearch(Me.atSplits, tSplit)
      If nIndex >= 0 Then
        If Me.atSplits(nIndex).fRatio = tSplit.fRatio Then
          Return False
        End If
      End If

    End If

    ' Not already there, append date and adjustment factor
    ReDim Preserve Me.atSplits(Me.nNumSplits)
    Me.atSplits(Me.nNumSplits) = tSplit
    Me.nNumSplits += 1

    ' Sort list when there is more than one in it
    If Me.nNumSplits > 1 Then
      ' Re-sorts the live range so the next BinarySearch sees ordered data.
      Array.Sort(Me.atSplits, 0, Me.nNumSplits)
    End If

    ' Complete 
    Return True

  End Function

  ''' <summary>
  ''' Builds a TypeSplit from the three values and defers to the single-record Add.
  ''' </summary>
  Public Function Add(ByVal dDatePosted As Date, ByVal dDate As Date, ByVal fRatio As Single) As Boolean

    Dim tSplit As TypeSplit

    tSplit.dDatePosted = dDatePosted
    tSplit.dDate = dDate
    tSplit.fRatio = fRatio

    Return Me.Add(tSplit)

  End Function

  ''' <summary>
  ''' The result is True if at least one split was added.
  ''' </summary>
  Public Function Add(ByVal atSplits() As TypeSplit, ByVal nNumSplits As Integer) As Boolean

    Dim nSplit As Integer
    Dim bError As Boolean

    For nSplit = 0 To nNumSplits - 1
      bError = bError Or Me.Add(atSplits(nSplit))
    Next

    Return bError

  End Function

  ''' <summary>
  ''' Found by BinarySearch on effective and posting date, then removed only when the ratio is also
  ''' equal; otherwise it returns False with the list unchanged.
  ''' </summary>
  Public Function Remove(ByVal tSplit As TypeSplit) As Boolean

    Dim nIndex As Integer

    If Me.atSplits IsNot Nothing Then

      ' Find index of record with matching dDate
      nIndex = Array.BinarySearch(Me.atSplits, tSplit)
      ' Computed before the hit check but used only when nIndex >= 0; it is the number of entries
      ' after the removed one.
      Dim nCount As Integer = Me.nNumSplits - 1 - nIndex

      ' Found it?
      If nIndex >= 0 Then
        ' Yes, compact
        If Me.atSplits(nIndex).fRatio = tSplit.fRatio Then
          Array.Copy(Me.atSplits, nIndex + 1, Me.atSplits, nIndex, nCount)
        Else
          'Error, two splits on same date with different conversion factors
          Return False
        End If
      Else
        ' Not found
        Return False
      End If

    Else
      ' Nothing to remove
      Return False
    End If

    ' One less adjustment factor
    Me.nNumSplits -= 1

    ' Still got some left?
    If Me.nNumSplits > 0 Then
      ' Yes, reduce
      ReDim Preserve Me.atSplits(Me.nNumSplits - 1)
    Else
      ' No, get rid of table
      Me.atSplits = Nothing
    End If

    ' Complete
    Return True

  End Function

  ''' <summary>
  ''' Unlike the correction Remove, the posting date and ratio both take part in matching here.
  ''' </summary>
  Public Function Remove(ByVal dDatePosted As Date, ByVal dDate As Date, ByVal fRatio As Single) As Boolean

    Dim tSplit As TypeSplit

    tSplit.dDatePosted = dDatePosted
    tSplit.dDate = dDate
    tSplit.fRatio = fRatio

    Return Me.Remove(tSplit)

  End Function

  Public Function Remove(ByVal atSplit() As TypeSplit, ByVal nNumSplits As Integer) As Boolean

    Dim nSplit As Integer
    Dim bError As Boolean

    ' Walks from last to first; the result is True if any split was removed.
    For nSplit = nNumSplits - 1 To 0 Step -1
      bError = bError Or Me.Remove(atSplit(nSplit))
    Next

    Return bError

  End Function

  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal bTimeStamps As Boolean)

    Dim nIndex As Integer

    Me.tSymbol.sSymbol = StringFromBinary(oBin)

    ' Same format as corrections: an Int16 count, then fixed-size entries; zero gives an empty
    ' array.
    Me.nNumSplits = oBin.ReadInt16

    ReDim Me.atSplits(Me.nNumSplits - 1)

    For nIndex = 0 To Me.nNumSplits - 1
      Me.atSplits(nIndex).FromBinary(oBin, bTimeStamps)
    Next

  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal bTimeStamps As Boolean)

    Dim nIndex As Integer

    StringToBinary(Me.tSymbol.sSymbol, oBin)

    ' CShort throws OverflowException if the count exceeds 32767.
    oBin.Write(CShort(Me.nNumSplits))

    For nIndex = 0 To Me.nNumSplits - 1
      Me.atSplits(nIndex).ToBinary(oBin, bTimeStamps)
    Next

  End Sub

  Public Overrides Function ToString() As String

    Dim nIndex As Integer
    Dim sString As String

    ' The header's CRLF plus each entry's leading CRLF leaves a blank line before the first
    ' tab-indented split.
    sString = "Splits for " & Me.tSymbol.sSymbol & ":" & vbCrLf

    For nIndex = 0 To Me.nNumSplits - 1
      sString += vbCrLf & vbTab & Me.atSplits(nIndex).ToString()
    Next

    Return sString

  End Function

  Public Sub CopyTo(ByVal oDst As CSymbolSplit)

    ' Overwrites the destination's splits and count only; oDst.tSymbol is left as it was.
    ReDim oDst.atSplits(Me.nNumSplits - 1)
    If Me.atSplits IsNot Nothing Then Me.atSplits.CopyTo(oDst.atSplits, 0)
    oDst.nNumSplits = Me.nNumSplits

  End Sub

  ''' <summary>
  ''' Same key rules as the other containers: another CSymbolSplit, a TypeSymbol, or a symbol
  ''' String.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    If TypeOf obj Is CSymbolSplit Then
      Return Me.tSymbol.CompareTo(CType(obj, CSymbolSplit).tSymbol)
    ElseIf TypeOf obj Is TypeSymbol Then
      Return Me.tSymbol.CompareTo(DirectCast(obj, TypeSymbol))
    Else
      Return Me.tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
    End If

  End Function

End Class
