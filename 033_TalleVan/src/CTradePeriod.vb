Option Explicit On
Imports CallaRo
Imports CallaRo.CErrLog
Imports PelviLix.modGlobals

Imports PelviLix

Friend Class CTradePeriod
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private moTimeZone As CTimeZone
    ''' <summary>
    ''' -1 matches no requested zone unless -1 itself is passed, so the first ProcessSessions
    ''' call always runs ConvertToTimeZone.
    ''' </summary>
    Private mnCalculatedTimeZone As enuNSTimeZone = -1
    Private mdTickSize As Double
    Private mdPriceModifier As Double
    Private mnNumSessions As Integer

    Private madSessionOpen() As Date
    Private madSessionClose() As Date

    Private madDailySessionOpen() As Date
    Private madDailySessionClose() As Date
    Private mnNumDailySessions As Integer
    Private mnDailyBarsInWeekend As enuDailyBarsInWeekend
    Private mnNumHolidays As Integer
    Private madHolidayStart() As Date
    Private madHolidayEnd() As Date
    Private mbAllSessions As Boolean
    Private mbOvernightSessions As Boolean
    Public Property Symbol As String
        Get
            Return msSymbol
        End Get
        Set
            msSymbol = Value
        End Set
    End Property
    Public Property Country As String
        Get
            Return msCountry
        End Get
        Set
            msCountry = Value
        End Set
    End Property
    Public Property DailyBarsInWeekend As enuDailyBarsInWeekend
        Get
            Return mnDailyBarsInWeekend
        End Get
        Set
            mnDailyBarsInWeekend = Value
        End Set
    End Property
    Public Property Exchange As String
        Get
            Return msExchange
        End Get
        Set
            msExchange = Value
        End Set
    End Property

    Public Property TimeZone As CTimeZone
        Get
            Return moTimeZone
        End Get
        Set
            moTimeZone = Value
        End Set
    End Property
    Public Property CalculatedTimeZone As enuNSTimeZone
        Get
            Return mnCalculatedTimeZone
        End Get
        Set
            mnCalculatedTimeZone = Value
        End Set
    End Property

    Public Property TickSize As Double
        Get
            Return mdTickSize

        End Get
        Set
            mdTickSize = Value
        End Set
    End Property

    Public Property PriceModifier As Double
        Get
            Return mdPriceModifier
        End Get
        Set
            ' Values of 0 or below, or above 1,000,000, are stored as 1. For example, setting
            ' 0 or -5 gives 1.
            If Value <= 0 Or Value > 1000000 Then Value = 1

            mdPriceModifier = Value
        End Set
    End Property


    Public Property AllSessions As Boolean
        Get
            Return mbAllSessions
        End Get
        Set(bValue As Boolean)
            mbAllSessions = bValue
        End Set
    End Property

    ' The number of sessions.
    Public Property NumSessions As Integer
        Get
            Return mnNumSessions
        End Get
        'Used by multiple bars per day.
        Set
            mnNumSessions = Value
            ' ReDim Preserve keeps the existing entries. Growing adds Date defaults, shrinking
            ' drops the newest sessions, and 0 leaves empty arrays.
            ReDim Preserve madSessionOpen(mnNumSessions - 1)
            ReDim Preserve madSessionClose(mnNumSessions - 1)
        End Set
    End Property

    Public ReadOnly Property NumDailySessions As Integer
        Get
            Return mnNumDailySessions
        End Get
    End Property

    Public ReadOnly Property HasOvernightSessions As Boolean
        Get
            Return mbOvernightSessions
        End Get
    End Property


    ' Call with the number of sessions before setting values
    ' The size of all the arrays below is this number
    ' The sessions are ordered from oldest to newest.
    Default Public Property SessionOpen(nIndex As Integer) As Date
        Get
            Return madSessionOpen(nIndex)
        End Get
        Set(Value As Date)
            madSessionOpen(nIndex) = FixDate(Value)
        End Set
    End Property

    Public Property SessionClose(nIndex As Integer) As Date
        Get
            Return madSessionClose(nIndex)
        End Get
        Set(Value As Date)
            madSessionClose(nIndex) = FixDate(Value)
        End Set
    End Property
    Public Sub AddSession(dOpen As Date, dClose As Date)
        mnNumSessions += 1
        ReDim Preserve madSessionOpen(mnNumSessions - 1)
        ReDim Preserve madSessionClose(mnNumSessions - 1)
        ' Times are converted from UTC to the exchange zone, so TimeZone must be set before
        ' sessions are added.
        madSessionOpen(mnNumSessions - 1) = goTZManager.ConvertDate(dOpen, enuNSTimeZone.enuTimeZoneUTC, moTimeZone.Id)
        madSessionClose(mnNumSessions - 1) = goTZManager.ConvertDate(dClose, enuNSTimeZone.enuTimeZoneUTC, moTimeZone.Id)
    End Sub

    Public Sub SetSessions(nNumSessions As Integer, adOpen() As Date, adClose() As Date)
        ReDim madSessionOpen(nNumSessions - 1)
        ' Array.Copy throws when nNumSessions exceeds either source length. Guarding the
        ' copies lets Nothing arrays be passed when the count is 0.
        If nNumSessions > 0 Then Array.Copy(adOpen, 0, madSessionOpen, 0, nNumSessions)
        ReDim madSessionClose(nNumSessions - 1)
        If nNumSessions > 0 Then Array.Copy(adClose, 0, madSessionClose, 0, nNumSessions)
        mnNumSessions = nNumSessions
    End Sub

    Public Sub SetDailySessions(nNumSessions As Integer, adOpen() As Date, adClose() As Date)
        ReDim madDailySessionOpen(nNumSessions - 1)
        ReDim madDailySessionClose(nNumSessions - 1)
        ' Guarding the copies lets Nothing arrays be passed when the count is 0. ReDim to -1
        ' leaves empty arrays.
        If nNumSessions > 0 Then
            Array.Copy(adOpen, 0, madDailySessionOpen, 0, nNumSessions)
            Array.Copy(adClose, 0, madDailySessionClose, 0, nNumSessions)
        End If

        mnNumDailySessions = nNumSessions
    End Sub

    Public Sub SetHolidays(nNumHolidays As Integer, adOpen() As Date, adClose() As Date)
        ReDim madHolidayStart(nNumHolidays - 1)
        ReDim madHolidayEnd(nNumHolidays - 1)
        If nNumHolidays > 0 Then
            Array.Copy(adOpen, 0, madHolidayStart, 0, nNumHolidays)
            Array.Copy(adClose, 0, madHolidayEnd, 0, nNumHolidays)
        End If

        mnNumHolidays = nNumHolidays
    End Sub
    Public Sub AddHoliday(dStart As Date, dEnd As Date)
        mnNumHolidays += 1
        ReDim Preserve madHolidayStart(mnNumHolidays - 1)
        ReDim Preserve madHolidayEnd(mnNumHolidays - 1)


        ' Like sessions, holidays are converted from UTC. They are then run through FixDate so
        ' IsHoliday compares like with like.
        dStart = goTZManager.ConvertDate(dStart, enuNSTimeZone.enuTimeZoneUTC, moTimeZone.Id)
        dEnd = goTZManager.ConvertDate(dEnd, enuNSTimeZone.enuTimeZoneUTC, moTimeZone.Id)

        madHolidayStart(mnNumHolidays - 1) = FixDate(dStart)
        madHolidayEnd(mnNumHolidays - 1) = FixDate(dEnd)
    End Sub

    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer
        ' These are the internal arrays, not copies, so the caller's writes change this
        ' object's holidays. Their length equals the returned count.
        adHolidayStart = madHolidayStart
        adHolidayEnd = madHolidayEnd
        Return mnNumHolidays
    End Function

    ''' <summary>
    ''' Returns a converted copy and leaves this object unchanged. The Set* calls copy the Date
    ''' values into new arrays, so converting oTP cannot alter these arrays.
    ''' </summary>
    Public Function GetForTimezone(nTimeZone As enuNSTimeZone) As CTradePeriod
        Dim oTP As New CTradePeriod()

        oTP.Symbol = msSymbol
        oTP.Country = msCountry
        oTP.Exchange = msExchange
        oTP.TimeZone = moTimeZone
        oTP.TickSize = mdTickSize
        oTP.PriceModifier = mdPriceModifier
        oTP.NumSessions = mnNumSessions
        oTP.AllSessions = mbAllSessions
        oTP.DailyBarsInWeekend = mnDailyBarsInWeekend
        ' Copied so that ConvertToTimeZone on the copy knows which zone its times are already
        ' in.
        oTP.CalculatedTimeZone = Me.mnCalculatedTimeZone

        oTP.SetSessions(mnNumSessions, madSessionOpen, madSessionClose)
        oTP.SetDailySessions(mnNumDailySessions, madDailySessionOpen, madDailySessionClose)
        oTP.SetHolidays(mnNumHolidays, madHolidayStart, madHolidayEnd)

        oTP.ConvertToTimeZone(nTimeZone)
        Return oTP
    End Function

    ''' <summary>
    ''' Builds the daily sessions from the intraday sessions. Weekend sessions are dropped
    ''' according to DailyBarsInWeekend, and sessions that open on the same weekday as the
    ''' previous daily session are merged into it. The result is converted to nTimeZone, then
    ''' every stored time is reduced to its offset form.
    ''' </summary>
    Public Sub ProcessSessions(nTimeZone As enuNSTimeZone)
        mbOvernightSessions = False
        If (mnNumSessions <= 0) Then Return 'Nothing to do.

        mnNumDailySessions = 0
        ReDim madDailySessionOpen(mnNumSessions - 1)
        ReDim madDailySessionClose(mnNumSessions - 1)

        Dim nOpenDay, nCloseDay As Integer
        Dim bTwoOpens As Boolean
        Dim bBarInWeekend As Boolean
        Dim i As Integer

        For i = 0 To mnNumSessions - 1
            ' Weekday uses the default first day of the week, so vbSunday is 1 and vbSaturday
            ' is 7. The weekday is read from the stored session dates themselves.
            nOpenDay = CInt(Weekday(madSessionOpen(i)))
            nCloseDay = CInt(Weekday(madSessionClose(i)))
            mbOvernightSessions = mbOvernightSessions Or (nOpenDay <> nCloseDay)

            Select Case mnDailyBarsInWeekend
                Case enuDailyBarsInWeekend.enuNoDailyBarsInWeekend
                    bBarInWeekend = ((nOpenDay = vbSaturday Or nOpenDay = vbSunday) And (nCloseDay = vbSaturday Or nCloseDay = vbSunday))
                Case enuDailyBarsInWeekend.enuDailyBarsSaturday
                    bBarInWeekend = (nOpenDay = vbSunday And nCloseDay = vbSunday)
                Case enuDailyBarsInWeekend.enuDailyBarsSunday
                    bBarInWeekend = (nOpenDay = vbSaturday And nCloseDay = vbSaturday)
                Case enuDailyBarsInWeekend.enuDailyBarsBothSundaySaturday
                    bBarInWeekend = False
                Case Else
                    bBarInWeekend = ((nOpenDay = vbSaturday Or nOpenDay = vbSunday) And (nCloseDay = vbSaturday Or nCloseDay = vbSunday))
            End Select

            If Not bBarInWeekend Then
                If (mnNumDailySessions = 0) Then
                    madDailySessionOpen(mnNumDailySessions) = madSessionOpen(i)
                    madDailySessionClose(mnNumDailySessions) = madSessionClose(i)
                    mnNumDailySessions += 1
                Else
                    ' A new daily session starts only when this open falls on a later weekday
                    ' than the last daily open. For example, Mon 09:30-12:00 and Mon
                    ' 13:00-16:00 become one daily session, Mon 09:30-16:00.
                    bTwoOpens = (nOpenDay > Weekday(madDailySessionOpen(mnNumDailySessions - 1)))
                    If bTwoOpens Then
                        madDailySessionOpen(mnNumDailySessions) = madSessionOpen(i)
                        madDailySessionClose(mnNumDailySessions) = madSessionClose(i)
                        mnNumDailySessions += 1
                    Else
                        'Session spans a daily bar (ex. 1757-1815).
                        'In the above sample there are two sessions, monday-sunday and sunday-monday.
                        'In this code we will extend the monday-sunday session till monday.
                        madDailySessionClose(mnNumDailySessions - 1) = madSessionClose(i)
                    End If
                End If
            End If
        Next

        If mbOvernightSessions Then
        End If

        ' Trims the arrays to the sessions actually kept. If every session was a weekend
        ' session, they become empty.
        ReDim Preserve madDailySessionOpen(mnNumDailySessions - 1)
        ReDim Preserve madDailySessionClose(mnNumDailySessions - 1)

        ' Conversion works on the full dates, so it has to run before the GetDateZero pass
        ' below changes them.
        If mnCalculatedTimeZone <> nTimeZone Then
            ConvertToTimeZone(nTimeZone)
        End If

        For i = 0 To mnNumSessions - 1
            ' Passing the same element as both argument and ByRef output replaces it with the
            ' offset part from GetDateZero. Later code adds that offset's ticks to a week's
            ' zero date.
            GetDateZero(madSessionOpen(i), madSessionOpen(i))
            GetDateZero(madSessionClose(i), madSessionClose(i))
        Next
        For i = 0 To mnNumDailySessions - 1
            GetDateZero(madDailySessionOpen(i), madDailySessionOpen(i))
            GetDateZero(madDailySessionClose(i), madDailySessionClose(i))
        Next
    End Sub

    ' Work around for logic that assumed GMT
    Friend Sub ConvertToTimeZone(nTimeZone As enuNSTimeZone)
        ' Calling again for the zone already calculated does nothing. mnCalculatedTimeZone is
        ' updated only after all the loops, because every conversion reads it as the source
        ' zone.
        If (mnCalculatedTimeZone = nTimeZone) Then Return

        Dim i As Integer
        For i = 0 To mnNumSessions - 1
            madSessionOpen(i) = goTZManager.ConvertDate(madSessionOpen(i), mnCalculatedTimeZone, nTimeZone)
            madSessionClose(i) = goTZManager.ConvertDate(madSessionClose(i), mnCalculatedTimeZone, nTimeZone)
        Next

        For i = 0 To mnNumDailySessions - 1
            madDailySessionOpen(i) = goTZManager.ConvertDate(madDailySessionOpen(i), mnCalculatedTimeZone, nTimeZone)
            madDailySessionClose(i) = goTZManager.ConvertDate(madDailySessionClose(i), mnCalculatedTimeZone, nTimeZone)
        Next

        For i = 0 To mnNumHolidays - 1
            madHolidayStart(i) = goTZManager.ConvertDate(madHolidayStart(i), mnCalculatedTimeZone, nTimeZone, True)
            madHolidayEnd(i) = goTZManager.ConvertDate(madHolidayEnd(i), mnCalculatedTimeZone, nTimeZone, True)
        Next

        mnCalculatedTimeZone = nTimeZone
    End Sub

    ' Return the time the bar closes on
    ' Using the following convention.
    ' Daily, when a session ends during the trading day, the bar closes on date Day-1
    ' Daily, when a session starts before the trading day, the bar closes on date Day
    ' Monthly Jan 3rd belongs to December.

    Public Function MakeTradeDate(dDate As Date, nPeriodicity As enuPeriodicity, nCompression As Short, bIgnoreHolidays As Boolean) As Date
        Const DEBUG_NAME As String = "CTradePeriod.MakeTradeDate"

        Dim dDateNext As Date
        Dim dDateZero As Date ' The zero date (is the major part of returned date)
        Dim dDiffDateZero As Date 'Is zero date plus time, for comparison to zero date.
        Dim bDMH As Boolean 'date matches session
        Dim nSession As Integer 'session number
        Dim nM As Integer 'month
        Dim nQ As Integer 'Quarter
        Dim nY As Integer 'Year
        Dim nPC As Integer
        Dim dTestDate As Date
        Dim bJumped As Boolean

        ' Dates before 1900 return Date.MinValue, which callers can test for.
        If dDate < #1/1/1900# Then Return Date.MinValue

        dDateZero = GetDateZero(FixDate(dDate), dDiffDateZero)

        nPC = nCompression
        Select Case nPeriodicity
            Case enuPeriodicity.enuIntraday
                ' Before the first session of the week, the bar is the last bar of the
                ' previous week's last session.
                If dDiffDateZero < madSessionOpen(0) Then
                    dDateZero = dDateZero.AddDays(-7)
                    dDateNext = GetLastBarDate(dDateZero, mnNumSessions - 1, nPeriodicity, nCompression)
                Else
                    nSession = GetTradeSessionNumber(dDiffDateZero, nPeriodicity, bDMH)
                    If bDMH Then
                        dDateNext = GetMostRecentBarDate(dDiffDateZero, dDateZero, nSession, nPeriodicity, nCompression)
                    Else
                        ' A negative session means the time precedes every session of this
                        ' week.
                        If nSession < 0 Then
                            ' date was before first session of week, get begining of last
                            ' session of pervious week,
                            dDateZero = dDateZero.AddDays(-7)
                            nSession = mnNumSessions - 1
                        End If
                        dDateNext = GetLastBarDate(dDateZero, nSession, nPeriodicity, nCompression)
                    End If
                End If
            Case enuPeriodicity.enuDaily
                For nSession = mnNumDailySessions - 1 To 0 Step -1
                    If dDiffDateZero >= madDailySessionOpen(nSession) Then
                        bJumped = True
                        Exit For
                    End If
                Next
                If Not bJumped Then
                    ' date was befor first session of week, get begining of last
                    ' session of pervious week,
                    dDateZero = dDateZero.AddDays(-7)
                    nSession = mnNumDailySessions - 1
                End If
                If nSession < 0 Then nSession = 0 ' Sanity check. should not happen, but can.
                ' A session offset plus the zero date's ticks gives the absolute bar open.
                dDateNext = madDailySessionOpen(nSession).AddTicks(dDateZero.Ticks)
                'Do  again out for the compresion
                If nPC > 1 Then
                    If Not bIgnoreHolidays AndAlso IsHoliday(dDateNext) Then nPC += 1
                    While nPC > 1
                        dDateNext = MakeTradeDate(dDateNext.AddDays(-1), enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                        If bIgnoreHolidays OrElse Not IsHoliday(dDateNext) Then nPC -= 1
                    End While
                End If
            Case enuPeriodicity.enuWeekly
                ' A time before the week's first daily open belongs to an earlier week,
                ' nCompression weeks back.
                If dDiffDateZero < madDailySessionOpen(0) Then dDateZero = dDateZero.AddDays(CDbl(-7 * nCompression))
                dDateNext = madDailySessionOpen(0).AddTicks(dDateZero.Ticks)
                ' no need for compression handling code, it's handled above when
                ' dDiffDateZero is checked.

            Case enuPeriodicity.enuMonthly
                dTestDate = MakeTradeDate(dDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                bJumped = False
                Do
                    nM = dTestDate.Month
                    Do
                        dDateNext = dTestDate
                        dTestDate = MakeTradeDate(dTestDate.Subtract(DATE_SECOND), enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                        ' Days after the 3rd are skipped by jumping to the 3rd of the same
                        ' month at the same time of day. This limits the daily steps needed to
                        ' cross into the previous month. For example, from the 20th the walk
                        ' resumes at the 3rd, then continues back through the 2nd and 1st.
                        If dTestDate.Day > 3 Then
                            dTestDate = DateSerial(Year(dTestDate), Month(dTestDate), 3).Add(dTestDate.TimeOfDay)
                            bJumped = True
                        End If

                    Loop Until nM <> dTestDate.Month
                    nPC -= 1
                Loop Until nPC <= 0

                ' After a jump, dDateNext may be a jumped-to time rather than a bar. It is
                ' re-based to its daily bar, and moved forward when that bar lies in an
                ' earlier month.
                If bJumped Then
                    dTestDate = dDateNext
                    dDateNext = MakeTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                    If dDateNext.Month <> dTestDate.Month Then dDateNext = MakeNextTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                End If

            Case enuPeriodicity.enuQuarterly
                dTestDate = MakeTradeDate(dDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                bJumped = False
                Do
                    nQ = Quarter(dTestDate)
                    Do
                        dDateNext = dTestDate
                        dTestDate = MakeTradeDate(dTestDate.Subtract(DATE_SECOND), enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                        If dTestDate.Day > 3 Then
                            dTestDate = DateSerial(Year(dTestDate), Month(dTestDate), 3).Add(dTestDate.TimeOfDay)
                            bJumped = True
                        End If

                    Loop Until nQ <> Quarter(dTestDate)
                    nPC -= 1
                Loop Until nPC <= 0

                If bJumped Then
                    dTestDate = dDateNext
                    dDateNext = MakeTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                    If Quarter(dDateNext) <> Quarter(dTestDate) Then dDateNext = MakeNextTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                End If

            Case enuPeriodicity.enuYearly
                dTestDate = MakeTradeDate(dDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                bJumped = False
                Do
                    nY = dTestDate.Year
                    Do
                        dDateNext = dTestDate
                        dTestDate = MakeTradeDate(dTestDate.Subtract(DATE_SECOND), enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                        If dTestDate.Day > 3 Then
                            dTestDate = DateSerial(Year(dTestDate), Month(dTestDate), 3).Add(dTestDate.TimeOfDay)
                            bJumped = True
                        End If
                        ' For yearly bars, the walk also jumps to January of the same year,
                        ' keeping the day.
                        If Month(dTestDate) > 1 Then
                            dTestDate = DateSerial(Year(dTestDate), 1, dTestDate.Day).Add(dTestDate.TimeOfDay)
                            bJumped = True
                        End If

                    Loop Until nY <> dTestDate.Year
                    nPC -= 1
                Loop Until nPC <= 0

                If bJumped Then
                    dTestDate = dDateNext
                    dDateNext = MakeTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                    If dDateNext.Year <> dTestDate.Year Then dDateNext = MakeNextTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                End If

            Case Else
                Err.Raise(vbObjectError + 1000, DEBUG_NAME, "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        Return FixDate(dDateNext)
    End Function

    ' Return the first bar, which starts after dDate
    Public Function MakeNextTradeDate(dDate As Date, nPeriodicity As enuPeriodicity, nCompression As Short, bIgnoreHolidays As Boolean) As Date
        Const DEBUG_NAME As String = "CTradePeriod.MakeNextTradeDate"

        Dim dDateZero, dDiffDateZero, dNext As Date
        Dim nSession, nM, nY As Integer
        Dim nPC As Integer
        Dim dTestDate As Date
        Dim bMatch As Boolean

        ' Range check for dates
        If dDate < #1/1/1900# Then Return Date.MinValue

        dDate = FixDate(dDate)
        dDateZero = GetDateZero(dDate, dDiffDateZero)

        nPC = nCompression
        dTestDate = dDate

        Select Case nPeriodicity
            Case enuPeriodicity.enuIntraday
                bMatch = False
                ' DATE_EPSILON treats times within that tolerance as equal. At or after the
                ' week's last close, the next bar is the first session of the next week.
                If dDiffDateZero.Ticks - madSessionClose(mnNumSessions - 1).Ticks >= -DATE_EPSILON.Ticks Then
                    dDateZero = dDateZero.AddDays(7)
                    dNext = dDateZero.AddTicks(madSessionOpen(0).Ticks)
                Else
                    nSession = GetTradeSessionNumber(dDiffDateZero, nPeriodicity, bMatch)
                    If bMatch Then
                        dNext = dDiffDateZero.AddTicks(dDateZero.Ticks)
                        dNext = MakeTradeDate(dNext, nPeriodicity, nCompression, bIgnoreHolidays)
                        ' The next bar starts nCompression minutes after the current bar's
                        ' start. If that reaches the session close, the next session's open is
                        ' used instead.
                        dNext = dNext.AddMinutes(nCompression)
                        dTestDate = dDiffDateZero.AddMinutes(nCompression)
                        If dTestDate.Ticks - madSessionClose(nSession).Ticks >= -DATE_EPSILON.Ticks Then
                            If nSession >= mnNumSessions - 1 Then
                                dDateZero = dDateZero.AddDays(7)
                                dNext = dDateZero.AddTicks(madSessionOpen(0).Ticks)
                            Else
                                dNext = dDateZero.AddTicks(madSessionOpen(nSession + 1).Ticks)
                            End If
                        End If
                    Else
                        ' Between sessions, the next bar is the next session's open. A time
                        ' before the first session gives index -1, so this yields session 0.
                        dNext = dDateZero.AddTicks(madSessionOpen(nSession + 1).Ticks)
                    End If
                End If

            Case enuPeriodicity.enuDaily
                bMatch = False
                For nSession = 0 To mnNumDailySessions - 1
                    ' Takes the first daily session that opens after dDate by more than
                    ' DATE_EPSILON. If there is none, the first session of the next week is
                    ' used.
                    If dDiffDateZero.Ticks - madDailySessionOpen(nSession).Ticks < -DATE_EPSILON.Ticks Then
                        bMatch = True
                        Exit For
                    End If
                Next
                If Not bMatch Then
                    dDateZero = dDateZero.AddDays(7)
                    nSession = 0
                End If
                dNext = madDailySessionOpen(nSession).AddTicks(dDateZero.Ticks)
                'Do  again out for the compresion
                If nPC > 1 Then
                    ' A holiday start does not count toward the compression, so one extra step
                    ' is taken.
                    If Not bIgnoreHolidays AndAlso IsHoliday(dNext) Then nPC += 1 'skip back from the holiday one step
                    While nPC > 1
                        dNext = MakeNextTradeDate(dNext, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                        If bIgnoreHolidays OrElse Not IsHoliday(dNext) Then nPC -= 1
                    End While
                End If

            Case enuPeriodicity.enuWeekly
                ' Always moves nCompression whole weeks forward from dDate's week, whatever
                ' the time within the week.
                dDateZero = dDateZero.AddDays(7 * nCompression)
                dNext = madDailySessionOpen(0).AddTicks(dDateZero.Ticks)
                ' no need for compression handling code, it's handled above when
                ' dDiffDateZero is checked.

            Case enuPeriodicity.enuMonthly
                Do
                    nM = Month(dTestDate)
                    nY = Year(dTestDate)
                    If nM = 12 Then
                        nM = 1
                        nY += 1
                    Else
                        nM += 1
                    End If
                    dTestDate = DateSerial(nY, nM, 1)

                    ' some markets (MDAQ) put first trade day to month at end of previous
                    ' month if first Monday of the month, so if this is a non trading
                    ' day, get next trading day.
                    If dTestDate = MakeTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays) Then
                    Else
                        dTestDate = MakeNextTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                    End If
                    nPC -= 1
                Loop Until nPC <= 0
                dNext = dTestDate

            Case enuPeriodicity.enuQuarterly
                Do
                    nM = Month(dTestDate)
                    nY = Year(dTestDate)
                    If nM >= 10 Then
                        nM = 1
                        nY += 1
                    Else
                        ' Gives the first month of the next quarter. For example, May (5): (4
                        ' \ 3) * 3 + 4 = 7, July. Months 10 to 12 are handled above as January
                        ' of the next year.
                        nM = ((nM - 1) \ 3) * 3 + 4
                    End If
                    dTestDate = DateSerial(nY, nM, 1)

                    ' some markets (MDAQ) put first trade day to month at end of previous
                    ' month if first Monday of the month, so if this is a non trading
                    ' day, get next trading day.
                    If dTestDate = MakeTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays) Then
                    Else
                        dTestDate = MakeNextTradeDate(dTestDate, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                    End If
                    nPC -= 1
                Loop Until nPC <= 0
                dNext = dTestDate

            Case enuPeriodicity.enuYearly
                ' Jan 1 of the year nPC years on, moved forward to the next trading bar if
                ' needed.
                dNext = DateSerial(Year(dDate) + nPC, 1, 1)
                If dNext = MakeTradeDate(dNext, enuPeriodicity.enuDaily, 1, bIgnoreHolidays) Then
                Else
                    dNext = MakeNextTradeDate(dNext, enuPeriodicity.enuDaily, 1, bIgnoreHolidays)
                End If

            Case Else
                Err.Raise(vbObjectError + 1000, DEBUG_NAME, "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        Return FixDate(dNext)
    End Function

    'Returns number of times *all* trade sessions occur
    'IGNORES HOLIDAYS and period
    ' there are back to back sessions i.e. one ends at 16:00, and starts
    '       one at 16:00 then this will count those as one session

    Public Function NumTradeBarsBetween(dDate1 As Date, dDate2 As Date, nPeriodicity As enuPeriodicity, nCompression As Short, bIgnoreHolidays As Boolean) As Integer
        ' count the number of trade sessions
        Dim dDate1Lower As Date
        Dim dDate2Lower As Date
        Dim nBeginDateBarDiff, nEndDateBarDiff As Integer
        Dim dDate1Zero, dDate2Zero As Date
        Dim nSessionsInWeek As Integer
        Dim dDateTmp As Date
        Dim nNumWeeksInDateRange As Integer
        Dim dWeeksInDateRange As Double


        ' Range check the dates from DB.
        If (dDate1 < #1/1/1900#) Or (dDate2 < #1/1/1900#) Then Return 0

        dDate1 = FixDate(dDate1)
        dDate2 = FixDate(dDate2)

        ' Optimize for monthly, and atleast some of the qtr/yrly cases.
        If (nPeriodicity = enuPeriodicity.enuMonthly) Then
            Return DateDiff(DateInterval.Month, dDate1, dDate2)
        ElseIf (nPeriodicity = enuPeriodicity.enuQuarterly) Then
            Return DateDiff(DateInterval.Quarter, dDate1, dDate2)
        ElseIf (nPeriodicity = enuPeriodicity.enuYearly) Then
            Return DateDiff(DateInterval.Year, dDate1, dDate2)
        Else

            ' get the date without time
            dDate1Lower = GetDateZero(dDate1, dDate1Zero)
            dDate2Lower = GetDateZero(dDate2, dDate2Zero)

            ' add a week to the bottom so we can make sure the day diff is not over 7
            dDate1Lower = dDate1Lower.AddDays(7)

            ' get the number of sessions per week
            If nPeriodicity = enuPeriodicity.enuDaily Then
                nSessionsInWeek = mnNumSessions
            ElseIf nPeriodicity = enuPeriodicity.enuWeekly Then
                nSessionsInWeek = 1
            Else
                dDateTmp = dDate2Lower.AddDays(7)

                ' Counts bars in one week by walking back from a week later. Each step takes
                ' the bar start, then moves one second earlier into the previous bar.
                Do While dDateTmp.Ticks - dDate2Lower.Ticks > DATE_EPSILON.Ticks
                    nSessionsInWeek = nSessionsInWeek + 1
                    dDateTmp = MakeTradeDate(dDateTmp, nPeriodicity, nCompression, bIgnoreHolidays)

                    dDateTmp = FixDate(dDateTmp.AddSeconds(-1))
                Loop
            End If

            ' get the number of complete weeks in the date range
            dWeeksInDateRange = Math.Round((dDate2Lower.ToOADate - dDate1Lower.ToOADate) / 7, 0)

            ' make sure that the complete weeks diff is greater than 0
            If dWeeksInDateRange < 0 Then nNumWeeksInDateRange = 0

            ' if there are no complete weeks then manually traverse the days
            If nNumWeeksInDateRange = 0 Then
                dDateTmp = dDate2

                ' Walks back bar by bar from dDate2 to dDate1. When dDate2 is at or before
                ' dDate1, the loop does not run and the count is 0.
                Do While dDateTmp.Ticks - dDate1.Ticks > DATE_EPSILON.Ticks
                    nBeginDateBarDiff += 1
                    dDateTmp = MakeTradeDate(dDateTmp, nPeriodicity, nCompression, bIgnoreHolidays)

                    dDateTmp = FixDate(dDateTmp.AddSeconds(-1))
                Loop

                NumTradeBarsBetween = nBeginDateBarDiff
            Else
                ' get the number of bars we need to go to get to the beginning of the first
                ' full week diff
                dDateTmp = dDate1Lower
                Do Until dDateTmp.Ticks - dDate1.Ticks < -DATE_EPSILON.Ticks
                    If dDate1 = Date.FromOADate(0) Then
                        nBeginDateBarDiff = 0
                        Exit Do
                    End If
                    nBeginDateBarDiff += 1
                    dDateTmp = MakeTradeDate(dDateTmp, nPeriodicity, nCompression, bIgnoreHolidays)
                    dDateTmp = dDateTmp.AddSeconds(-1)
                Loop

                ' get the number of bars we need to go to get to the end of the last complete week
                dDateTmp = dDate2
                Do Until dDateTmp.Ticks - dDate2Lower.Ticks < -DATE_EPSILON.Ticks
                    nEndDateBarDiff += 1
                    dDateTmp = MakeTradeDate(dDateTmp, nPeriodicity, nCompression, bIgnoreHolidays)
                    If dDateTmp < Date.FromOADate(0) Then
                        nEndDateBarDiff -= 1
                        Exit Do
                    End If
                    dDateTmp = dDateTmp.AddSeconds(-1)
                Loop

                NumTradeBarsBetween = nBeginDateBarDiff + nEndDateBarDiff + (nSessionsInWeek * nNumWeeksInDateRange)
                If nPeriodicity = enuPeriodicity.enuDaily Then NumTradeBarsBetween = NumTradeBarsBetween + 1
            End If
        End If
    End Function
    Public Function GetFirstBarOfSession(dDateZero As Date, nSessionNumber As Short) As Date
        ' Session numbers at or above NumSessions return New Date(0) instead of throwing.
        If nSessionNumber >= mnNumSessions Then
            Return New Date(0)
        Else
            Return dDateZero.AddTicks(madSessionOpen(nSessionNumber).Ticks)
        End If
    End Function

    Public Function GetLastBarOfSession(dDateZero As Date, nSessionNumber As Short) As Date
        If nSessionNumber >= mnNumSessions Then
            Return New Date(0)
        Else
            Return dDateZero.AddTicks(madSessionClose(nSessionNumber).Ticks)
        End If

    End Function

    ' some start before midnight others start after?
    ' We should probably assume 1 time zone, and calculated adjust all
    ' Periodicity dependent. For intraday the times are week day + time
    ' daily each day's start time is to day day, then time

    Public Function GetTradeSessionNumber(dDiffDateZero As Date, nPeriod As enuPeriodicity, ByRef bDMH As Boolean) As Integer

        ' Intraday periodicities use the raw sessions, and all others use the daily sessions
        ' built by ProcessSessions.
        If IsIntradayPeriodicity(nPeriod) Then
            Return GetTradeSessionNumberInternal(madSessionOpen, madSessionClose, mnNumSessions, dDiffDateZero, nPeriod, bDMH)
        Else
            Return GetTradeSessionNumberInternal(madDailySessionOpen, madDailySessionClose, mnNumDailySessions, dDiffDateZero, nPeriod, bDMH)
        End If
    End Function

    Private Function GetLastBarDate(dDateZero As Date, nSession As Integer, nPeriodicity As enuPeriodicity, nCompression As Short) As Date
        Const DEBUG_NAME As String = "CTradePeriod.GetLastBarDate"

        Dim dOpen, dClose, dStart As Date
        Dim lNumBars As Integer

        Select Case nPeriodicity
            Case enuPeriodicity.enuIntraday
                dOpen = madSessionOpen(nSession)
                dClose = madSessionClose(nSession)

                ' Return the last bar of the session
                lNumBars = CInt((dClose.Ticks - dOpen.Ticks) / (nCompression * DATE_MINUTE.Ticks) - 1)
                dStart = FixDate(dOpen.AddMinutes(lNumBars * nCompression))

                ' Use the higher of compression or period for calculating
                ' the time, open will nearly always be a minute, close will always be a
                ' minute and this loop will execute at least twice

                Do While dStart.Ticks - dClose.Ticks < -DATE_EPSILON.Ticks
                    dStart = FixDate(dStart.AddMinutes(nCompression))
                Loop

                ' The loop stops at or past the close, so one step back gives the start of the
                ' last bar.
                dStart = dStart.AddMinutes(-nCompression)
                Return dStart.AddTicks(dDateZero.Ticks)

            Case Else
                Err.Raise(vbObjectError + 1000, DEBUG_NAME, "Invalid PC: " & nPeriodicity & CStr("/") & nCompression)
        End Select

    End Function

    Private Function GetMostRecentBarDate(dDiffDateZero As Date, dDateZero As Date, nSession As Integer, nPeriodicity As enuPeriodicity, nCompression As Short) As Date
        Const DEBUG_NAME As String = "CTradePeriod.GetMostRecentBarDate"

        Dim dOpen, dStart As Date
        Dim lNumBars As Integer

        Select Case nPeriodicity
            Case enuPeriodicity.enuIntraday
                dOpen = madSessionOpen(nSession)

                ' Starts one bar before the estimated bar, then walks forward to the bar
                ' containing dDiffDateZero.
                lNumBars = CInt((dDiffDateZero.Ticks - dOpen.Ticks) / (nCompression * DATE_MINUTE.Ticks))
                dStart = FixDate(dOpen.AddMinutes((lNumBars - 1) * nCompression))

                ' Use the higher of compression or period for calculating
                ' the time, open will nearly always be a minute, close will always be a
                ' minute and this loop will execute at least twice
                Do While dStart.Ticks - dDiffDateZero.Ticks < -DATE_EPSILON.Ticks
                    dStart = FixDate(dStart.AddMinutes(nCompression))
                Loop

                If DateDiff(DateInterval.Second, dStart, dDiffDateZero) Then
                    dStart = dStart.AddMinutes(-nCompression)
                End If
                Return dStart.AddTicks(dDateZero.Ticks)

            Case Else
                Err.Raise(vbObjectError + 1000, DEBUG_NAME, "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select
    End Function

    Public Function SessionOpenDate(dWeekDate As Date, nSession As Integer, nPeriod As enuPeriodicity) As Date
        ' important Returns the session start for a day
        Dim dStart, dDiffStart As Date
        dStart = GetDateZero(dWeekDate, dDiffStart)
        ' For an out-of-range session, returns the zero date of dWeekDate with no session time
        ' added.
        If nSession < 0 Or nSession >= CInt(IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions, mnNumDailySessions)) Then
            Return dStart
        Else
            If IsIntradayPeriodicity(nPeriod) Then
                Return dStart.AddTicks(madSessionOpen(nSession).Ticks)
            Else
                Return dStart.AddTicks(madDailySessionOpen(nSession).Ticks)
            End If
        End If
    End Function

    Public Function SessionCloseDate(dWeekDate As Date, nSession As Integer, nPeriod As enuPeriodicity) As Date
        ' important Returns the session Close for a Day
        Dim dStart, dDiffStart As Date
        dStart = GetDateZero(dWeekDate, dDiffStart)
        If (nSession < 0 Or nSession >= CInt(IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions, mnNumDailySessions))) Then
            Return dStart
        Else
            If IsIntradayPeriodicity(nPeriod) Then
                Return dStart.AddTicks(madSessionClose(nSession).Ticks)
            Else
                Return dStart.AddTicks(madDailySessionClose(nSession).Ticks)
            End If
        End If
    End Function

    Public Function MakeOpenDate(dDate As Date, nPeriod As enuPeriodicity) As Date
        Dim nSession As Integer
        Dim dDateZero, dDiffDateZero As Date
        Dim bDateMatchesHoliday As Boolean


        ' Returns Date.MinValue before 1900, or when the chosen periodicity has no sessions.
        If (dDate < #1/1/1900#) OrElse (IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions < 1, mnNumDailySessions < 1)) Then Return Date.MinValue

        dDateZero = GetDateZero(dDate, dDiffDateZero)
        nSession = GetTradeSessionNumber(dDiffDateZero, nPeriod, bDateMatchesHoliday)

        ' if nSession < 0 than we are before the bars in the week, rollback to the end
        ' of the last week
        ' so set the date to day 7 secs before the returned date
        If nSession < 0 Then
            nSession = 0
            dDate = dDateZero.AddDays(7).AddSeconds(-1)
        End If

        Return SessionOpenDate(dDate, nSession, nPeriod)
    End Function

    Public Function MakeCloseDate(dDate As Date, nPeriod As enuPeriodicity) As Date
        Dim nSession As Integer
        Dim dDateZero, dDiffDateZero As Date
        Dim bDateMatchesHoliday As Boolean


        If (dDate < #1/1/1900#) OrElse (IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions < 1, mnNumDailySessions < 1)) Then Return Date.MinValue

        dDateZero = GetDateZero(dDate, dDiffDateZero)
        nSession = GetTradeSessionNumber(dDiffDateZero, nPeriod, bDateMatchesHoliday)

        ' if nSession < 0 than we are before the bars in the week, rollback to the end
        ' of the last week
        ' so set the date to day 7 secs before the returned date
        If nSession < 0 Then
            nSession = CInt(IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions - 1, mnNumDailySessions - 1))
            dDate = dDateZero.AddDays(-7).AddSeconds(1)
        End If

        Return SessionCloseDate(dDate, nSession, nPeriod)
    End Function

    ''' <summary>
    ''' Both ends of each holiday are inclusive. The input goes through FixDate because the
    ''' stored holidays did.
    ''' </summary>
    Public Function IsHoliday(dDate As Date) As Boolean
        Dim i As Integer

        dDate = FixDate(dDate)

        For i = 0 To mnNumHolidays - 1
            If (dDate >= madHolidayStart(i)) And (dDate <= madHolidayEnd(i)) Then Return True
        Next

        Return False
    End Function

    Public Function FixDateDST(dDate As Date) As Date
        Dim bRequestDST, bTradePeriodDST As Boolean

        ' The DST state is tested on the given date, so UnfixDateDST restores a FixDateDST
        ' result exactly only when the shifted date has the same DST state in both zones.
        bRequestDST = goSystemTimeZone.DateInDaylightRange(dDate)
        bTradePeriodDST = moTimeZone.DateInDaylightRange(dDate)

        Debug_WriteLine("FixDateDST() calening, date/sys tz time/dst/bias, tp/dst/bias: " & dDate & "/" & goSystemTimeZone.DaylightBias & "/" & bRequestDST &
                          "/" & moTimeZone.DaylightBias & "/" & bTradePeriodDST)

        ' for example the date is June 2nd and the session is EDT while the client is EST
        ' the request is off by one hour since the client (false) thinks the request should
        ' be in EST but it's really in EDT, (because the session is in EDT!
        If bTradePeriodDST And Not bRequestDST Then
            Return dDate.AddMinutes(CInt(moTimeZone.DaylightBias))
            ' for example it's June 2rd and the session is in EST and the client is EDT
            ' in this case the date/time is off by one hour BUT the sign is swapped (bTradePeriodDST = false, bRequestDST = true)
        ElseIf bRequestDST And Not bTradePeriodDST Then
            Return dDate.AddMinutes(CInt(-goSystemTimeZone.DaylightBias))
        Else
            'There alignment already
            Return dDate
        End If
    End Function

    Public Function UnfixDateDST(dDate As Date) As Date
        Dim bRequestDST, bTradePeriodDST As Boolean

        bRequestDST = goSystemTimeZone.DateInDaylightRange(dDate)
        bTradePeriodDST = moTimeZone.DateInDaylightRange(dDate)

        Debug_WriteLine("UnfixDateDST() calening, date/sys tz time/dst/bias, tp/dst/bias: " & dDate & "/" & goSystemTimeZone.DaylightBias & "/" & bRequestDST &
                          "/" & moTimeZone.DaylightBias & "/" & bTradePeriodDST)

        ' Reverses the adjustment made by FixDateDST
        If bTradePeriodDST And Not bRequestDST Then
            Return dDate.AddMinutes(CInt(-moTimeZone.DaylightBias))
        ElseIf bRequestDST And Not bTradePeriodDST Then
            Return dDate.AddMinutes(CInt(goSystemTimeZone.DaylightBias))
        Else
            'There alignment already
            Return dDate
        End If
    End Function

    ''' <summary>
    ''' Returns 3 when there are no sessions, 1 when a session opens after it closes, 2 when two
    ''' sessions overlap, and 0 otherwise. The comparisons are strict, so a session closing at
    ''' 16:00 and the next opening at 16:00 pass.
    ''' </summary>
    Public Function Validate() As Short
        Dim nSess, nSess2 As Integer

        If mnNumSessions <= 0 Then
            Return 3 ' The DB didn't match the msg
        End If
        ' There ids a missing session, so add it (the last one)
        If madSessionOpen.Length <> mnNumSessions Then
            ReDim Preserve madSessionOpen(mnNumSessions - 1)
            ReDim Preserve madSessionClose(mnNumSessions - 1)
        End If

        For nSess = 0 To mnNumSessions - 1
            If madSessionOpen(nSess).CompareTo(madSessionClose(nSess)) > 0 Then
                ' The open is after the close, 04/13/2004 this happens in the 
                ' canadian markets x/p/t/z/s/a, which stak in trades with messed up
                ' stop hour logic
                Return 1 ' trade period overlap, exit
            End If

            For nSess2 = 0 To mnNumSessions - 1
                If nSess2 <> nSess Then ' no need to test for session itself
                    If (madSessionOpen(nSess).CompareTo(madSessionOpen(nSess2)) > 0) And (madSessionOpen(nSess).CompareTo(madSessionClose(nSess2)) < 0) Then
                        ' Oops, wrong order  This is a db issue. AS of 04/13/2004
                        ' the copy trades that are causing this issue are
                        ' x, p, t, z, a, s, m. (See B166-181 (magically all copy
                        ' is VX, which appears to be the owner of M)
                        Return 2 ' trade period overlap, exit
                    End If


                    If (madSessionClose(nSess).CompareTo(madSessionOpen(nSess2)) > 0) And (madSessionClose(nSess).CompareTo(madSessionClose(nSess2)) < 0) Then
                        ' there is a case where VX's last session is not 16:30, so
                        ' this logic may no apply
                        Return 2 ' trade period overlap, exit
                    End If
                End If
            Next
        Next

        ' This version was too restrictive, in A561 - A568, EP the TP for trades is
        ' 17:45 - 16:15 and for BBOs is 23:45 - 16:15

        ' If any two sessions overlap, than the TP is holosed, so from now on we
        ' can assume the TP is not haloed, as the TP starts after the end of the
        ' last BBO session and would have been flagged as holosed above.
        Return 0 ' everything is ok
    End Function

    ''' <summary>
    ''' Finds the session a time falls in. It returns the index of the last session whose open
    ''' is at or before dDiffDateZero, or -1 when the time is before the first open. bDMH is set
    ''' on every path: True for an exact open, or when the time is before that session's close.
    ''' The scan depends on the opens being in ascending order.
    ''' </summary>
    Private Function GetTradeSessionNumberInternal(ByRef adSessionOpen() As Date,
                                          ByRef adSessionClose() As Date,
                                          nNumSessions As Integer, dDiffDateZero As Date, nPeriod As enuPeriodicity,
                                          ByRef bDMH As Boolean) As Integer
        Dim nSlast As Integer
        Dim i As Integer
        Dim bFound As Boolean
        Dim dSessOpen As Date

        dSessOpen = adSessionOpen(0) ' loop optimsince no sess is before first sess of day

        For i = 0 To nNumSessions - 1
            dSessOpen = adSessionOpen(i)

            If dDiffDateZero = dSessOpen And Not bFound Then
                bDMH = True
                Return i
            ElseIf dDiffDateZero < dSessOpen And Not bFound Then
                nSlast = i - 1
                bFound = True
            End If

            ' Past every open, the candidate becomes the last session. Because the opens
            ' ascend, this can only hold before the first open later than the time, so it
            ' never overrides a session already found.
            If dDiffDateZero > dSessOpen Then
                nSlast = nNumSessions - 1
            End If
        Next

        If nSlast >= 0 Then
            ' Example with sessions 09:30-12:00 and 13:00-16:00. At 12:30 the result is 0 with
            ' bDMH False, a gap between sessions. At 13:30 it is 1 with bDMH True.
            If dDiffDateZero < adSessionClose(nSlast) Then
                bDMH = True
            Else
                bDMH = False
            End If
        Else
            bDMH = False
        End If

        Return nSlast
    End Function

    Private Function Quarter(dDate As Date) As Integer
        ' Months 1 to 3 give 1, 4 to 6 give 2, and so on. For example, May gives 2.
        Return ((dDate.Month - 1) \ 3) + 1
    End Function
End Class
