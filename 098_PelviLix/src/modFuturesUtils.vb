' Derives futures contract symbols and expiration dates from dates and textual rules. FutureSymbol
' maps a date to the first listed trading month at or after it and builds the symbol.
' CurrentFutureContract and NextFutureContract step forward month by month, pairing each symbol
' with an expiration from CalcDateByRule until one is late enough. CalcDateByRule splits a rule
' into three or six tokens for CalcDateByRule3 or CalcDateByRule6, which resolve calendar days
' themselves and pass weekday and business-day adjustments to CUtility and the supplied
' INSTradePeriodPC. The continuous-contract helpers and the forex check are independent string
' tests.
Option Strict On

Imports CallaRo

Public Module modFuturesUtils
    ''' <summary>
    ''' enuInvalid marks that the day token named a weekday rather than a day type, which selects
    ''' the weekday-counting branch in both rule parsers.
    ''' </summary>
    Private Enum enuDayType
        enuInvalid = -1
        enuCalendar = 1
        enuWeekday = 2
        enuBussiness = 3
    End Enum
    ''' <summary>
    ''' Letters are indexed by month minus one, F for January through Z for December, the
    ''' conventional futures month codes.
    ''' </summary>
    Const ALL_MONTHS As String = "FGHJKMNQUVXZ"

    ''' <summary>
    ''' Tries up to 12 candidate months. FutureSymbol moves dTmpDate (ByRef) into the chosen trading
    ''' month, and the rule is evaluated against that moved date, so each expiration belongs to its
    ''' candidate contract. dExpirationDate keeps the last value computed.
    ''' </summary>
    Public Function CurrentFutureContract(ByVal sCommodity As String, ByVal sTradingMonths As String, ByVal sExpirationRule As String, ByVal dNowDate As Date, ByVal oTP As CallaRo.INSTradePeriodPC, ByRef dExpirationDate As Date) As String
        Dim nUntilExpiration As Integer
        Dim dTmpDate As Date
        Dim sTmpSymbol As String
        dTmpDate = dNowDate
        For nUntilExpiration = 1 To 12
            sTmpSymbol = FutureSymbol(sCommodity, sTradingMonths, dTmpDate)
            dExpirationDate = CalcDateByRule(sExpirationRule, dTmpDate, oTP)
            ' An expiration falling on dNowDate itself still counts as current.
            If dExpirationDate >= dNowDate Then
                Return sTmpSymbol
            Else
                ' A 28-day step never skips a calendar month, but from an early day it can stay in
                ' the same month (day 1 of a 31-day month lands on day 29), spending one of the 12
                ' attempts on a repeat.
                dTmpDate = dTmpDate.AddDays(28.0)
            End If
        Next
        Throw New ApplicationException("Next future contract should never fail.")
    End Function

    ''' <summary>
    ''' Same walk as CurrentFutureContract but rolls earlier: a contract is accepted only if it
    ''' expires at least seven days after dNowDate.
    ''' </summary>
    Public Function NextFutureContract(ByVal sCommodity As String, _
       ByVal sTradingMonths As String, _
       ByVal sExpirationRule As String, _
       ByVal dNowDate As Date, _
       ByVal oTP As CallaRo.INSTradePeriodPC, _
       ByRef dExpirationDate As Date) As String
        Dim nUntilExpiration As Integer
        Dim dTmpDate As Date
        Dim sTmpSymbol As String
        dTmpDate = dNowDate
        For nUntilExpiration = 1 To 12
            sTmpSymbol = FutureSymbol(sCommodity, sTradingMonths, dTmpDate)
            dExpirationDate = CalcDateByRule(sExpirationRule, dTmpDate, oTP)
            If dExpirationDate >= dNowDate.AddDays(7.0) Then
                Return sTmpSymbol
            Else
                dTmpDate = dTmpDate.AddDays(28.0)
            End If
        Next
        Throw New ApplicationException("Next future contract should never fail.")
    End Function

    ''' <summary>
    ''' Return the future symbol for a commodity, given a trading month and now's date.
    ''' </summary>
    ''' <remarks>
    ''' If no months are given, they are assumed to be all the months. In such case, 
    ''' the future symbol returned will be the one relative to the current month.
    ''' If an empty month string and an empty commodity are given, this routine
    ''' just calculates the future letter given the date
    ''' </remarks>
    Public Function FutureSymbol(sCommodity As String, sMonths As String, ByRef dContract As Date) As String
        ' dContract is replaced with a date in the returned contract month, its day clamped to
        ' that month's length. Example: commodity "ES", months "HMUZ", date 31 May: K is not
        ' listed, June's M is, so dContract becomes 30 June and the result is "ESM" plus the
        ' year's last digit.
        Dim nMonth, nYear, nDay As Integer
        Dim sMonth As Char
        Dim nCurMonth As Integer
        Dim bFound As Boolean = False
        Dim dStartDate As Date = dContract
        nMonth = dStartDate.Month
        nYear = dStartDate.Year
        nDay = dStartDate.Day
        sMonth = ALL_MONTHS(nMonth - 1)
        ' An empty sMonths skips the search, so the month of dContract itself is used.
        If sMonths <> "" Then
            For nCurMonth = 0 To 11
                ' Rollover is checked at the top so the search wraps from December to January of
                ' the next year; the 12 passes cover the start month and the 11 after it.
                If nMonth > 12 Then
                    nMonth = 1
                    nYear += 1
                End If
                sMonth = ALL_MONTHS(nMonth - 1)
                ' Membership is a plain character test, so order and separators in sMonths do not
                ' matter.
                If sMonths.Contains(sMonth.ToString) Then
                    bFound = True
                    Exit For
                Else
                    nMonth += 1
                End If
            Next
        End If
        ' No listed letter matched, or none were given: fall back to the start month and year.
        If Not bFound Then
            nMonth = dStartDate.Month
            nYear = dStartDate.Year
            sMonth = ALL_MONTHS(nMonth - 1)
        End If
        ' Day 31 moved into a 30-day month becomes 30, keeping the Date constructor below in
        ' range.
        If nDay > Date.DaysInMonth(nYear, nMonth) Then
            nDay = Date.DaysInMonth(nYear, nMonth)
        End If
        dContract = New Date(nYear, nMonth, nDay)
        ' Substring(3) keeps the last digit of a four-digit year, so decades are not
        ' distinguished.
        Return sCommodity & sMonth & nYear.ToString.Substring(3)
    End Function

    Public Function IsContinuousContract(sContract As String) As Boolean
        Return sContract.EndsWith("..")
    End Function

    Public Function GetContinuousContractBase(sContract As String) As String
        ' Drops the last two characters whether or not ".." is present, and throws
        ' ArgumentOutOfRangeException for strings shorter than two.
        Return sContract.Substring(0, sContract.Length - 2)
    End Function

    ''' <summary>
    ''' Calculate the date resulting by applying a rule to a given trading date.
    ''' A rule looks like this: "n op first mon"
    ''' </summary>
    Public Function CalcDateByRule(sRule As String, dTrade As Date, oTP As CallaRo.INSTradePeriodPC) As Date
        ' Tokens are uppercased and split on single spaces, so doubled spaces create empty tokens
        ' that the parsers reject. Any count other than 3 or 6 yields the first day of the trade
        ' month, the same fallback the parsers use for malformed tokens.
        sRule = sRule.Trim()
        Dim dRes As Date
        Dim rToks() As String = sRule.ToUpper().Split(" "c)
        If rToks.Length < 3 Then
            dRes = New Date(dTrade.Year, dTrade.Month, 1)
        Else
            Select Case rToks.Length
                Case 3
                    dRes = CalcDateByRule3(rToks, sRule, dTrade, oTP)
                Case 6
                    dRes = CalcDateByRule6(rToks, sRule, dTrade, oTP)
                Case Else
                    dRes = New Date(dTrade.Year, dTrade.Month, 1)
            End Select
        End If
        Return dRes
    End Function

    ''' <summary>
    ''' Three-token form: an ordinal (FIRST, LAST or leading digits such as "3RD"), a day type
    ''' (DA/CD calendar, WD weekday, BD business) or weekday read from its first two letters, and a
    ''' month selector where a leading C means dTrade's month and anything else the month before.
    ''' Token 1 needs two characters, else Substring throws.
    ''' </summary>
    Private Function CalcDateByRule3(ByVal asToken() As String, ByVal sRule As String, _
                                    ByVal dTrade As Date, ByVal oTP As CallaRo.INSTradePeriodPC) As Date
        Dim nTok As Integer
        Dim n As Integer = 0
        Dim nCnt As Integer
        Dim dTmpDate As Date = Date.MinValue
        Dim dRes As Date = Date.MinValue
        Dim nYear As Integer = 0
        Dim nMonth As Integer = 0
        Dim nThisYear As Integer = 0
        Dim nThisMonth As Integer = 0
        Dim eDayOfWeek As DayOfWeek = DayOfWeek.Sunday
        Dim eWhatDays As enuDayType = enuDayType.enuInvalid
        Dim dResDate As Date
        If asToken.Length < 3 Then
            Return New Date(dTrade.Year, dTrade.Month, 1)
        End If
        nMonth = dTrade.Month
        nYear = dTrade.Year
        ' nThisMonth and nThisYear hold the month before dTrade, wrapping January back to December
        ' of the prior year.
        If nMonth = 1 Then
            nThisMonth = 12
            nThisYear = nYear - 1
        Else
            nThisMonth = nMonth - 1
            nThisYear = nYear
        End If
        For nTok = 0 To 2
            If String.IsNullOrEmpty(asToken(nTok)) Then
                Return New Date(nYear, nMonth, 1)
            End If
        Next
        If asToken(0) = "FIRST" Then
            n = 1
        ElseIf asToken(0) = "LAST" Then
            n = 31
        Else
            ' Only leading digits count: "3RD" gives 3, and a token with no leading digit falls
            ' back to the first of the month.
            For nTok = 0 To asToken(0).Length - 1
                If Asc(asToken(0)(nTok)) < Asc("0"c) OrElse Asc(asToken(0)(nTok)) > Asc("9"c) Then
                    Exit For
                End If
            Next
            If nTok = 0 Then
                Return New Date(nYear, nMonth, 1)
            Else
                n = Integer.Parse(asToken(0).Substring(0, nTok))
            End If
        End If
        Select Case asToken(1).Substring(0, 2).ToUpper()
            Case "DA", "CD" : eWhatDays = enuDayType.enuCalendar
            Case "WD" : eWhatDays = enuDayType.enuWeekday
            Case "BD" : eWhatDays = enuDayType.enuBussiness
            Case "MO" : eDayOfWeek = DayOfWeek.Monday
            Case "TU" : eDayOfWeek = DayOfWeek.Tuesday
            Case "WE" : eDayOfWeek = DayOfWeek.Wednesday
            Case "TH" : eDayOfWeek = DayOfWeek.Thursday
            Case "FR" : eDayOfWeek = DayOfWeek.Friday
            Case "SA" : eDayOfWeek = DayOfWeek.Saturday
            Case "SU" : eDayOfWeek = DayOfWeek.Sunday
            Case Else : Return New Date(nYear, nMonth, 1)
        End Select
        If asToken(2).Substring(0, 1).ToUpper() = "C" Then
            dTmpDate = New Date(nYear, nMonth, 1)
        Else
            dTmpDate = New Date(nThisYear, nThisMonth, 1)
        End If
        ' Day-type branch: step n-1 days from day 1, stopping at the month's last day, so LAST
        ' (31) lands on the final day whatever the month length, and 0 or 1 gives day 1.
        If eWhatDays <> enuDayType.enuInvalid Then
            nMonth = dTmpDate.Month
            For nTok = 2 To n
                dTmpDate = dTmpDate.AddDays(1)
                If dTmpDate.Month <> nMonth Then
                    dTmpDate = dTmpDate.AddDays(-1)
                    Exit For
                End If
            Next
        Else
            ' Weekday branch: scan from day 1 counting matches while dRes keeps the latest.
            ' Example: "3 FR C" in a month starting on Wednesday finds Fridays on the 3rd, 10th
            ' and 17th and stops at the 17th. With fewer than n matches (LAST, or an absent fifth
            ' Monday) the scan runs into the next month and dRes, the final match, is returned
            ' directly.
            nCnt = 0
            nMonth = dTmpDate.Month
            dRes = dTmpDate
            Dim fStop = True
            Do While dTmpDate.Month = nMonth
                If (dTmpDate.DayOfWeek = eDayOfWeek) Then
                    dRes = dTmpDate
                    nCnt += 1
                    If nCnt = n Then
                        fStop = False
                        Exit Do
                    End If
                End If
                dTmpDate = dTmpDate.AddDays(1)
            Loop
            If (fStop AndAlso dRes <> dTmpDate) Then
                Return dRes
            Else
                ' The nth match was found and dTmpDate already holds it, so it is treated as a
                ' calendar result.
                eWhatDays = enuDayType.enuCalendar
            End If
        End If
        Select Case eWhatDays
            Case enuDayType.enuCalendar
                dResDate = dTmpDate
            Case enuDayType.enuWeekday
                dResDate = CUtility.MakeBusinessDate(dTmpDate, False)
            Case enuDayType.enuBussiness
                ' The date is moved to 23:59 (1439 minutes) before MakeTradeDate; the .Date below
                ' drops any time part of the result.
                dResDate = oTP.MakeTradeDate(dTmpDate.Date.AddMinutes(1439))
            Case Else
                dResDate = dTmpDate
        End Select
        Return dResDate.Date
    End Function

    ''' <summary>
    ''' Six-token form: count, unit, direction, then an anchor described as in CalcDateByRule3.
    ''' Example: "2 BD PRIOR LAST FR C" anchors on the trade month's last Friday and calls
    ''' DateBarsAfter with -2. Token 0 must be a whole integer, or Integer.Parse throws
    ''' FormatException.
    ''' </summary>
    Private Function CalcDateByRule6(ByVal asToken() As String, ByVal sRule As String, _
                               ByVal dTrade As Date, ByVal oTP As CallaRo.INSTradePeriodPC) As Date
        Dim nTok As Integer
        Dim nOrd As Integer
        Dim n As Integer
        Dim nCnt As Integer
        Dim dTmpDate As Date = Date.MinValue
        Dim dRes As Date = Date.MinValue
        Dim nYear As Integer = 0
        Dim nMonth As Integer = 0
        Dim nThisYear As Integer = 0
        Dim nThisMonth As Integer = 0
        Dim eDayOfWeek As DayOfWeek = DayOfWeek.Sunday
        Dim eWhatDays As enuDayType
        Dim eTheseDays As enuDayType = enuDayType.enuInvalid
        Dim dResDate As Date
        If asToken.Length < 6 Then
            Return New Date(dTrade.Year, dTrade.Month, 1)
        End If
        nMonth = dTrade.Month
        nYear = dTrade.Year
        If nMonth = 1 Then
            nThisMonth = 12
            nThisYear = nYear - 1
        Else
            nThisMonth = nMonth - 1
            nThisYear = nYear
        End If
        For nTok = 0 To 5
            If String.IsNullOrEmpty(asToken(nTok)) Then
                Return New Date(nYear, nMonth, 1)
            End If
        Next nTok
        n = Integer.Parse(asToken(0))
        Select Case asToken(1)(0)
            ' Only the first character is read, so "DAYS", "CD" and "C" all mean calendar days.
            Case "C"c, "D"c : eWhatDays = enuDayType.enuCalendar
            Case "W"c : eWhatDays = enuDayType.enuWeekday
            Case "B"c : eWhatDays = enuDayType.enuBussiness
            Case Else : Return New Date(nYear, nMonth, 1)
        End Select
        ' Tokens arrive uppercased from CalcDateByRule, so these case-sensitive tests match any
        ' input case; PRIOR makes the offset negative.
        Select Case asToken(2)
            Case "PRIOR"
                n = -n
            Case "AFTER"
            Case Else : Return New Date(nYear, nMonth, 1)
        End Select
        Select Case asToken(3)
            Case "FIRST" : nOrd = 1
            Case "LAST" : nOrd = 31
            Case Else
                For nTok = 0 To asToken(3).Length - 1
                    If Not Char.IsDigit(asToken(3)(nTok)) Then Exit For
                Next nTok
                If nTok = 0 Then
                    Return New Date(nYear, nMonth, 1)
                Else
                    nOrd = Integer.Parse(asToken(3).Substring(0, nTok))
                End If
        End Select
        Select Case asToken(4).Substring(0, 2).ToUpper()
            Case "DA", "CD" : eTheseDays = enuDayType.enuCalendar
            Case "WD" : eTheseDays = enuDayType.enuWeekday
            Case "BD" : eTheseDays = enuDayType.enuBussiness
            Case "MO" : eDayOfWeek = DayOfWeek.Monday
            Case "TU" : eDayOfWeek = DayOfWeek.Tuesday
            Case "WE" : eDayOfWeek = DayOfWeek.Wednesday
            Case "TH" : eDayOfWeek = DayOfWeek.Thursday
            Case "FR" : eDayOfWeek = DayOfWeek.Friday
            Case "SA" : eDayOfWeek = DayOfWeek.Saturday
            Case "SU" : eDayOfWeek = DayOfWeek.Sunday
            Case Else : Return New Date(nYear, nMonth, 1)
        End Select
        Dim dbAnchor As Date
        If asToken(5).Substring(0, 1).ToUpper() = "C" Then
            dTmpDate = New Date(nYear, nMonth, 1)
        Else
            dTmpDate = New Date(nThisYear, nThisMonth, 1)
        End If
        If eTheseDays <> enuDayType.enuInvalid Then
            nMonth = dTmpDate.Month
            For nTok = 2 To nOrd
                dTmpDate = dTmpDate.AddDays(1)
                If dTmpDate.Month <> nMonth Then
                    dTmpDate = dTmpDate.AddDays(-1)
                    Exit For
                End If
            Next nTok
        Else
            nCnt = 0
            nMonth = dTmpDate.Month
            dRes = dTmpDate
            Dim fStop = True
            Do While dTmpDate.Month = nMonth
                If (dTmpDate.DayOfWeek = eDayOfWeek) Then
                    dRes = dTmpDate
                    nCnt = nCnt + 1
                    If nCnt = nOrd Then
                        fStop = False
                        Exit Do
                    End If
                End If
                dTmpDate = dTmpDate.AddDays(1)
            Loop
            ' Unlike the three-token form, a missing nth weekday does not return early: the anchor
            ' becomes the last match and the offset is still applied.
            If (fStop AndAlso dRes <> dTmpDate) Then
                dTmpDate = dRes
            End If
            eTheseDays = enuDayType.enuCalendar
        End If
        ' Every case is reachable with dbAnchor set, because the weekday branch forces eTheseDays
        ' to calendar.
        Select Case eTheseDays
            Case enuDayType.enuCalendar : dbAnchor = dTmpDate.Date.AddMinutes(1439)
            Case enuDayType.enuWeekday : dbAnchor = CUtility.MakeBusinessDate(dTmpDate, False)
            Case enuDayType.enuBussiness : dbAnchor = oTP.MakeTradeDate(dTmpDate.Date.AddMinutes(1439))
        End Select
        Select Case eWhatDays
            ' Calendar offsets apply to dTmpDate, not dbAnchor, so a WD or BD anchor adjustment
            ' has no effect on a calendar-unit rule. Example: "2 DA AFTER 3RD FR C" gives the
            ' Sunday two days after the month's third Friday.
            Case enuDayType.enuCalendar : dTmpDate = dTmpDate.AddDays(n)
            Case enuDayType.enuWeekday : dTmpDate = CUtility.NextBusinessDate(dbAnchor, n)
            Case enuDayType.enuBussiness : dTmpDate = oTP.DateBarsAfter(dbAnchor, n)
        End Select
        dResDate = dTmpDate.Date
        Return dResDate
    End Function

    ''' <summary>
    ''' Get the crosses global direction given the global instrument
    ''' </summary>
    ''' <param name="sCrossRate">The forex's name, for who we want to check the global. Example: "EURUSD"</param>
    ''' <param name="sGlobalCurrency">The global that we check</param>
    ''' <returns>Return "None" if the sCrossRate is too short to hold a currency pair</returns>
    Public Function ForexGlobalCurrencyIndicator(sCrossRate As String, sGlobalCurrency As String) As enuGlobalCurrencyIndicator
        If sCrossRate.Length < 6 Then
            Return enuGlobalCurrencyIndicator.None
        Else
            ' Only the first six characters are examined, ignoring case. Example: "EURUSD" with
            ' "USD" gives Base, with "eur" gives Counter, and "GBPJPY" with "USD" gives Cross.
            ' Characters 3 to 5 are tested first, so a pair with the same currency on both sides
            ' returns Base.
            If (String.Compare(sCrossRate.Substring(3, 3), sGlobalCurrency, True) = 0) Then
                Return enuGlobalCurrencyIndicator.Base
            ElseIf (String.Compare(sCrossRate.Substring(0, 3), sGlobalCurrency, True) = 0) Then
                Return enuGlobalCurrencyIndicator.Counter
            Else
                Return enuGlobalCurrencyIndicator.Cross
            End If
        End If
    End Function

End Module
