' Option utilities for the trading program. They parse and build option symbols in the
' 21-character OSI layout and in a slash-separated layout, and compute expirations from
' third-Friday and quarter-end rules. They build synthetic historical option chains from a stock
' price, price options and Greeks with Black-Scholes on a 360-day year, and search for the
' underlying price at which a position reaches a target value. Symbol parsing runs through
' ParseOptionSymbol, which picks the OSI or slash parser by length and by the presence of '/'.
' Chain building runs BuildHistoricalOptionChain, then AddHistoricalContractsToChain, then
' CalculateBaseStrikeAndIncrement and BuildHistoricalContract; GetGenericTradePlanSettings loads
' such a chain into the data provider when none exists. Pricing overloads turn dates into day
' counts and day counts into years before reaching one core formula, and all of them share
' NormDist.
Imports System.Text.RegularExpressions
Imports CallaRo

Public Module modOptionsUtils

#Region "Enums"

#End Region

#Region "Structures"

  ''' <summary>
  ''' Groups one option contract with arrays of its close, open, high and low prices.
  ''' </summary>
  Public Structure tOptionData
    Dim oContract As IOption
    Dim Close() As Single
    Dim Open() As Single
    Dim High() As Single
    Dim Low() As Single
  End Structure

#End Region

#Region "Fields"

  ''' <summary>
  ''' Equals 1/sqrt(2*pi); multiplied by Exp(-d1*d1/2) it gives the standard normal density at d1,
  ''' as used in the vega and theta formulas.
  ''' </summary>
  Private Const ONEOVERTWOPI As Single = 0.3989423!
  ''' <summary>
  ''' Equals sqrt(2*pi); the gamma formulas divide by it, which gives the same density factor as
  ''' multiplying by ONEOVERTWOPI.
  ''' </summary>
  Private Const SQRT2Pi As Single = 2.5066283!

  ''' <summary>
  ''' Fixed English month abbreviations indexed by month minus one, so GetOptionExpDateInMonthYear
  ''' gives the same text under any culture.
  ''' </summary>
  Private masMonths() As String = New String() {"Jan", "Feb", "Mar", "Apr", _
      "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}

  ''' <summary>
  ''' Strike spacings that CalculateBaseStrikeAndIncrement chooses from. It takes the entry nearest
  ''' 5% of the stock price, and because the list is ascending and the comparison is strict, a tie
  ''' goes to the smaller step.
  ''' </summary>
  Private mafChainIncrement() As Single = {0.1!, 0.25!, 0.5!, 1.0!, 2.5!, 5.0!, 10.0!}

  ''' <summary>
  ''' Constants for SeedCall's starting volatility guess, computed once when the module loads.
  ''' </summary>
  Private SQUARE_2PI As Double = Math.Sqrt(2 * Math.PI)
  Private SQUARE_32 As Double = Math.Sqrt(32.0)
  Private DOUBLE_SQUARE_2 As Double = 2 * Math.Sqrt(2)

#End Region

#Region "Methods"

  ''' <summary>
  ''' Strips one leading '.', then treats a 21-character symbol without '/' as OSI and everything
  ''' else as the slash format. The outputs are meaningful only when True is returned, because each
  ''' parser may set some of them before failing.
  ''' </summary>
  Public Function ParseOptionSymbol(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean
    If sSymbol.StartsWith(".") Then sSymbol = sSymbol.Substring(1)

    If (sSymbol.Length = 21) AndAlso (sSymbol.IndexOf("/"c) < 0) Then
      Return ParseOptionSymbolOSI(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
    End If

    Return ParseOptionSymbolDalriza(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
  End Function

  ''' <summary>
  ''' Runs only the slash-format parser and discards the parsed parts, so any symbol without '/'
  ''' gives False, including a valid OSI symbol.
  ''' </summary>
  Public Function IsOptionSymbolDalrizaFormat(ByVal sSymbol As String) As Boolean
    Dim strUnderlying As String = Nothing
    Dim bCall As Boolean = False
    Dim dExpirationDate As Date = Nothing
    Dim fStrikePrice As Single = Nothing

    Return ParseOptionSymbolDalriza(sSymbol, bCall, strUnderlying, dExpirationDate, fStrikePrice)

  End Function

  ''' <summary>
  ''' Calls the position neutral when its value at the earliest option expiration lies on the same
  ''' side of the entry value at two probe prices: half the lowest strike and one and a half times
  ''' the highest strike. For strikes 90 and 110 the probes are 45 and 165. Returns False for a null
  ''' list or for a list with no option positions.
  ''' </summary>
  Public Function IsNeutralPosition(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase) As Boolean

    Dim dExpDate As Date
    Dim fCurrentPositionValue As Single
    Dim fMin As Single
    Dim fMax As Single
    Dim fCurrentPrice As Single
    Dim fEntryValue As Single

    ' Sentinel meaning that no expiration has been seen yet; both the loop and the check after it
    ' compare against it.
    dExpDate = #1/1/1970#

    If colPositions Is Nothing Then
      Return False
    End If

    For nStrategy As Integer = 0 To colPositions.Count() - 1
      If colPositions(nStrategy).SymbolType = enuSymbolType.enuOption Then
        If Date.Compare(dExpDate, #1/1/1970#) = 0 OrElse Date.Compare(colPositions(nStrategy).Contract.ExpirationDate, dExpDate) < 0 Then
          dExpDate = colPositions(nStrategy).Contract.ExpirationDate
        End If
        ' Zero doubles as the not-yet-set marker for both strike bounds.
        If fMin = 0 OrElse colPositions(nStrategy).Contract.StrikePrice < fMin Then
          fMin = colPositions(nStrategy).Contract.StrikePrice
        End If
        If fMax = 0 OrElse colPositions(nStrategy).Contract.StrikePrice > fMax Then
          fMax = colPositions(nStrategy).Contract.StrikePrice
        End If
      End If
    Next
    If Date.Compare(dExpDate, #1/1/1970#) = 0 Then
      Return False
    End If

    ' Widens the range so both probes sit well outside the outermost strikes.
    fMin *= 0.5
    fMax *= 1.5

    ' fCurrentPrice receives the position value at the upper probe price, not a price; both probes
    ' are valued at the earliest expiration.
    fCurrentPositionValue = CTradeStats.PositionValue(colPositions, oDP, dExpDate, dExpDate, fMin)
    fCurrentPrice = CTradeStats.PositionValue(colPositions, oDP, dExpDate, dExpDate, fMax)

    fEntryValue = CTradeStats.PositionValueAtEntry(colPositions)

    ' Different sides mean one extreme move gains and the other loses against entry, which counts
    ' as not neutral.
    If Not ((fCurrentPositionValue > fEntryValue) = (fCurrentPrice > fEntryValue)) Then
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Converts any symbol that ParseOptionSymbol accepts, OSI or slash form, into the slash form;
  ''' input that cannot be parsed comes back unchanged.
  ''' </summary>
  Public Function OptionSymbolOSIToDalriza(ByVal sOSISymbol As String) As String
    Dim bCall As Boolean
    Dim sUnderlyingSymbol As String
    Dim dExpirationDate As Date
    Dim fStrikePrice As Single

    If Not ParseOptionSymbol(sOSISymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice) Then
      Return sOSISymbol
    End If

    Return BuildOptionSymbolDalriza(bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
  End Function

  Public Function BuildOptionSymbolDalriza(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, _
                                          ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String

    ' Writes the underlying in upper case, '/', two-digit month, day and year (year minus 2000), C
    ' or P, then the strike in default formatting, so a 125.5 call ends in 'C125.5'.
    Return String.Format("{0:S}/{1:00}{2:00}{3:00}{4}{5}", sUnderlyingSymbol.ToUpper, dExpirationDate.Month, dExpirationDate.Day, dExpirationDate.Year - 2000, CStr(IIf(bCall, "C", "P")), fStrikePrice)
  End Function

  Public Function BuildOptionName(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String
    ' Weekly here means anything other than the month's third Friday at midnight.
    Dim bWeekly As Boolean = IsWeeklyOptionFromExpirationDate(dExpirationDate)

    ' Weekly names show the day after the month and monthly names show the four-digit year, for
    ' example 'XYZ Mar <day or year> 125 Call'. The MMM month name follows the current culture.
    Return String.Format("{0:S} {1:MMM} {2:00} {3} {4}", sUnderlyingSymbol.ToUpper, dExpirationDate, CInt(IIf(bWeekly, dExpirationDate.Day, dExpirationDate.Year)), fStrikePrice, CStr(IIf(bCall, "Call", "Put")))
  End Function

  Public Function BuildOptionSymbolOSI(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, _
                                       ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String

    ' Builds the 21-character OSI layout: the underlying with '.' and '$' removed, padded to six
    ' characters, then YYMMDD, C or P, and the strike times 1000 as eight digits, so 125.5 becomes
    ' 00125500. An underlying longer than six characters makes the result longer than 21.
    Return String.Format("{0:S}{1:00}{2:00}{3:00}{4}{5:00000000}", sUnderlyingSymbol.Replace(".", "").Replace("$", "").PadRight(6, " "c), _
                         dExpirationDate.Year - 2000, dExpirationDate.Month, dExpirationDate.Day, CStr(IIf(bCall, "C", "P")), fStrikePrice * 1000)

  End Function

  ''' <summary>
  ''' Reads fixed OSI columns: 0-5 underlying, 6-7 year, 8-9 month, 10-11 day, 12 call or put, and
  ''' 13 onward the strike in thousandths.
  ''' </summary>
  Public Function ParseOptionSymbolOSI(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, _
                                       ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean
    Dim nYear As Integer
    Dim nMonth As Integer
    Dim nDay As Integer

    ' A 22-character input is accepted only when its first character is '.' or '$', which is then
    ' dropped.
    If sSymbol.Length <> 21 Then
      If sSymbol.StartsWith(".") OrElse sSymbol.StartsWith("$") Then
        sSymbol = sSymbol.Substring(1)
        If sSymbol.Length <> 21 Then
          Return False
        End If
      Else
        Return False
      End If
    End If

    ' Trim removes the padding that BuildOptionSymbolOSI adds to short underlyings.
    sUnderlyingSymbol = sSymbol.Substring(0, 6).Trim

    If Not Integer.TryParse(sSymbol.Substring(6, 2), nYear) Then
      Return False
    End If
    If Not Integer.TryParse(sSymbol.Substring(8, 2), nMonth) Then
      Return False
    End If
    If Not Integer.TryParse(sSymbol.Substring(10, 2), nDay) Then
      Return False
    End If
    ' An out-of-range month or day returns False.
    If nMonth < 1 OrElse nMonth > 12 OrElse nDay < 1 OrElse nDay > Date.DaysInMonth(2000 + nYear, nMonth) Then
      Return False
    End If
    ' Two-digit years always map into 2000-2099.
    dExpirationDate = New Date(2000 + nYear, nMonth, nDay)

    ' Any character other than 'C' or 'c' in this column is read as a put.
    bCall = Char.ToUpper(sSymbol.Chars(12)) = "C"c

    If Not Single.TryParse(sSymbol.Substring(13), fStrikePrice) Then
      Return False
    End If

    ' Undoes the times-1000 encoding: '00125500' becomes 125.5.
    fStrikePrice = fStrikePrice / 1000

    Return True
  End Function

  ''' <summary>
  ''' Parses underlying/expiration digits, C or P, and strike, as in XYZ/&lt;digits&gt;C125.5. The
  ''' number of expiration digits, counted on the string so that leading zeros matter, selects the
  ''' layout: up to 2 digits is month only, up to 4 is MMYY, up to 6 is MMDDYY, and more is
  ''' MMDDYYYY.
  ''' </summary>
  Private Function ParseOptionSymbolDalriza(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, _
                                            ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean
    Dim nMonth As Integer
    Dim nYear As Integer
    Dim nDay As Integer

    If sSymbol.StartsWith(".") Then sSymbol = sSymbol.Substring(1)

    ' The Strike group may match an empty string; Single.TryParse then fails and the method
    ' returns False.
    Dim expression As Regex = New Regex("(?<Underlying>(\w*[^/]){1,6})/(?<Expiration>([0-9]+){1,8})(?<CallPut>[CP])(?<Strike>[0-9]*(\.[0-9]*)?)")
    Dim match As Match = expression.Match(sSymbol)

    If Not match.Success OrElse match.Groups.Count < 5 Then
      Return False
    End If

    sUnderlyingSymbol = match.Groups("Underlying").Value
    Dim sExpDate As String = match.Groups("Expiration").Value
    Dim nExpDate As Integer
    ' Digits beyond the Integer range fail to parse and end the parse with False.
    If Not Integer.TryParse(sExpDate, nExpDate) Then
      Return False
    End If

    Try
    If sExpDate.Length <= 2 Then
      nMonth = nExpDate
      ' With only a month given, the year is the current one unless that month has already passed,
      ' in which case it is next year. The day is the month's third Friday.
      nYear = IIf(nMonth < Now.Month, Now.Year + 1, Now.Year)
      dExpirationDate = MakeMonthThirdSaturday(New Date(nYear, nMonth, 1))
    ElseIf sExpDate.Length <= 4 Then
      nMonth = nExpDate \ 100
      nYear = nExpDate - nMonth * 100
      dExpirationDate = MakeMonthThirdSaturday(New Date(nYear + 2000, nMonth, 1))
    ElseIf sExpDate.Length <= 6 Then
      ' Integer division splits the number: for MMDDYY, dividing by 10000 gives MM, dividing by
      ' 100 and subtracting MM*100 gives DD, and the last two digits give YY.
      nMonth = nExpDate \ 10000
      nDay = (nExpDate \ 100) - (nMonth * 100)
      nYear = nExpDate - ((nExpDate \ 100) * 100)
      dExpirationDate = New Date(nYear + 2000, nMonth, nDay)
    Else
      nMonth = nExpDate \ 1000000
      nDay = (nExpDate \ 10000) - (nMonth * 100)
      nYear = nExpDate - ((nExpDate \ 10000) * 10000)
      dExpirationDate = New Date(nYear, nMonth, nDay)
    End If
    Catch ex As ArgumentOutOfRangeException
      Return False
    End Try

    bCall = Char.ToUpper(match.Groups("CallPut").Value.Chars(0)) = "C"c

    If Not Single.TryParse(match.Groups("Strike").Value, fStrikePrice) Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Classifies by checks taken in order. The month's third Friday or third Thursday is monthly,
  ''' the quarter's last weekday is quarterly, any other Friday or Thursday is weekly, and
  ''' everything else is special. A quarter-end on a Thursday or Friday is reported as quarterly
  ''' because that check comes first.
  ''' </summary>
  Public Function DetermineOptionType(ByVal dExpirationDate As Date) As enuOptionType

    If dExpirationDate.Date = MakeMonthThirdSaturday(dExpirationDate).Date OrElse dExpirationDate.Date = MakeMonthThirdWeekday(dExpirationDate, DayOfWeek.Friday).Date OrElse dExpirationDate.Date = MakeMonthThirdWeekday(dExpirationDate, DayOfWeek.Thursday).Date Then
      Return enuOptionType.enuOptionMonthly
    ElseIf dExpirationDate.Date = MakeQuarterLastTradingDay(dExpirationDate).Date Then
      Return enuOptionType.enuOptionQuarter
    ElseIf dExpirationDate.DayOfWeek = DayOfWeek.Friday OrElse dExpirationDate.DayOfWeek = DayOfWeek.Thursday Then
      Return enuOptionType.enuOptionWeekly
    End If

    Return enuOptionType.enuOptionSpecial
  End Function

  ''' <summary>
  ''' Returns the third Friday of dDate's month at midnight, whatever the day or time of dDate.
  ''' </summary>
  Public Function MakeMonthThirdSaturday(ByVal dDate As Date) As Date
    Return MakeMonthThirdWeekday(dDate, DayOfWeek.Friday)
  End Function

  ''' <summary>
  ''' Steps day by day from the 1st to the first matching weekday, then a week at a time. In a month
  ''' that starts on a Wednesday the Fridays fall on the 3rd, 10th and 17th, so the 17th is
  ''' returned. The result always lies between the 15th and the 21st.
  ''' </summary>
  Public Function MakeMonthThirdWeekday(ByVal dDate As Date, ByVal nWeekDay As DayOfWeek) As Date
    Dim nWeekDayCount As Integer = 0
    Dim dTemp As Date = New Date(dDate.Year, dDate.Month, 1)

    While True
      If dTemp.DayOfWeek = nWeekDay Then
        nWeekDayCount += 1
        If nWeekDayCount >= 3 Then Exit While
        dTemp = dTemp.AddDays(7)
      Else
        dTemp = dTemp.AddDays(1)
      End If
    End While

    Return dTemp
  End Function

  ''' <summary>
  ''' Walks forward to the first day of the next calendar quarter, then back to the nearest earlier
  ''' weekday. Weekends are skipped but holidays are not. Quarters are months 1-3, 4-6, 7-9 and
  ''' 10-12.
  ''' </summary>
  Public Function MakeQuarterLastTradingDay(ByVal dDate As Date) As Date
    Dim dTemp As Date = dDate
    ' '/' is floating division in VB, so Floor is needed to turn the month into quarter index 0-3.
    Dim nQuarter As Integer = Math.Floor((dDate.Month - 1) / 3)

    While nQuarter = CInt(Math.Floor((dTemp.Month - 1) / 3))
      dTemp = dTemp.AddDays(1)
    End While

    ' The first step back always lands on the quarter's last day; if that is a Saturday or Sunday
    ' the loop keeps stepping back to Friday.
    Do
      dTemp = dTemp.AddDays(-1)
    Loop While (dTemp.DayOfWeek = DayOfWeek.Saturday OrElse dTemp.DayOfWeek = DayOfWeek.Sunday)

    Return dTemp
  End Function

  ''' <summary>
  ''' Call month codes are the letters A-L; any other character, including the put codes M-X, gives
  ''' False.
  ''' </summary>
  Public Function IsCallLetterCode(ByVal letter As Char) As Boolean
    Const sCall As String = "ABCDEFGHIJKL"

    Return sCall.Contains(Char.ToUpper(letter))
  End Function

  ''' <summary>
  ''' Maps month 1-12 to A-L for calls or M-X for puts, so March is C for a call and O for a put. A
  ''' month outside 1-12 throws from Chars.
  ''' </summary>
  Public Function MonthCode(ByVal [call] As Boolean, ByVal nCalendarMonth As Integer) As Char
    Const sCall As String = "ABCDEFGHIJKL"
    Const sPut As String = "MNOPQRSTUVWX"

    If [call] Then
      Return sCall.Chars(nCalendarMonth - 1)
    End If

    Return sPut.Chars(nCalendarMonth - 1)
  End Function

  ''' <summary>
  ''' Inverse of MonthCode for the given side; a letter not in the table gives 0 because IndexOf
  ''' returns -1.
  ''' </summary>
  Public Function ExpirationMonth(ByVal [call] As Boolean, ByVal expireCode As Char) As Integer
    Const sCall As String = "ABCDEFGHIJKL"
    Const sPut As String = "MNOPQRSTUVWX"

    If [call] Then
      Return sCall.IndexOf(Char.ToUpper(expireCode)) + 1
    End If

    Return sPut.IndexOf(Char.ToUpper(expireCode)) + 1
  End Function

  ''' <summary>
  ''' Third Friday of the coded month; a letter that ExpirationMonth maps to 0 makes New Date throw.
  ''' </summary>
  Public Function ExpirationDate(ByVal [call] As Boolean, ByVal expireCode As Char, ByVal year As Integer) As Date
    Return MakeMonthThirdSaturday(New Date(year, ExpirationMonth([call], expireCode), 1))
  End Function

  ''' <summary>
  ''' The first Friday plus 14 days is the third Friday. Only a date equal to that day, at
  ''' midnight, counts as not weekly.
  ''' </summary>
  Public Function IsWeeklyOptionFromExpirationDate(ByVal dExpDate As Date) As Boolean
    Dim dMonthlyDate As Date
    Dim dTemp As Date

    dTemp = New Date(dExpDate.Year, dExpDate.Month, 1)
    While dTemp.DayOfWeek <> DayOfWeek.Friday
      dTemp = dTemp.AddDays(1)
    End While

    dTemp = dTemp.AddDays(14)
    dMonthlyDate = dTemp

    Return (Not Date.Compare(dExpDate, dMonthlyDate) = 0)
  End Function

  ''' <summary>
  ''' Picks the expiration as the first third Friday on or after dDate, moves it forward month by
  ''' month while it is within nOffsetToCurrentMonth days, then adds nMonthIncrement more months.
  ''' The strike comes from CalculateStrike, nInTheMoney increments from the base. Returns False and
  ''' leaves oContract untouched when the strike is zero or negative; otherwise oContract must
  ''' already exist, because only its Contract property is assigned.
  ''' </summary>
  Public Function BuildHistoricalContract(ByVal bCall As Boolean, ByVal bITM As Boolean, ByVal nOffsetToCurrentMonth As Integer, ByVal nInTheMoney As Integer, ByVal nMonthIncrement As Integer, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlerSymbol As String, ByRef oContract As IOptionContract) As Boolean
    Dim fStrike As Single
    Dim fIncrement As Single
    Dim dTemp As Date

    dDate = dDate.Date
    dTemp = MakeMonthThirdSaturday(dDate)
    ' On a day after this month's third Friday, next month's third Friday is used instead.
    If Date.Compare(dTemp, dDate) < 0 Then
      dTemp = MakeMonthThirdSaturday(dDate.AddMonths(1))
    End If
    ' With an offset of 7 and a third Friday 5 days away, 5 <= 7 moves the expiration to the next
    ' month. The loop repeats until the gap exceeds the offset, so a negative offset never moves
    ' it.
    While (dTemp - dDate).Days <= nOffsetToCurrentMonth
      dTemp = MakeMonthThirdSaturday(dTemp.AddMonths(1))
    End While
    ' AddMonths can land on a different weekday, so the third Friday is recomputed for the target
    ' month.
    dTemp = MakeMonthThirdSaturday(dTemp.AddMonths(nMonthIncrement))

    fStrike = CalculateStrike(bCall, bITM, fStockPrice, nInTheMoney, fIncrement)

    ' A call set many increments in the money can fall to zero or below, and that strike is
    ' rejected here.
    If fStrike <= 0 Then Return False
    oContract.Contract = BuildHistoricalContract(bCall, fStrike, dTemp, sUnderlerSymbol)

    Return True
  End Function

  ''' <summary>
  ''' Creates a synthetic contract with a unit of 100 and an OSI symbol built from the same fields,
  ''' so ParseOptionSymbolOSI can read the symbol back when the underlying has six characters or
  ''' fewer.
  ''' </summary>
  Private Function BuildHistoricalContract(ByVal bCall As Boolean, ByVal fStrike As Single, ByVal dExpDate As Date, ByVal sUnderlying As String) As IOption
    Dim oOption As IOption = New COption()

    With oOption
      .Call = bCall
      .ExpirationDate = dExpDate
      .StrikePrice = fStrike
      .Unit = 100
      .Symbol = BuildOptionSymbolOSI(bCall, sUnderlying, dExpDate, fStrike)
      .UnderlyingSymbol = sUnderlying
    End With

    Return oOption
  End Function

  ''' <summary>
  ''' Rebuilds both output lists from scratch, with one entry per monthly expiration keyed by its
  ''' third-Friday date and contracts in ascending strike order. Expirations start at the first
  ''' third Friday on or after the record's date; where they end depends on the mode and on whether
  ''' fPrice was given. Strikes center on fPrice, or on the record's close when fPrice is 0.
  ''' </summary>
  Public Sub BuildHistoricalOptionChain(ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByVal fPrice As Single, ByVal nITM As Integer, ByVal nOTM As Integer, ByRef oCallList As SortedList(Of Date, IOption()), ByRef oPutList As SortedList(Of Date, IOption()))
    Dim dExpDate As Date
    Dim oCallContracts() As IOption = Nothing
    Dim oPutContracts() As IOption = Nothing
    Dim dEndSymbolSaturday As Date

    oCallList = New SortedList(Of Date, IOption())
    oPutList = New SortedList(Of Date, IOption())

    dExpDate = MakeMonthThirdSaturday(oDp.Date(nRec))
    If Date.Compare(dExpDate, oDp.Date(nRec)) < 0 Then
      dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
    End If

    ' In first-trade and replay modes the chain reaches six months past the program clock, and
    ' with an explicit price six months past the first expiration. Otherwise it runs only up to
    ' the current date, which leaves both lists empty when the first expiration is later than
    ' today.
    If goGlobals.Mode = enuMode.enuFirstTradeMode OrElse goGlobals.Mode = enuMode.enuReplayMode Then
      dEndSymbolSaturday = MakeMonthThirdSaturday(goGlobals.OT_Now().AddMonths(6))
    ElseIf fPrice <> 0 Then
      dEndSymbolSaturday = MakeMonthThirdSaturday(dExpDate.AddMonths(6))
    Else
      dEndSymbolSaturday = Now
    End If

    While Date.Compare(dExpDate, dEndSymbolSaturday.Date) <= 0
      AddHistoricalContractsToChain(dExpDate, oDp.Symbol, nITM, nOTM, If(fPrice <> 0, fPrice, oDp.Close(nRec)), oCallContracts, oPutContracts)

      ' Expirations whose arrays came back empty are left out rather than stored as empty arrays.
      If Not oCallContracts Is Nothing AndAlso oCallContracts.Length > 0 Then
        oCallList.Add(dExpDate, oCallContracts)
      End If

      If Not oPutContracts Is Nothing AndAlso oPutContracts.Length > 0 Then
        oPutList.Add(dExpDate, oPutContracts)
      End If

      ' Each pass moves to a new month, so SortedList.Add never meets a duplicate key.
      dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
    End While
  End Sub

  ''' <summary>
  ''' Fills up to nITM+nOTM+1 strikes per side, one increment apart. Calls use a base rounded down
  ''' to the increment and run from nITM steps below it to nOTM steps above; puts use a base rounded
  ''' up and run from nOTM steps below to nITM steps above, so both arrays ascend in strike. With a
  ''' stock at 47.3 (increment 2.5) and 2 strikes each way, calls run 40 to 50 and puts 42.5 to
  ''' 52.5.
  ''' </summary>
  Private Sub AddHistoricalContractsToChain(ByVal dExpDate As Date, ByVal sUnderlying As String, ByVal nITM As Integer, ByVal nOTM As Integer, ByVal fStock As Single, ByRef oCallContracts() As IOption, ByRef oPutContracts() As IOption)
    Dim fStrike As Single
    Dim sCallCode As String
    Dim fStrikeBase As Single
    Dim fIncrement As Single
    Dim bUseWeeklyOptions As Boolean
    Dim nIndex As Integer
    Dim nCallIndex As Integer
    Dim nPutIndex As Integer

    ' ReDim with upper bound nITM+nOTM gives that many elements plus one, one per strike index.
    ReDim oCallContracts(nITM + nOTM)
    ReDim oPutContracts(nITM + nOTM)

    CalculateBaseStrikeAndIncrement(fStock, True, True, fStrikeBase, fIncrement)
    nIndex = nITM
    While nIndex >= -nOTM
      fStrike = fStrikeBase - (fIncrement * nIndex)
      ' Non-positive strikes are skipped, so low-priced stocks can fill fewer slots than were
      ' allocated.
      If fStrike > 0 Then
        oCallContracts(nCallIndex) = BuildHistoricalContract(True, fStrike, dExpDate, sUnderlying)
        nCallIndex += 1
      End If
      nIndex = nIndex - 1
    End While

    CalculateBaseStrikeAndIncrement(fStock, False, True, fStrikeBase, fIncrement)
    nIndex = -nOTM
    While nIndex <= nITM
      fStrike = fStrikeBase + (fIncrement * nIndex)
      If fStrike > 0 Then
        oPutContracts(nPutIndex) = BuildHistoricalContract(False, fStrike, dExpDate, sUnderlying)
        nPutIndex += 1
      End If
      nIndex = nIndex + 1
    End While

    ' Trims unused slots. If none were filled, ReDim Preserve to -1 leaves an empty array, which
    ' BuildHistoricalOptionChain then leaves out.
    If nCallIndex < oCallContracts.Length Then
      ReDim Preserve oCallContracts(nCallIndex - 1)
    End If
    If nPutIndex < oPutContracts.Length Then
      ReDim Preserve oPutContracts(nPutIndex - 1)
    End If
  End Sub

  ''' <summary>
  ''' Moves nInTheMoney increments from the base toward in the money: down for calls and up for
  ''' puts, so a negative count moves out of the money. fIncrement returns the step that was used.
  ''' </summary>
  Private Function CalculateStrike(ByVal bCall As Boolean, ByVal bITM As Boolean, ByVal fStock As Single, ByVal nInTheMoney As Integer, ByRef fIncrement As Single) As Single
    Dim fStrike As Single
    Dim fStrikeBase As Single

    CalculateBaseStrikeAndIncrement(fStock, bCall, bITM, fStrikeBase, fIncrement)
    If bCall Then
      fStrike = fStrikeBase - (fIncrement * nInTheMoney)
    Else
      fStrike = fStrikeBase + (fIncrement * nInTheMoney)
    End If

    Return fStrike
  End Function

  ''' <summary>
  ''' Chooses the step from mafChainIncrement nearest 5% of the stock price and rounds the price to
  ''' that step: down for in-the-money calls and out-of-the-money puts, up for the other two cases.
  ''' For 47.3, 5% is 2.365, the nearest step is 2.5, and the base is 45 or 47.5. A price already on
  ''' a step is its own base, and a price of zero or less returns zeros.
  ''' </summary>
  Public Sub CalculateBaseStrikeAndIncrement(ByVal fStock As Single, ByVal bCall As Boolean, ByVal bITM As Boolean, ByRef fBaseStrike As Single, ByRef fIncrement As Single)
    Dim fTargetIncrement As Single
    Dim nIncIndex As Integer = 0
    Dim i As Integer
    Dim fDifference As Single = Single.MaxValue

    If fStock <= 0.0! Then
      fBaseStrike = 0.0!
      fIncrement = 0.0!
      Exit Sub
    End If

    fTargetIncrement = fStock * 0.05

    For i = 0 To mafChainIncrement.Length - 1
      If Math.Abs(fTargetIncrement - mafChainIncrement(i)) < fDifference Then
        fDifference = Math.Abs(fTargetIncrement - mafChainIncrement(i))
        nIncIndex = i
      End If
    Next

    fIncrement = mafChainIncrement(nIncIndex)
    ' With a step of 0.1, a stock at 0.05 would round down to a base of 0, so the raw 5% value,
    ' 0.0025, becomes the step.
    If nIncIndex = 0 AndAlso fStock < fIncrement Then
      fIncrement = fTargetIncrement
    End If

    If fStock Mod fIncrement = 0.0! Then
      fBaseStrike = fStock
    Else
      If bITM Then
        If bCall Then fBaseStrike = Math.Floor(fStock / fIncrement) * fIncrement Else _
          fBaseStrike = Math.Ceiling(fStock / fIncrement) * fIncrement
      Else
        If bCall Then
          fBaseStrike = Math.Ceiling(fStock / fIncrement) * fIncrement
        Else
          fBaseStrike = Math.Floor(fStock / fIncrement) * fIncrement
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Computes the target expiration the way BuildHistoricalContract does, except that the
  ''' near-month offset can skip only one month. Returns True when that target is earlier than the
  ''' first expiration already in the chain. Otherwise it steps back a month at a time until it
  ''' reaches dFirstDateInChain, adding the number of steps to nNewMonthIncrement, which is not
  ''' reset on entry.
  ''' </summary>
  Public Function NeedToBuildHistorialChain(ByVal dDate As Date, ByVal nOffsetToCurrentMonth As Integer, ByVal nMonthIncrement As Integer, ByVal dFirstDateInChain As Date, ByRef nNewMonthIncrement As Integer) As Boolean
    Dim dTemp As Date
    Dim nIncrement As Integer

    dDate = dDate.Date
    dTemp = MakeMonthThirdSaturday(dDate)

    If Date.Compare(dTemp, dDate) < 0 Then
      dTemp = MakeMonthThirdSaturday(dDate.AddMonths(1))
    End If

    If (dTemp - dDate).Days <= nOffsetToCurrentMonth Then
      nIncrement = 1 + nMonthIncrement
    Else
      nIncrement = nMonthIncrement
    End If
    dTemp = MakeMonthThirdSaturday(dTemp.AddMonths(nIncrement))

    If Date.Compare(dTemp, dFirstDateInChain.Date) < 0 Then
      Return True
    End If

    ' dFirstDateInChain must be a third Friday on or before the target, because the loop ends only
    ' on an exact date match.
    While Not Date.Compare(dTemp, dFirstDateInChain.Date) = 0
      dTemp = MakeMonthThirdSaturday(dTemp.AddMonths(-1))
      nNewMonthIncrement += 1
    End While

    Return False
  End Function

  ''' <summary>
  ''' Both overloads forward to PositionValueToPriceV2 with historical pricing, no IV multiplier and
  ''' the record's close as the underlier price; this one discards the direction flag.
  ''' </summary>
  Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, ByVal colPositions As List(Of CPositionInfo), ByVal oDailyDP As CNSDPBase, ByVal nDailyRec As Integer, ByVal fPZero As Single, ByVal bExact As Boolean, ByRef fPrice As Single) As Boolean

    Return PositionValueToPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, bExact, fPrice, Nothing)

  End Function

  Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPZero As Single, ByVal bExact As Boolean, ByRef fPrice As Single, ByRef bDirection As Boolean) As Boolean

    ' Passing Nothing as the target date makes V2 use the daily record's own date.
    Return PositionValueToPriceV2(fTargetPositionValue, Nothing, colPositions, oDP, nRec, fPZero, bExact, True, 0, Nothing, oDP.Close(nRec), 0, fPrice, bDirection)

  End Function

  ''' <summary>
  ''' Finds an underlying price near fPZero at which the position is worth fTargetPositionValue on
  ''' dTargetDate. It first brackets the target with one price whose value is at or above it and one
  ''' whose value is at or below it, each as close to fPZero as was found, then bisects between the
  ''' two. Returns False when no daily record matches or no bracket is found, except for the limit
  ''' checks allowed when bExact is False.
  ''' </summary>
  Public Function PositionValueToPriceV2(ByVal fTargetPositionValue As Single, ByVal dTargetDate As Date, ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPZero As Single, ByVal bExact As Boolean, ByVal bHistorical As Boolean,
                                         ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, ByVal fCommissions As Single,
                                         ByRef fPrice As Single, ByRef bDirection As Boolean) As Boolean
    Dim oDP1 As CNSDPBase
    Dim fPosValue As Double
    Dim fPosValue2 As Double
    Dim fTPlusZeroHigh As Double
    Dim fTPlusZeroLow As Double
    Dim fPriceHigh As Single
    Dim fPriceLow As Single
    Dim fPriceFactor As Single = 0.1
    Dim fPositionATR As Single
    Dim fDeltaATR As Single
    Dim fPriceHigh2 As Single
    Dim fPriceLow2 As Single
    Dim nPosIterations As Integer
    Dim bHighFound As Boolean
    Dim bLowFound As Boolean
    Dim fTickSize As Single
    Dim fATRAccuracy As Single
    Dim nums As Integer
    Dim fPriceNWay As Single
    Dim bContinue As Boolean
    Dim i As Integer
    Dim nDailyRec As Integer

    'USE DAILY PRICE IF AVAILABLE
    If oDP.Periodicity = enuPeriodicity.enuFDS_CONTINUOUS AndAlso oDP.Compression = 1 Then
      oDP1 = oDP
      nDailyRec = nRec
    Else
      ' Other periodicities are mapped to the daily series by date, and the ATR and valuation date
      ' come from that daily record.
      oDP1 = CType(oDP.GetDP(enuDPConfirmation.enuFDS_CONTINOUS_UNCONFIRMED, enuPeriodicity.enuFDS_CONTINUOUS, 1), CNSDPBase)
      nDailyRec = oDP1.FindRecordByDate(oDP.Date(nRec))
      If nDailyRec < 0 Then
        Return False
      End If
    End If

    fPositionATR = oDP1.ATR(nDailyRec)

    ' Comparing with Nothing tests for the default Date, which the shorter overloads pass.
    If Date.Compare(dTargetDate, Nothing) = 0 Then
      dTargetDate = oDP1.Date(nDailyRec)
    End If

    ' The search distance grows by 0.1, 0.2, 0.4 and so on ATRs, so after n passes it is
    ' ATR*0.1*(2^n-1); with an ATR of 2 the bands are 0.2, 0.6 and 1.4 each side. The loop stops
    ' once both brackets are found, once the distance reaches fPZero, or after 10 passes.
    Do
      fDeltaATR += (fPositionATR * fPriceFactor)
      fPriceFactor *= 2
      fPriceHigh = fPZero + fDeltaATR
      fPriceLow = fPZero - fDeltaATR
      ' Probe prices below zero are clamped to zero.
      If fPriceLow < 0 Then
        fPriceLow = 0
      End If

      nPosIterations = nPosIterations + 1

      fPosValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                  oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceHigh, fCommissions)

      fPosValue2 = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                  oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceLow, fCommissions)


      ' Either probe can update either bracket. Here 'high' and 'low' refer to the position value
      ' relative to the target, not to the price.
      SelectPrice(fTargetPositionValue, colPositions, oDP1, nDailyRec, dTargetDate, fPZero, fPriceHigh, bHistorical,
                   fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions,
                   bHighFound, fPriceHigh2, fTPlusZeroHigh, bLowFound, fPriceLow2, fTPlusZeroLow)

      SelectPrice(fTargetPositionValue, colPositions, oDP1, nDailyRec, dTargetDate, fPZero, fPriceLow, bHistorical,
                  fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions,
                  bHighFound, fPriceHigh2, fTPlusZeroHigh, bLowFound, fPriceLow2, fTPlusZeroLow)

    Loop While (Not bLowFound OrElse Not bHighFound) AndAlso fDeltaATR < fPZero AndAlso nPosIterations < 10

    ' First fallback: probe at each option strike in the position.
    If Not bLowFound OrElse Not bHighFound Then
      For i = 0 To colPositions.Count() - 1
        If colPositions(i).SymbolType = enuSymbolType.enuOption Then
          fPriceHigh = colPositions(i).Contract.StrikePrice

          fPosValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                      oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceHigh, fCommissions)

          SelectPrice(fTargetPositionValue, colPositions, oDP1, nDailyRec, dTargetDate, fPZero, fPriceHigh, bHistorical,
                      fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions,
                      bHighFound, fPriceHigh2, fTPlusZeroHigh, bLowFound, fPriceLow2, fTPlusZeroLow)
        End If

      Next
    End If

    'IF NECESSARY ADJUST THE PRICES UP OR DOWN TO FIND THE GIVEN POSITION VALUE
    If Not bLowFound OrElse Not bHighFound Then
      ' Second fallback: probe 10% to 100% above and below fPZero in 10% steps; the lowest probe
      ' is a price of zero.
      For i = 1 To 10
        fPriceHigh = fPZero * (1 + (i / 10.0!))
        fPosValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                    oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceHigh, fCommissions)
        SelectPrice(fTargetPositionValue, colPositions, oDP1, nDailyRec, dTargetDate, fPZero, fPriceHigh, bHistorical,
                    fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions,
                    bHighFound, fPriceHigh2, fTPlusZeroHigh, bLowFound, fPriceLow2, fTPlusZeroLow)

        fPriceHigh = fPZero * (1 - (i / 10.0!))
        fPosValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                    oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceHigh, fCommissions)
        SelectPrice(fTargetPositionValue, colPositions, oDP1, nDailyRec, dTargetDate, fPZero, fPriceHigh, bHistorical,
                    fIVMultiplier, dMultiplierDate, fPriceUnderlier, fCommissions,
                    bHighFound, fPriceHigh2, fTPlusZeroHigh, bLowFound, fPriceLow2, fTPlusZeroLow)
      Next
    End If

    If Not bLowFound OrElse Not bHighFound Then
      If Not bExact Then
        ' IF NO PRICE FOUND, SEE IF LIMIT FORCED

        ' Check upside limit
        fPosValue = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                    oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, 2 * fPZero, fCommissions)
        ' A relative error below 0.1% counts as a match, and a zero target never matches here.
        ' fTPlusZeroLow is still 0 unless a low-side value was found.
        If fTargetPositionValue <> 0 AndAlso Math.Abs(fPosValue - fTargetPositionValue) / Math.Abs(fTargetPositionValue) < 0.001 Then
          fPrice = 2 * fPZero
          bDirection = fPosValue > fTPlusZeroLow
          ' is true for calls, false for puts
          Return True
        End If

        ' Check downside limit
        fPosValue2 = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                     oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, 0, fCommissions)
        If fTargetPositionValue <> 0 AndAlso Math.Abs(fPosValue2 - fTargetPositionValue) / Math.Abs(fTargetPositionValue) < 0.001 Then
          fPrice = 0
          bDirection = fPosValue2 < fTPlusZeroHigh
          ' is true for calls, false for puts
          Return True
        End If
      End If

      fPrice = 0
      Return False
    End If

    ' Bisection stops when the bracket is narrower than half a tick, or than one ATR when the
    ' series has no tick size.
    If oDP1.TickSize > 0 Then
      fTickSize = oDP1.TickSize / 2
    Else
      fTickSize = fPositionATR
    End If

    ' Halves the bracket up to 20 times, each time keeping the half whose ends still straddle the
    ' target. With a bracket of 90 to 110 and the value at 100 below the target, the low end moves
    ' to 100.
    Do
      nums += 1
      fPriceNWay = ((fPriceHigh2 - fPriceLow2) / 2) + fPriceLow2
      If bHistorical Then
        fPosValue2 = CTradeStats.PositionValue(colPositions, oDP1, oDP1.Date(nDailyRec), dTargetDate, fPriceNWay)
      Else
        fPosValue2 = CTradeStats.PositionValueWithIV(colPositions, nDailyRec, fIVMultiplier,
                                                    oDP1.Date(nDailyRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPriceNWay, fCommissions)
      End If

      If fTargetPositionValue >= fPosValue2 Then
        fPriceLow2 = fPriceNWay
      Else
        fPriceHigh2 = fPriceNWay
      End If

      bContinue = (Math.Abs(fPriceHigh2 - fPriceLow2) >= fTickSize) AndAlso (nums < 20)

    Loop While bContinue

    fPrice = fPriceNWay
    ' True when the value rises with price, because fPriceHigh2 is the end whose value is at or
    ' above the target.
    bDirection = fPriceHigh2 > fPriceLow2

    Return True

  End Function

  ''' <summary>
  ''' Values the position at fPrice and offers it as a candidate: to the high bracket when the value
  ''' is at or above the target, otherwise to the low bracket when it is at or below. An existing
  ''' candidate is replaced only if fPrice is closer to fPZero. A value equal to the target that
  ''' loses the high test can still enter the low bracket.
  ''' </summary>
  Private Sub SelectPrice(ByVal fTargetPositionValue As Single, ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dTargetDate As Date, ByVal fPZero As Single, ByVal fPrice As Single, ByVal bHistorical As Boolean, ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, ByVal fCommissions As Single,
                          ByRef bHighFound As Boolean, ByRef fPriceOfHighValue As Single, ByRef dPositionValueHigh As Double, ByRef bLowFound As Boolean, ByRef fPriceOfLowValue As Single, ByRef dPositionValueLow As Double)
    Dim dPositionValue As Double

    ' bHistorical chooses data-series pricing over IV-multiplier pricing, and the bisection in
    ' PositionValueToPriceV2 makes the same choice.
    If bHistorical Then
      dPositionValue = CTradeStats.PositionValue(colPositions, oDP, oDP.Date(nRec), dTargetDate, fPrice)
    Else
      dPositionValue = CTradeStats.PositionValueWithIV(colPositions, nRec, fIVMultiplier,
                                                        oDP.Date(nRec), dTargetDate, dMultiplierDate, fPriceUnderlier, fPrice, fCommissions)
    End If


    'SEE WHICH IF ANY PRICE IS CONTENDER AS POSITION VALUE TARGET CLOSEST TO T+0 PRICE
    If dPositionValue >= fTargetPositionValue AndAlso (Not bHighFound OrElse Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfHighValue - fPZero)) Then
      fPriceOfHighValue = fPrice
      dPositionValueHigh = dPositionValue
      bHighFound = True
    ElseIf dPositionValue <= fTargetPositionValue AndAlso (Not bLowFound OrElse Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfLowValue - fPZero)) Then
      fPriceOfLowValue = fPrice
      dPositionValueLow = dPositionValue
      bLowFound = True
    End If
  End Sub

  ''' <summary>
  ''' Builds the optional underlying, C or P, the strike, two spaces, then the month and day for
  ''' weekly expirations or the month and two-digit year for monthly ones. ', ' and the four-digit
  ''' year are appended when the expiration falls in a later year than the program clock. Only OSI
  ''' symbols are understood; any other symbol gives an empty string.
  ''' </summary>
  Public Function OptionContractDescriptionShort(ByVal sContractSymbol As String, Optional ByVal bIncludeUnderlyingSymbol As Boolean = True, Optional ByVal bDisplayYear As Boolean = True) As String
    Dim sDescriptor As String = String.Empty
    Dim sUnderlyingSymbol As String = String.Empty
    Dim bCall As Boolean
    Dim fStrikePrice As Single
    Dim dExpDate As Date
    Dim bIsWeekly As Boolean

    If ParseOptionSymbolOSI(sContractSymbol, bCall, sUnderlyingSymbol, dExpDate, fStrikePrice) Then
      bIsWeekly = IsWeeklyOptionFromExpirationDate(dExpDate)
      sDescriptor = TIIf(bIncludeUnderlyingSymbol, sUnderlyingSymbol & " ", "") & TIIf(bCall, "C", "P") & " " & fStrikePrice.ToString & "  " & TIIf(bIsWeekly, dExpDate.ToString("MMM dd"), GetOptionExpDateInMonthYear(dExpDate))
      If bDisplayYear AndAlso dExpDate.Year > goGlobals.OT_Now().Year Then
        sDescriptor &= ", " & dExpDate.Year.ToString
      End If
    End If

    Return sDescriptor
  End Function

  ''' <summary>
  ''' Both dates are at midnight, so the day count is whole before it is passed on.
  ''' </summary>
  Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal dExpiration As Date, ByVal dStartDate As Date, ByRef d1 As Double) As Boolean
    Dim nNumDaysToExp As Integer
    Dim dYearsToExp As Double

    nNumDaysToExp = (dExpiration.Date - dStartDate.Date).TotalDays

    Return OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1)
  End Function

  ''' <summary>
  ''' Black-Scholes d1 on a 360-day year: (ln(S/K) + (r + vol^2/2)T) / (vol*sqrt(T)). For S = K =
  ''' 100, r = 0, vol = 0.2 and 360 days, T = 1 and d1 = 0.1. Returns False when S/K is zero or
  ''' negative.
  ''' </summary>
  Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal nNumDaysToExp As Integer, ByRef d1 As Double) As Boolean
    Dim dYearsToExp As Double

    If (fStockPrice / fStrikePrice) <= 0 Then
      Return False
    End If

    ' Days are divided by 360, not 365, so 90 days is 0.25 years.
    dYearsToExp = nNumDaysToExp / 360

    d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * dYearsToExp) / (fVolatility * Math.Sqrt(dYearsToExp))

    Return True
  End Function

  Public Function CalculateOptionValue(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal dStartDate As Date, ByVal dExpirationDate As Date, ByRef fOptionValue As Single) As Boolean
    Dim nDaysToExp As Integer

    nDaysToExp = dExpirationDate.Date.Subtract(dStartDate.Date).TotalDays

    Return CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaysToExp, fOptionValue)
  End Function

  Public Function CalculateOptionValue(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, _
                                       ByVal fInterestRate As Single, ByVal fVolatility As Double, _
                                       ByVal nNumDaystoExp As Integer, ByRef fOptionValue As Single) As Boolean
    Dim dYearsToExp As Double

    ' The day count is divided as Single, so 90 days reach the core formula as 0.25 years.
    Return CalculateOptionValueYearsToExp(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaystoExp / 360.0!, fOptionValue)

  End Function

  ''' <summary>
  ''' Double-input variant that routes through the Double core, with the day count converted the
  ''' same way.
  ''' </summary>
  Public Function CalculateOptionValueDouble(ByVal bCall As Boolean, ByVal fStockPrice As Double, ByVal fStrikePrice As Double, _
                                             ByVal fInterestRate As Double, ByVal fVolatility As Double, _
                                             ByVal nNumDaystoExp As Integer, ByRef fOptionValue As Double) As Boolean

    Return CalculateOptionValueYearsToExpDouble(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaystoExp / 360.0!, fOptionValue)
  End Function



  ''' <summary>
  ''' Black-Scholes value with edge cases for time to expiry. At zero years it returns the intrinsic
  ''' difference without first flooring it at zero; for a non-positive stock price it stays 0; and
  ''' at the end any result below 1e-7 is raised to 1e-7. Example: a call with S = K = 100, r = 0,
  ''' vol = 0.2 and one year gives d1 = 0.1, d2 = -0.1 and 100*(0.5398-0.4602), about 7.97.
  ''' </summary>
  Public Function CalculateOptionValueYearsToExp(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, _
                                                 ByVal fInterestRate As Single, ByVal fVolatility As Double, _
                                                 ByVal fYearsToExp As Single, ByRef fOptionValue As Single) As Boolean
    Dim dDeltaATR As Double
    Dim dFinalVolatility As Double
    Dim dDifferencePoints As Double
    Dim dPriceVariation As Double
    Dim dBeginATR As Double
    Dim dFinalATR As Double
    Dim dVarianceFactor As Double
    Dim dDaysVariance As Double
    Dim dStandardDeviation As Double
    Dim dBeginDays As Double
    Dim fStock As Single
    Dim dEndDays As Double
    Dim fStockVariance As Single
    Dim fStockStdDeviantion As Single
    Dim nDays As Integer
    Dim dD1 As Double
    Dim dD2 As Double

    fOptionValue = 0
    If fYearsToExp = 0 Then
      fOptionValue = IIf(bCall, fStockPrice - fStrikePrice, fStrikePrice - fStockPrice)
    ElseIf fStockPrice > 0 Then
      dD1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * fYearsToExp) / (fVolatility * Math.Sqrt(fYearsToExp))
      Dim fsqrt As Double = Math.Sqrt(fYearsToExp)
      ' Negative years make the square root NaN; that case prices at 0, and the floor below then
      ' applies.
      If Not Double.IsNaN(fsqrt) Then
        dD2 = dD1 - fVolatility * fsqrt


        Try
          If bCall Then
            fOptionValue = fStockPrice * NormDist(dD1) - Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(dD2)
          Else
            fOptionValue = Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(-dD2) - fStockPrice * NormDist(-dD1)
          End If
        Catch ex As Exception
          fOptionValue = 0
          Return False
        End Try
      Else
        fOptionValue = 0
      End If
    End If

    ' The clamp keeps every value this method returns with True strictly positive, including
    ' out-of-the-money intrinsic values at expiry.
    If fOptionValue < 0.0000001 Then
      fOptionValue = 0.0000001
    End If

    Return True

  End Function

  ''' <summary>
  ''' Same steps as CalculateOptionValueYearsToExp in Double, except that each result passes through
  ''' CSng, so it carries only Single precision.
  ''' </summary>
  Public Function CalculateOptionValueYearsToExpDouble(ByVal bCall As Boolean, ByVal fStockPrice As Double, ByVal fStrikePrice As Double, _
                                           ByVal fInterestRate As Double, ByVal fVolatility As Double, _
                                           ByVal fYearsToExp As Double, ByRef fOptionValue As Double) As Boolean

    fOptionValue = 0
    If fYearsToExp = 0 Then
      fOptionValue = IIf(bCall, fStockPrice - fStrikePrice, fStrikePrice - fStockPrice)
    ElseIf fStockPrice > 0 Then
      Dim dD1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * fYearsToExp) / (fVolatility * Math.Sqrt(fYearsToExp))
      Dim fsqrt As Double = Math.Sqrt(fYearsToExp)
      If Not Double.IsNaN(fsqrt) Then
        Dim dD2 As Double = dD1 - fVolatility * fsqrt

        Try
          If bCall Then
            fOptionValue = CSng((fStockPrice * NormDist(dD1)) - (Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(dD2)))
          Else
            fOptionValue = CSng((Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(-dD2)) - (fStockPrice * NormDist(-dD1)))
          End If
        Catch ex As Exception
          fOptionValue = 0
          Return False
        End Try
      Else
        fOptionValue = 0
      End If
    End If

    If fOptionValue < 0.0000001 Then
      fOptionValue = 0.0000001
    End If

    Return True

  End Function

  ''' <summary>
  ''' Intrinsic value never below zero, unlike the zero-years branch of the pricing functions, which
  ''' can go negative before its floor.
  ''' </summary>
  Public Function OptionValueatExpiration(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByRef fOptionValue As Single) As Boolean
    If bCall Then
      fOptionValue = System.Math.Max(fStockPrice - fStrikePrice, 0)
    Else
      fOptionValue = System.Math.Max(fStrikePrice - fStockPrice, 0)
    End If
    Return True
  End Function

  Public Function OptionCalculateDelta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, _
                                       ByVal fInterestRate As Single, ByVal fVolatility As Double, _
                                       ByVal dExpirationDate As Date, ByVal dStartDate As Date, _
                                       ByRef dDelta As Double) As Boolean
    Dim nDaysToExp As Integer

    nDaysToExp = dExpirationDate.Date.Subtract(dStartDate.Date).TotalDays

    Return OptionCalculateDelta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaysToExp, dDelta)
  End Function

  ''' <summary>
  ''' Call delta is N(d1) and put delta is -N(-d1), which equals N(d1)-1; with d1 = 0.1 these are
  ''' about 0.54 and -0.46. Returns False when d1 cannot be computed.
  ''' </summary>
  Public Function OptionCalculateDelta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, _
                                       ByVal fInterestRate As Single, ByVal fVolatility As Double, _
                                       ByVal nNumDaysToExp As Integer, ByRef dDelta As Double) As Boolean
    Dim d1 As Double

    If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then
      Return False
    End If

    If bCall Then
      dDelta = NormDist(d1)
    Else
      dDelta = -NormDist(-d1)
    End If
    Return True
  End Function

  Public Function OptionCalculateVega(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal dExpirationDate As Date, ByVal dStartDate As Date, ByRef fVega As Single) As Boolean
    Dim nDaysToExp As Integer

    nDaysToExp = dExpirationDate.Date.Subtract(dStartDate.Date).TotalDays
    Return OptionCalculateVega(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaysToExp, fVega)
  End Function

  ''' <summary>
  ''' Vega is S*sqrt(T)*phi(d1), the value change for a change of 1.0 in volatility. At S = 100, T =
  ''' 1 and d1 = 0.1 it is about 39.7, so a 0.01 volatility move shifts the price by about 0.40.
  ''' </summary>
  Public Function OptionCalculateVega(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal nNumDaysToExp As Integer, ByRef fVega As Single) As Boolean
    Dim dD1 As Double
    Dim dYearsToExp As Double

    dYearsToExp = nNumDaysToExp / 360


    If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, dD1) Then
      Return False
    End If

    fVega = fStockPrice * Math.Sqrt(dYearsToExp) * Math.Exp(-0.5 * dD1 * dD1) * ONEOVERTWOPI

    Return True
  End Function

  Public Function OptionCalculateTheta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal dExpirationDate As Date, ByVal dStartDate As Date, ByRef fTheta As Single) As Boolean
    Dim nDaysToExp As Integer

    nDaysToExp = dExpirationDate.Date.Subtract(dStartDate.Date).TotalDays

    Return OptionCalculateTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaysToExp, fTheta)
  End Function

  Public Function OptionCalculateTheta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, _
                                       ByVal nNumDaysToExp As Integer, ByRef fTheta As Single) As Boolean

    Dim dD1 As Double
    Dim dD2 As Double
    Dim dYearsToExp As Double

    dYearsToExp = nNumDaysToExp / 360

    'D1 =LN(H14/B3)+(B5+(B9^2)/2)*B1)/(B9*(B1)^0.5)
    'D2 = D1 - ($B$9 * SQRT($B$1))
    If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, dD1) Then
      Return False
    End If

    dD2 = dD1 - (fVolatility * Math.Sqrt(dYearsToExp))


    'IF (call,(-0.5*(H14*H9*Normal(H15)/SQRT($B$1))-($B$5*H29*EXP(-$B$5*$B$1)*Normal(H29))),
    'if (put,((-0.5*$H$14*$H$9*Normal($H$29)/SQRT($B$1))+$B$5*$H$29*EXP(-$B$5*$B$1)*Normal(-$H$29))
    If bCall Then
      ' The first term is decay driven by volatility; the rate term is subtracted for calls and
      ' added for puts.
      fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * dD1 * dD1) * ONEOVERTWOPI / Math.Sqrt(dYearsToExp) - fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * dYearsToExp) * NormDist(dD2)
    Else
      fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * dD1 * dD1) * ONEOVERTWOPI / Math.Sqrt(dYearsToExp) + fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * dYearsToExp) * NormDist(-dD2)
    End If

    ' Annual theta divided by 360 gives the value lost per day. With S = 100, vol = 0.2, r = 0 and
    ' d1 = 0.1 over one year, -3.97 becomes about -0.011.
    fTheta /= 360.0!

    Return True

  End Function

  ''' <summary>
  ''' TimeSpan.Days truncates partial days, but both ends are at midnight here.
  ''' </summary>
  Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef fDelta As Single, ByRef fGamma As Single, ByRef fTheta As Single) As Boolean
    Dim nDaysToExp As Integer

    nDaysToExp = ((dEndDate.Date - dStartDate.Date).Days)

    Return OptionCalculateDeltaGammaTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaysToExp, fDelta, fGamma, fTheta)
  End Function

  ''' <summary>
  ''' Combines the delta and theta formulas above with gamma, all sharing one d1; time in years is
  ''' held as Single here.
  ''' </summary>
  Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVolatility As Double, ByVal nNumDaysToExp As Integer, ByRef fDelta As Single, ByRef fGamma As Single, ByRef fTheta As Single) As Boolean
    Dim dD1 As Double
    Dim dD2 As Double
    Dim fYearsToExp As Single

    fYearsToExp = nNumDaysToExp / 360

    If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, dD1) Then
      Return False
    End If

    dD2 = dD1 - (fVolatility * Math.Sqrt(fYearsToExp))

    If bCall Then
      fDelta = NormDist(dD1)

      fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * dD1 * dD1) * ONEOVERTWOPI / Math.Sqrt(fYearsToExp) - fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fYearsToExp) * NormDist(dD2)
    Else
      fDelta = -NormDist(-dD1)

      fTheta = -0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * dD1 * dD1) * ONEOVERTWOPI / Math.Sqrt(fYearsToExp) + fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fYearsToExp) * NormDist(-dD2)

    End If

    ' Gamma is phi(d1)/(S*vol*sqrt(T)); for S = 100, vol = 0.2, T = 1 and d1 = 0.1 it is about
    ' 0.0198.
    fGamma = Math.Exp(-0.5 * dD1 * dD1) / (fStockPrice * fVolatility * SQRT2Pi * Math.Sqrt(fYearsToExp))
    fTheta = fTheta / 360.0!

    Return True

  End Function

  ''' <summary>
  ''' Rejects a non-positive stock price or a negative time to expiry, then computes d1 inline
  ''' instead of through OptionCalculateParameterD1.
  ''' </summary>
  Public Function OptionCalculateGamma(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single, ByVal fInterestRate As Single, ByVal fVol As Double, ByVal nNumDaysToExp As Integer, ByRef fGamma As Single) As Boolean
    Dim dD1 As Double
    Dim fYearsToExp As Single

    If fStockPrice <= 0! Then
      Return False
    End If

    fYearsToExp = nNumDaysToExp / 360

    If fYearsToExp < 0 Then
      Return False
    End If

    dD1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVol * fVol) * fYearsToExp) / (fVol * Math.Sqrt(fYearsToExp))

    fGamma = Math.Exp(-0.5 * dD1 * dD1) / (fStockPrice * fVol * SQRT2Pi * Math.Sqrt(fYearsToExp))

    Return True
  End Function

  Public Function OptionCalculateGamma(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrikePrice As Single,
                                       ByVal fInterestRate As Single, ByVal fVol As Double,
                                       ByVal dExpDate As Date, ByVal dStartDate As Date, ByRef fGamma As Single) As Boolean
    Dim nNumDaysToExp As Integer
    Dim dd1 As Double
    Dim dyearsToEXp As Double

    nNumDaysToExp = (dExpDate.Date - dStartDate.Date).TotalDays

    Return OptionCalculateGamma(bCall, fStockPrice, fStrikePrice, fInterestRate, fVol, nNumDaysToExp, fGamma)

  End Function

  Public Function GetOptionExpDateInMonthYear(ByVal dExpDate As Date) As String
    Dim sExpDate As String

    sExpDate = ""
    ' Fixed English month plus the last two digits of the four-digit year, so March in a year
    ' ending in 07 gives 'Mar 07'.
    sExpDate = masMonths(dExpDate.Month - 1) + " " + dExpDate.Year.ToString.Substring(2)
    Return sExpDate
  End Function

  ''' <summary>
  ''' Estimates volatility from a fitted skew curve. Moneyness m = ln(S/K)/sqrt(T), sign-flipped for
  ''' puts, and raw IV = A*m^2 + B*m + C + D*T + E*m*T. The result blends toward fIVAvg in
  ''' proportion to time as T*avg + (1-T)*IV, and beyond 360 days it is fIVAvg alone. With T = 0.5,
  ''' an average of 0.30 and a raw value of 0.20, the result is 0.25.
  ''' </summary>
  Public Function ImpliedVolatility(ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Single, _
                                    ByVal fIVA As Single, ByVal fIVB As Single, ByVal fIVC As Single, ByVal fIVD As Single, ByVal fIVE As Single, _
                                    ByVal fIVAvg As Single) As Single
    Dim dYearsToExp As Single
    Dim fIV As Double
    Dim fLogNStrike As Double
    Dim dIVTemp As Double
    Dim fImpliedVolatility As Single


    If nNumDaysToExp > 360 Then
      Return fIVAvg
    End If

    dYearsToExp = nNumDaysToExp / 360

    fLogNStrike = Math.Log(fStockPrice / fStrikePrice)
    fLogNStrike /= Math.Sqrt(dYearsToExp)

    If Not bCall Then
      fLogNStrike = -1! * fLogNStrike
    End If

    fIV = (fIVA * fLogNStrike * fLogNStrike)
    fIV += (fIVB * fLogNStrike)
    fIV += fIVC
    fIV += (fIVD * dYearsToExp)
    fIV += (fIVE * fLogNStrike * dYearsToExp)

    ' The cap is applied before the floor, so a non-positive C always ends at 0.01.
    If fIV > 1.5 * fIVC Then
      fIV = 1.5 * fIVC
    End If

    If fIV <= 0 Then fIV = 0.01

    dIVTemp = dYearsToExp * fIVAvg
    dIVTemp += (1.0! - dYearsToExp) * fIV

    fImpliedVolatility = dIVTemp

    Return fImpliedVolatility

  End Function

  ''' <summary>
  ''' Double version of the skew estimate; T passes through CSng, so time carries only Single
  ''' precision.
  ''' </summary>
  Public Function ImpliedVolatilityDouble(ByVal bCall As Boolean, ByVal fStrikePrice As Double, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Double,
                            ByVal fIVA As Double, ByVal fIVB As Double, ByVal fIVC As Double, ByVal fIVD As Double, ByVal fIVE As Double,
                            ByVal fIVAvg As Double) As Double
    Dim dIVTemp As Double
    Dim fIV As Double


    If nNumDaysToExp > 360 Then
      Return fIVAvg
    End If

    Dim fYearsToExp As Double = CSng(nNumDaysToExp / 360)


    Dim fLogNStrike = Math.Log(fStockPrice / fStrikePrice)
    fLogNStrike /= Math.Sqrt(fYearsToExp)

    If Not bCall Then
      fLogNStrike = -1! * fLogNStrike
    End If

    fIV = (fIVA * fLogNStrike * fLogNStrike)
    fIV += (fIVB * fLogNStrike)
    fIV += fIVC
    fIV += (fIVD * fYearsToExp)
    fIV += (fIVE * fLogNStrike * fYearsToExp)

    If fIV > 1.5 * fIVC Then
      fIV = 1.5 * fIVC
    End If

    If fIV <= 0 Then fIV = 0.01

    dIVTemp = fYearsToExp * fIVAvg
    dIVTemp += (1.0! - fYearsToExp) * fIV

    Return dIVTemp

  End Function


  ''' <summary>
  ''' Approximates the standard normal cumulative distribution as the density times a fifth-degree
  ''' polynomial in t = 1/(1+p5*|x|). For negative x it computes the upper tail at |x|, which equals
  ''' N(x) by symmetry. N(0) is about 0.5 and N(0.1) about 0.5398.
  ''' </summary>
  Private Function NormDist(ByVal dValue As Double) As Double
    Dim t As Double

    ' Declare constant values
    Dim p0 As Double = 0.31938153
    Dim p1 As Double = -0.356563782
    Dim p2 As Double = 1.781477937
    Dim p3 As Double = -1.821255978
    Dim p4 As Double = 1.330274429
    Dim p5 As Double = 0.2316419
    Dim p6 As Double = 0.39894228

    If dValue >= 0 Then
      t = 1.0! / (1.0! + p5 * dValue)
      NormDist = 1.0! - p6 * Math.Exp(-dValue * dValue / 2.0!) * _
                t * (t * (t * (t * (t * p4 + p3) + p2) + p1) + p0)
    Else
      t = 1.0! / (1.0! - p5 * dValue)
      NormDist = p6 * Math.Exp(-dValue * dValue / 2.0!) * _
                t * (t * (t * (t * (t * p4 + p3) + p2) + p1) + p0)
    End If

  End Function

  ''' <summary>
  ''' Recovers the settings that would select this option from a chain: months out, the in-the-money
  ''' flag, how many further strikes lie on the same side of the close, and the weekly flag. It uses
  ''' the real chain when the option comes from one that contains its expiration. Otherwise it uses
  ''' the historical chain, building and loading one with 10 strikes each side when none exists.
  ''' Returns True only if a contract with exactly the option's strike exists at that expiration.
  ''' </summary>
  Public Function GetGenericTradePlanSettings(ByVal oOption As IOption, ByVal oDP As CNSDPBase, ByVal nRec As Integer,
                                              ByRef bITM As Boolean, ByRef nNumMonthOut As Integer, ByRef nITM As Integer, ByRef bUseWeeklyOptions As Boolean) As Boolean

    Dim nIndex As Integer
    Dim oContracts() As CallaRo.IOptionContract
    Dim oChain As SortedList(Of Date, IOptionContract())
    Dim oCallList As SortedList(Of Date, IOption())
    Dim oPutList As SortedList(Of Date, IOption())
    Dim dHistEntryDate As Date
    Dim nBaseMonth As Integer
    Dim bRealChain As Boolean

    If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse oOption Is Nothing Then
      Return False
    End If

    With oOption
      If .IsFromRealChain Then
        oChain = oDP.OptionData.GetSortedChainGroupedByDate(.Call, oDP.Date(nRec))

        ' bRealChain is True when the real chain is missing or lacks the expiration, which sends
        ' the lookup to the historical chain; it stays False for options not from a real chain.
        bRealChain = (oChain Is Nothing OrElse Not oChain.ContainsKey(.ExpirationDate))
      End If

      If Not .IsFromRealChain OrElse bRealChain Then
        oChain = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call, goGlobals.OT_Now)

        If oChain Is Nothing Then
          'WE NEED TO BUILD A HISTORICAL CHAIN AND SYMBOL LIST
          BuildHistoricalOptionChain(oDP, nRec, 0, 10, 10, oCallList, oPutList)

          'FIRST LOAD LIST AND SORT
          oDP.OptionData.LoadHistChain(oCallList, oPutList)
          oDP.OptionData.SortHistorical()

          ' The chain is queried again after loading and sorting; if it is still Nothing the
          ' method returns False below.
          oChain = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call, goGlobals.OT_Now)
        End If
      End If

    End With

    If oChain Is Nothing Then
      Return False
    End If

    If Not oChain.ContainsKey(oOption.ExpirationDate) Then
      Return False
    End If

    oContracts = oChain.Item(oOption.ExpirationDate)

    If oContracts Is Nothing Then
      Return False
    End If

    For nIndex = 0 To oContracts.Length - 1
      ' Strikes are compared as Single for exact equality.
      If oContracts(nIndex).Contract.StrikePrice = oOption.StrikePrice Then
        With oOption
          If .IsFromRealChain AndAlso Not bRealChain Then
            ' Months out is the expiration's index among the real chain's sorted date keys.
            nNumMonthOut = oDP.OptionData.GetSortedChainGroupedByDate(.Call, oDP.Date(nRec)).IndexOfKey(.ExpirationDate)
          Else
            ' For historical chains, months out is the index difference between the expiration and
            ' the third Friday of the record's month among the sorted date keys.
            dHistEntryDate = MakeMonthThirdSaturday(oDP.Date(nRec))
            nBaseMonth = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call, goGlobals.OT_Now).IndexOfKey(dHistEntryDate)
            nNumMonthOut = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call, goGlobals.OT_Now).IndexOfKey(.ExpirationDate) - nBaseMonth
          End If

          If .Call Then
            ' In the money is judged against the record's close, and equality counts as in the
            ' money for both calls and puts.
            bITM = (.StrikePrice <= oDP.Close(nRec))
          Else
            bITM = (.StrikePrice >= oDP.Close(nRec))
          End If

          nITM = GetITMOffset(bITM, oContracts, nIndex, oContracts(nIndex).Contract, oDP, nRec)
          bUseWeeklyOptions = oContracts(nIndex).Contract.IsWeekly
        End With

        Return True
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Uses the record's close as the comparison price.
  ''' </summary>
  Public Function GetITMOffset(ByVal bITM As Boolean, ByVal oContracts() As CallaRo.IOptionContract, ByVal nCurContract As Integer,
                              oOption As IOption, oDp As CNSDPBase, nRec As Integer) As Integer

    Return GetITMOffset(bITM, oContracts, nCurContract, oOption, oDp.Close(nRec))

  End Function

  ''' <summary>
  ''' For strikes in ascending order, counts how many neighbouring contracts, walking from
  ''' nCurContract toward the money, still lie on the same side of fLastPrie. It walks upward while
  ''' strike &lt;= price for in-the-money calls and out-of-the-money puts, downward while strike
  ''' &gt;= price otherwise, and stops at the first contract that crosses. With strikes 40, 42.5, 45
  ''' and 47.5, a close of 46 and the 40 call, it returns 2.
  ''' </summary>
  Public Function GetITMOffset(ByVal bITM As Boolean, ByVal oContracts() As CallaRo.IOptionContract, ByVal nCurContract As Integer,
                             oOption As IOption, fLastPrie As Single) As Integer
    Dim oContract As IOptionContract
    Dim nIndex As Integer
    Dim nNumITM As Integer

    If bITM Then
      If oOption.Call Then
        For nIndex = nCurContract + 1 To oContracts.Length - 1
          oContract = oContracts(nIndex)
          If oContract.Contract.StrikePrice <= fLastPrie Then
            nNumITM += 1
          Else
            Exit For
          End If
        Next
      Else
        For nIndex = nCurContract - 1 To 0 Step -1
          oContract = oContracts(nIndex)
          If oContract.Contract.StrikePrice >= fLastPrie Then
            nNumITM += 1
          Else
            Exit For
          End If
        Next
      End If
    Else
      If Not oOption.Call Then
        For nIndex = nCurContract + 1 To oContracts.Length - 1
          oContract = oContracts(nIndex)
          If oContract.Contract.StrikePrice <= fLastPrie Then
            nNumITM += 1
          Else
            Exit For
          End If
        Next
      Else
        For nIndex = nCurContract - 1 To 0 Step -1
          oContract = oContracts(nIndex)
          If oContract.Contract.StrikePrice >= fLastPrie Then
            nNumITM += 1
          Else
            Exit For
          End If
        Next
      End If
    End If

    Return nNumITM
  End Function

  ''' <summary>
  ''' Cap on Newton steps in ImpliedVolatility.
  ''' </summary>
  Const OPTION_ITERATIONS As Integer = 50

  ''' <summary>
  ''' Newton iteration for the volatility that reprices the option to optionValue. Starting from
  ''' seed, each step adds (market - model)/vega until the model is within 0.01 of the market.
  ''' Returns 0 when pricing or vega fails, when |iv| exceeds 100, or after 50 steps; theoValue,
  ''' vega and iterations report the last step. Pricing uses yearsToExpiration, while vega uses the
  ''' date span.
  ''' </summary>
  Public Function ImpliedVolatility(ByVal seed As Double,
                                    ByVal [call] As Boolean,
                                    ByVal optionValue As Double,
                                    ByVal stockPrice As Double,
                                    ByVal strikePrice As Double,
                                    ByVal interestRate As Double,
                                    ByVal startDate As Date,
                                    ByVal expirationDate As Date,
                                    ByVal yearsToExpiration As Double,
                                    ByRef theoValue As Single,
                                    ByRef vega As Single,
                                    ByRef iterations As Integer) As Single

    theoValue = 0
    vega = 0
    Dim iv As Double = seed


    iterations = 0

    Do
      ' Volatility passes through CSng, so each step is priced in Single precision.
      If Not CalculateOptionValueYearsToExp([call], stockPrice, strikePrice, interestRate, CSng(iv), yearsToExpiration, theoValue) Then Return 0
      If Not OptionCalculateVega([call], stockPrice, strikePrice, interestRate, CSng(iv), expirationDate, startDate, vega) Then Return 0

      ' With a market price of 8.00, a model price of 7.97 and a vega of 39.7, volatility rises by
      ' about 0.00076.
      iv += (optionValue - theoValue) / vega
      If (Math.Abs(iv) > 100) Then Return 0

      If (Threading.Interlocked.Increment(iterations) >= OPTION_ITERATIONS) Then Return 0

    Loop While (Math.Abs(optionValue - theoValue) > 0.01)

    Return iv
  End Function

  ''' <summary>
  ''' Closed-form starting volatility for a call. Returns 0 when the call is worth less than S -
  ''' K*e^(-rT), its lower bound. x measures how far the stock is from the discounted strike
  ''' relative to the option price: at 1.4 or below a trigonometric root is used, and above it a
  ''' quadratic root in z.
  ''' </summary>
  Public Function SeedCall(ByVal callValue As Double, ByVal stockPrice As Double, ByVal strikePrice As Double, ByVal interestRate As Double, ByVal timeToExpiration As Double) As Double
    Dim sqrtT As Double = Math.Sqrt(timeToExpiration)
    Dim callPutSpread As Double = strikePrice * Math.E ^ (-interestRate * timeToExpiration)
    If ((stockPrice - callPutSpread) > callValue) Then Return 0

    Dim x As Double = Math.Abs(callPutSpread - stockPrice) * stockPrice / Math.Pow(callValue, 2)
    Dim y As Double = callPutSpread / stockPrice
    Dim z As Double = SQUARE_2PI / (1 + y) * (2 * callValue / stockPrice + y - 1)
    ' Math.Min keeps the Acos argument at most 1, since Acos returns NaN above 1.
    Dim w As Double = Math.Cos((1.0 / 3.0) * Math.Acos(Math.Min(1, 3 * z / SQUARE_32)))

    If (x <= 1.4) Then
      Return (DOUBLE_SQUARE_2 / sqrtT) * w - (1 / sqrtT) * Math.Sqrt(8 * w * w - 6 * z / DOUBLE_SQUARE_2)
    Else
      Dim disc As Double = z * z - 4 * (y - 1) * (y - 1) / (1 + y)
      ' A negative discriminant is clamped to 0 so the square root stays real.
      If (disc < 0) Then
        disc = 0
      End If
      Return (z + Math.Sqrt(disc)) / (2 * sqrtT)
    End If
  End Function

  ''' <summary>
  ''' Starting volatility for a put, sqrt(2/T)*|ln(S/(K*e^(-rT))) + rT|. Returns 0 when the put is
  ''' worth less than its lower bound K*e^(-rT) - S.
  ''' </summary>
  Public Function SeedPut(ByVal putValue As Double, ByVal stockPrice As Double, ByVal strikePrice As Double, ByVal interestRate As Double, ByVal timeToExpiration As Double) As Double
    Dim callPutSpread As Double = strikePrice * Math.E ^ (-interestRate * timeToExpiration)
    If ((callPutSpread - stockPrice) > putValue) Then Return 0
    Return (Math.Sqrt(2 / timeToExpiration) * Math.Abs(Math.Log(stockPrice / callPutSpread) + interestRate * timeToExpiration))
  End Function

#End Region

End Module
