' Maps the bar dates of one periodicity and compression to integer trade bar offsets (TBOs) and
' back, and answers session, holiday, time-zone and date-bound questions by delegating to a
' CTradePeriod. A sorted array, madDate, caches bar dates so that TBO = mlFirstTBO + index; it is
' filled lazily on first lookup by CalculateTBOInitial and grown forward or backward on demand
' through CreateDateFromOffset and CreateOffsetFromDate, which both end in CalculateTBO. Most
' calls into the trade period take dates with UnfixDateDST applied, and their results go back
' through FixDateDST, so cached dates are in the DST-fixed form callers pass in. Initialize must
' run with a trade period before other members are used. Refresh and Reset rebuild the state, and
' Terminate notifies clients and drops the trade period.
Option Strict On
Imports CallaRo
Imports PelviLix

Partial Friend Class CTradePeriodPC
	Inherits CTradePeriodPCBase
	Implements INSTradePeriodPC

	''' <summary>
	''' Source of sessions, holidays, time zone and trade-date arithmetic. Apart from Description,
	''' members that read it do not check it for Nothing, so it must be set by Initialize, Refresh
	''' or the TradePeriod setter, and it is Nothing again after Terminate.
	''' </summary>
	Private moTradePeriod As CTradePeriod
	''' <summary>
	''' Number of live entries in madDate. Initialize sets it from the periodicity,
	''' CalculateTBOForward and CalculateTBOBackward add the bars they produced, and Terminate sets
	''' it to zero. The array is resized so that its length stays equal to this count.
	''' </summary>
	Private mlCount As Integer
	''' <summary>
	''' Bar dates in ascending order, with DST fix and offset applied. Index i holds the date of TBO
	''' mlFirstTBO + i. BinarySearchDate depends on this order, and CalculateTBO only stores
	''' strictly monotonic dates to keep it.
	''' </summary>
	Private madDate() As Date
	''' <summary>
	''' False until CalculateTBOInitial has filled madDate. While it is false, lookups go through
	''' CreateOffsetFromDate or CreateDateFromOffset, which perform that fill first.
	''' </summary>
	Private mbTBOInitialized As Boolean
	''' <summary>
	''' First and last trade dates produced by CalculateTBO. They are held without the FixDateDST
	''' step that madDate entries get, and they seed the next backward or forward extension.
	''' </summary>
	Private mdStartDate As Date = Date.MinValue
	Private mdEndDate As Date = Date.MinValue
	''' <summary>
	''' TBO of madDate(0). Starting at 500000 leaves room for backward growth, which subtracts the
	''' added bar count, while TBOs stay positive; callers treat a TBO of zero or less as invalid.
	''' </summary>
	Private mlFirstTBO As Integer = 500000
	''' <summary>
	''' Array index of the last ConvertDateToTBO hit inside the cache. It drives the next-bar
	''' shortcut there and seeds ValidateDate's static index; writes are made under SyncLock(Me).
	''' </summary>
	Private mlLastIndex As Integer = 0
	''' <summary>
	''' Valid date range, recomputed by UpdateDateBounds. Until the first computation mdMinDate is
	''' Date.MinValue, so the "dDate &lt; mdMinDate" guards let every date through.
	''' </summary>
	Private mdMinDate As Date = Date.MinValue
	Private mdMaxDate As Date = Date.MinValue
	''' <summary>
	''' Cached result of CalcNumBarsPerYear; zero means not yet computed.
	''' </summary>
	Private mlNumBarsPerYear As Integer

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Refresh rebuilds the array and bounds through Initialize. Afterwards, the TBO state and the
	''' bound fields go back to their defaults, so the next lookup recomputes bounds and refills the
	''' cache from scratch.
	''' </summary>
	Friend Overrides Sub Reset()
		Call Refresh(moTradePeriod)
		mbTBOInitialized = False
		mlFirstTBO = 500000
		mlLastIndex = 0
		mdStartDate = Date.MinValue
		mdEndDate = Date.MinValue
		mdMinDate = Date.MinValue
		mdMaxDate = Date.MinValue
	End Sub

	Public ReadOnly Property Periodicity() As enuPeriodicity
		Get
			Return mnPeriodicity
		End Get
	End Property

	Public ReadOnly Property Compression() As Short
		Get
			Return mnCompression
		End Get
	End Property

	Public ReadOnly Property BasePeriodicity() As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
		Get
			Return mnBasePeriodicity
		End Get
	End Property

	Public ReadOnly Property BaseCompression() As Short Implements INSTradePeriodPC.BaseCompression
		Get
			Return mnBaseCompression
		End Get
	End Property

	Friend Overrides ReadOnly Property Country() As String
		Get
			Return moTradePeriod.Country
		End Get
	End Property

	Friend Overrides ReadOnly Property Exchange() As String
		Get
			Return moTradePeriod.Exchange
		End Get
	End Property

	Friend Overrides ReadOnly Property CalculatedTimeZone() As CallaRo.enuNSTimeZone
		Get
			Return moTradePeriod.CalculatedTimeZone
		End Get
	End Property

	Public ReadOnly Property HasOvernightSessions() As Boolean Implements INSTradePeriodPC.HasOvernightSessions
		Get
			Return moTradePeriod.HasOvernightSessions
		End Get
	End Property

	Public Property TradePeriod() As CTradePeriod
		Get
			Return moTradePeriod
		End Get
		Set(ByVal Value As CTradePeriod)
			moTradePeriod = Value
		End Set
	End Property

	Public WriteOnly Property AllSessions() As Boolean
		Set(ByVal Value As Boolean)
			If moTradePeriod.AllSessions = Value Then Exit Property
		End Set
	End Property

	Public ReadOnly Property Description() As String
		Get
			If moTradePeriod Is Nothing Then
				Return "N/A"
			Else
				' The enum is converted with CStr, so its numeric value appears. For example,
				' country X, exchange Y, periodicity value 1 and compression 5 give "X;Y 1/5".
				Return moTradePeriod.Country & ";" & moTradePeriod.Exchange & " " & CStr(mnPeriodicity) & "/" & CStr(mnCompression)
			End If
		End Get
	End Property

	Public ReadOnly Property TickSize() As Double Implements INSTradePeriodPC.TickSize
		Get
			Return moTradePeriod.TickSize
		End Get
	End Property

	Public ReadOnly Property PriceModifier() As Double Implements INSTradePeriodPC.PriceModifier
		Get
			Return moTradePeriod.PriceModifier
		End Get
	End Property


	'----------------------------------------------------------------------------------------
	'	Interface Implementations
	'
	'----------------------------------------------------------------------------------------

	'----------------------------------------------------------------------------------------
	'	INSTradePeriodPC
	'
	'----------------------------------------------------------------------------------------

	Private ReadOnly Property INSTradePeriodPC_AllSessions() As Boolean Implements INSTradePeriodPC.AllSessions
		Get
			Return moTradePeriod.AllSessions
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_NumSessions() As Short Implements INSTradePeriodPC.NumSessions
		Get
			Return CShort(moTradePeriod.NumSessions)
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_NumDailySessions() As Short Implements INSTradePeriodPC.NumDailySessions
		Get
			Return CShort(moTradePeriod.NumDailySessions)
		End Get
	End Property

	''' <summary>
	''' The date is checked against mdMinDate, has its DST shift undone, is passed to the trade
	''' period for the session open at this periodicity, and the result is re-fixed for DST.
	''' SessionClose follows the same order.
	''' </summary>
	Private ReadOnly Property INSTradePeriodPC_SessionOpenDate(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
		Get
			If dWeekDate < mdMinDate Then
				Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionOpen", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dWeekDate))
			End If
			dWeekDate = moTradePeriod.UnfixDateDST(dWeekDate)
			Dim dDate As Date
			dDate = moTradePeriod.SessionOpenDate(dWeekDate, nSession, mnPeriodicity)
			dDate = moTradePeriod.FixDateDST(dDate)
			Return dDate
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_SessionCloseDate(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
		Get
			Dim dDate As Date
			If dWeekDate < mdMinDate Then
				Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionClose", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dWeekDate))
			End If
			dWeekDate = moTradePeriod.UnfixDateDST(dWeekDate)
			dDate = moTradePeriod.SessionCloseDate(dWeekDate, nSession, mnPeriodicity)
			dDate = moTradePeriod.FixDateDST(dDate)
			Return dDate
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
		Get
			Dim dDateZero As Date
			Dim dSessionDate As Date
			Dim nSessionNumber As Short
			Dim baNonDaily As Boolean

			' Dates before the lower bound raise error vbObjectError + 1001 rather than returning
			' a sentinel value.
			If dDate < mdMinDate Then
				Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionNumber", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
			End If
			dDate = moTradePeriod.UnfixDateDST(dDate)
			' The second argument of GetDateZero receives the session date, which is what
			' GetTradeSessionNumber is given; the returned zero date is not used further here.
			dDateZero = GetDateZero(dDate, dSessionDate)
			nSessionNumber = CShort(moTradePeriod.GetTradeSessionNumber(dSessionDate, mnPeriodicity, baNonDaily))
			' A negative session number, meaning outside every session, is reported as the last
			' session. For example, with NumSessions = 3 an intraday date outside the sessions
			' returns 2.
			If nSessionNumber < 0 Then
				nSessionNumber = CShort(IIf(IsIntradayPeriodicity(mnPeriodicity), moTradePeriod.NumSessions - 1, moTradePeriod.NumDailySessions - 1))
			End If
			Return nSessionNumber
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_Periodicity() As enuPeriodicity Implements INSTradePeriodPC.Periodicity
		Get
			Return mnPeriodicity
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_Compression() As Short Implements INSTradePeriodPC.Compression
		Get
			Return mnCompression
		End Get
	End Property

	Private Sub INSTradePeriodPC_SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
	End Sub

	Private ReadOnly Property INSTradePeriodPC_Symbol() As String Implements INSTradePeriodPC.Symbol
		Get
			Return moTradePeriod.Symbol
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_Country() As String Implements INSTradePeriodPC.Country
		Get
			Return moTradePeriod.Country
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_Exchange() As String Implements INSTradePeriodPC.Exchange
		Get
			Return moTradePeriod.Exchange
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_Offset() As Integer Implements INSTradePeriodPC.Offset
		Get
			Return mnOffset
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
		Get
			' Computed on first read only; the value is not cleared by Reset or Refresh.
			If mlNumBarsPerYear = 0 Then
				Call CalcNumBarsPerYear()
			End If
			Return mlNumBarsPerYear
		End Get
	End Property

	Private ReadOnly Property INSTradePeriodPC_TimeZone() As CallaRo.enuNSTimeZone Implements INSTradePeriodPC.TimeZone
		Get
			Return moTradePeriod.TimeZone.Id
		End Get
	End Property


	''' <summary>
	''' Stores the periodicity pair and sizes the initial cache. Compressed non-intraday sizes scale
	''' with the time elapsed since 10/23/1989. For example, daily with compression 5 after 12,000
	''' days gives CInt(12000 / 7 / 5) + 50 = 343 + 50 = 393 slots. This size is a starting point
	''' only, because lookups grow the array as needed.
	''' </summary>
	Friend Overrides Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short)
		moTradePeriod = oTradePeriod
		mnPeriodicity = nPeriodicity
		mnCompression = nCompression
		mnBasePeriodicity = nBasePeriodicity
		mnBaseCompression = nBaseCompression

		Select Case nPeriodicity
			' Intraday always starts with 350 slots, whatever the compression.
			Case enuPeriodicity.enuIntraday
				mlCount = 350
			Case enuPeriodicity.enuDaily
				If nCompression <> 1 Then
					' The Compression property returns mnCompression, which was assigned just
					' above, so this value is the new compression.
					mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 7 / Compression) + 50
				Else
					mlCount = 510
				End If
			Case enuPeriodicity.enuWeekly
				If nCompression <> 1 Then
					mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 7 / Compression) + 50
				Else
					mlCount = 110
				End If
			Case enuPeriodicity.enuMonthly
				If nCompression <> 1 Then
					mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 31 / Compression) + 25
				Else
					mlCount = 32
				End If
			Case enuPeriodicity.enuQuarterly
				If nCompression <> 1 Then
					mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 93 / Compression) + 25
				Else
					mlCount = 8
				End If

			Case enuPeriodicity.enuAnnual
				If nCompression <> 1 Then
					mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 360 / Compression) + 10
				Else
					mlCount = 2
				End If
			Case Else
				' Any other periodicity raises error vbObjectError + 1000 before the array is
				' sized.
				Err.Raise(vbObjectError + 1000, "CTradePeriodPC.Initialize", "Invalid PC: " & CStr(nPeriodicity) & "/" & CStr(nCompression))
		End Select
		' ReDim discards earlier contents. Refresh clears mbTBOInitialized before calling this
		' method, so the empty array is refilled on the next lookup instead of being read.
		ReDim madDate(mlCount - 1)
		' Requires moTradePeriod and the periodicity fields to be assigned, which the lines above
		' do.
		Call UpdateDateBounds()
		Call NotifyClients(PelviLix.ITradePeriodNotify.enuTradePeriodChangedType.nsTPNTypeInitial)
	End Sub

	''' <summary>
	''' Clearing mbTBOInitialized before Initialize makes the resized, empty array get rebuilt by
	''' CalculateTBOInitial on the next use.
	''' </summary>
	Friend Overrides Sub Refresh(ByVal oTradePeriod As CTradePeriod)
		moTradePeriod = oTradePeriod
		mbTBOInitialized = False
		Call Initialize(moTradePeriod, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression)
	End Sub

	Friend Overrides Sub Terminate()
		' Clients are notified while moTradePeriod is still set. After this method returns,
		' members that read the trade period fail until Initialize runs again.
		Call NotifyClients(ITradePeriodNotify.enuTradePeriodChangedType.nsTPNTypeTerminate)
		mlCount = 0
		ReDim madDate(0)
		mbTBOInitialized = False
		moTradePeriod = Nothing
	End Sub

	Friend Overrides Sub Destroy()
		Terminate()

		' Destroy also drops the client collection, so NotifyClients must not be called
		' afterwards, because its For Each needs mcolNotify to be set.
		mcolNotify = Nothing
		mlRefCount = 0
	End Sub


	Friend Sub NotifyClients(ByVal nMessage As ITradePeriodNotify.enuTradePeriodChangedType)
		Dim oNotify As PelviLix.ITradePeriodNotify
		' Nothing entries in the collection are skipped. Each remaining client receives this
		' object together with the current periodicity and compression.
		For Each oNotify In mcolNotify
			If Not (oNotify Is Nothing) Then
				oNotify.NotifyChange(Me, nMessage, mnPeriodicity, mnCompression)
			End If
		Next
	End Sub

	Private Function INSTradePeriodPC_MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
		' Synonym of ConvertTBOtoDate(ConvertDateToTBO(dDate))
		Dim lTBO As Integer
		' Snaps the date to the start of the cached bar that contains it, because ConvertDateToTBO
		' does a floor search. A failed conversion returns -1 and gives Date.MinValue here.
		lTBO = INSTradePeriodPC_ConvertDateToTBO(dDate)
		If (lTBO <= 0) Then
			Return Date.MinValue
		Else
			Return INSTradePeriodPC_ConvertTBOToDate(lTBO)
		End If
	End Function

	Private Function INSTradePeriodPC_ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
		Dim lIndex As Integer

		' Bullet-proof - if lTBO not valid then return invalid date
		If lTBO <= 0 Then Return Date.MinValue

		' Are we out of bounds or TBO not valid yet?
		lIndex = lTBO - mlFirstTBO
		' Any TBO outside the cached range, or any lookup before the first fill, goes to
		' CreateDateFromOffset, which fills or grows madDate. For example, with mlFirstTBO 500000
		' and mlCount 350, TBO 500349 is read directly, while TBO 500350 triggers growth.
		If lIndex >= mlCount Or lIndex < 0 Or Not mbTBOInitialized Then
			Return CreateDateFromOffset(lTBO)
		Else
			Return madDate(lIndex)
		End If
	End Function

	Private Function INSTradePeriodPC_ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
		Dim lIndex As Integer

		' Validate date parameter
		If dDate < mdMinDate Then
			' A date below the lower bound returns -1 instead of raising, so callers can test the
			' result.
			Return -1
		End If

		If Not mbTBOInitialized Then
			' In this case we do not want to recalc array when
			' someone is messing with dates in past; thus speeds
			' up initial plots.
			lIndex = CreateOffsetFromDate(dDate)
		ElseIf dDate < madDate(0) Or dDate > madDate(mlCount - 1) Then
			' A date outside the cached span goes to CreateOffsetFromDate, which grows the array.
			' That method returns an array index, so the mlFirstTBO adjustment below applies to
			' both paths. It raises error 1003 when the date is past mdMaxDate.
			lIndex = CreateOffsetFromDate(dDate)
		Else
			SyncLock (Me)
				' Shortcut for sequential scans. If the date falls in [madDate(last+1),
				' madDate(last+2)), the answer is last+1. For example, with last = 10, madDate(11)
				' = 9:30 and madDate(12) = 9:35, a query for 9:32 gives 11 without searching.
				If mlLastIndex + 2 < mlCount Then
					If dDate >= madDate(mlLastIndex + 1) And dDate < madDate(mlLastIndex + 2) Then
						' Quick test for next or current date
						lIndex = mlLastIndex + 1
					Else
						' No such luck - must do the hard work
						lIndex = BinarySearchDate(madDate, mlCount, dDate, False)
					End If
				Else
					' Near the end of the array the two-slot window does not fit, so a full floor
					' search is used. Because the date lies within madDate(0) to
					' madDate(mlCount-1), the result is never negative.
					lIndex = BinarySearchDate(madDate, mlCount, dDate, False)
				End If
				mlLastIndex = lIndex
			End SyncLock
		End If

		If lIndex < 0 Then
			Return -1
		Else

			' Adjust by offset
			Return lIndex + mlFirstTBO
		End If

	End Function

	''' <summary>
	''' Steps lNumBars bars from the bar that contains dDate; negative counts step back. For
	''' example, a date in TBO 500100 with lNumBars = -3 returns the date of TBO 500097.
	''' </summary>
	Private Function INSTradePeriodPC_DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
		Dim lTBO As Integer

		If dDate < mdMinDate Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateBarsAfter", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		' Shortcut avoids expensive lookup
		If lNumBars = 0 Then
			' With zero bars the input is returned unchanged, not snapped to its bar start.
			Return dDate
		End If
		lTBO = INSTradePeriodPC_ConvertDateToTBO(dDate)
		If (lTBO <= 0) Then
			Return Date.MinValue
		End If

		' ConvertTBOToDate may grow the cache to reach the target bar, and it returns
		' Date.MinValue when the target TBO is zero or less.
		INSTradePeriodPC_DateBarsAfter = INSTradePeriodPC_ConvertTBOToDate(lTBO + lNumBars)

	End Function

	Private Function INSTradePeriodPC_PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
		If dDate < mdMinDate Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_PrevTradeDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		' Same as DateBarsAfter with -1, which repeats the lower-bound check.
		Return INSTradePeriodPC_DateBarsAfter(dDate, -1)

	End Function


	Private Function INSTradePeriodPC_NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
		' Synonym of DateBarsAfter(dDate, 1)
		If dDate < mdMinDate Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_NextTradeDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		Return INSTradePeriodPC_DateBarsAfter(dDate, 1)

	End Function


	''' <summary>
	''' The result is the TBO difference, which is negative when dDate2 lies before dDate1. For
	''' example, TBOs 500010 and 500015 give 5.
	''' </summary>
	Private Function INSTradePeriodPC_NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
		Dim lTBO1 As Integer, lTBO2 As Integer
		If dDate1 < mdMinDate Or dDate2 < mdMinDate Then
			Err.Raise(vbObjectError + 1002, "INSTradePeriodPC_NumTradeBarsBetween", "Invalid dates: " & Format(dDate1) & ", " & Format(dDate2))
		End If
		lTBO1 = INSTradePeriodPC_ConvertDateToTBO(dDate1)
		lTBO2 = INSTradePeriodPC_ConvertDateToTBO(dDate2)
		' Conversion failures return -1 and are not checked separately before the subtraction.
		INSTradePeriodPC_NumTradeBarsBetween = lTBO2 - lTBO1
	End Function


	''' <summary>
	''' Returns whether dDate lands on a bar. On success it sets dValidDate to the bar date and lTBO
	''' to its offset. Daily and intraday dates are additionally tested against the trade session
	''' and mapped to the containing bar; failures set lTBO to -1 and dValidDate to Date.MinValue.
	''' </summary>
	Private Function INSTradePeriodPC_ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
		Dim dTargetDate As Date
		Dim dBaseTime As Date
		Dim lIndex As Integer
		Dim lIntervals As Integer
		Dim lBars As Integer
		Dim nSessionNum As Integer
		Dim dZeroDate As Date
		Dim dTempDate As Date
		Dim baNonDaily As Boolean

		If dDate < #1/1/1970# Then Return False

		If dDate < mdMinDate Then Return False

		'This is to speed up ValidateDate() function call inside looping. Figure out (by looking at the array) if the current requested
		'dDate is the exact next date item in the array
		Static ndxLast As Integer
		' ndxLast is a static local that persists per instance between calls and is not locked.
		' When the input equals the next cached date, it is returned at once. For example, with
		' ndxLast 41 and dDate = madDate(42), lTBO becomes mlFirstTBO + 42.
		If ndxLast + 1 < mlCount Then
			If dDate = madDate(ndxLast + 1) Then
				'OK, we hit the jack pot so save current index and stuff to
				'return back to the client and call it done
				dValidDate = madDate(ndxLast + 1)
				lTBO = mlFirstTBO + ndxLast + 1
				ndxLast = ndxLast + 1
				Return True
			End If
		End If


		' Attempt to get the TBO for the date.
		lTBO = INSTradePeriodPC_ConvertDateToTBO(dDate)

		' ConvertDateToTBO returns -1 for dates below mdMinDate or dates it cannot place.
		If (lTBO <= 0) Then
			' No TBO so this is an invalid date
			Return False
		End If


		'Save index for reuse
		ndxLast = mlLastIndex

		' The date is converted to an actual trade bar date (e.g., "23:00" = "2:15 PM ET on 12/6/2000")
		dValidDate = INSTradePeriodPC_ConvertTBOToDate(lTBO)

		' If the validated date is (within a second) the input date, the date is valid.
		' Otherwise daily and intraday dates are checked against the trade session and
		' mapped to the bar that contains them; a date outside the trade session gets
		' invalid TBO and valid date values.

		If ((dDate - dValidDate).Ticks < DATE_SECOND.Ticks) Then Return True

		' Weekly and coarser periodicities accept the snapped bar date without further session
		' checks.
		If Not mnPeriodicity = enuPeriodicity.enuDaily And Not mnPeriodicity = enuPeriodicity.enuIntraday Then Return True

		'If daily or intra-day per and sessionless, means that we want tradeless, then stop here for the trade-less case. We already converted the TBO.
		If moTradePeriod.AllSessions Then
			'Special case: a caller that processes every bar could make many calls with the same
			'reported date-time for a trade-less bar, so set the valid date to equal the input date
			'so that the caller can skip duplicates
			dValidDate = dDate

			' In all-sessions mode no session filtering is done, and the input date is echoed back
			' as dValidDate.
			Return True
		End If

		' With an offset in use, the cached date is used as the search target directly.
		If mnOffset <> 0 Then
			dTargetDate = dValidDate
		Else
			Select Case mnPeriodicity
				Case enuPeriodicity.enuDaily
					' Create session date zero for dDate
					dDate = moTradePeriod.UnfixDateDST(dDate)
					dZeroDate = GetDateZero(dDate, dTempDate)
					nSessionNum = moTradePeriod.GetTradeSessionNumber(dTempDate, mnPeriodicity, baNonDaily)
					' The date must be in a session and reported as non-daily by
					' GetTradeSessionNumber; otherwise the result is invalid.
					If nSessionNum < 0 Or Not baNonDaily Then
						' Invalid date (and TBO) since dDate not within trade session
						lTBO = -1
						dValidDate = Date.MinValue
						Return False
					End If
					If moTradePeriod.HasOvernightSessions Then Return True
					' The target combines the input's calendar day with the snapped bar's time of
					' day. Overnight-session markets return earlier with the snapped bar as is.
					dTargetDate = dDate.Date.Add(dValidDate.TimeOfDay)
				Case enuPeriodicity.enuIntraday
					' Dates outside every trade session are rejected before any bar arithmetic is
					' done.
					If Not InSessionInternal(dDate) Then
						' Invalid date (and TBO) since dDate not within trade session
						lTBO = -1
						dValidDate = Date.MinValue
						Return False
					End If
					' Map the date to the start of the bar that contains it
					dBaseTime = dDate.Date.Add(dValidDate.TimeOfDay)
					' The minutes from the base time are divided into whole bars. For example,
					' with compression 5, a base of 9:30 on the same day as dValidDate and an
					' input of 10:17, there are 47 minutes and 9 bars with a remainder of 2; no
					' decrement applies, so the target is 10:15. When dValidDate falls on an
					' earlier day, the base time is later than it and one bar is subtracted.
					lIntervals = CInt(DateDiff(DateInterval.Minute, dBaseTime, dDate))
					lBars = lIntervals \ mnCompression
					If lIntervals Mod mnCompression <> 0 Then
						If dBaseTime > dValidDate Then lBars = lBars - 1
					End If
					dTargetDate = DateAdd(DateInterval.Minute, lBars * mnCompression, dBaseTime)
				Case Else
					Return False
			End Select
		End If

		' Intraday bars and uncompressed periods need an exact match in the cache. Other periods
		' use a floor search.
		If mnPeriodicity = enuPeriodicity.enuIntraday OrElse mnCompression = 1 Then
			lIndex = BinarySearchDate(madDate, mlCount, dTargetDate, True)
		Else
			lIndex = BinarySearchDate(madDate, mlCount, dTargetDate, False)
		End If

		' An index of 0 is treated as a failure, the same as -1, so a match on the first cached
		' slot is reported invalid.
		If lIndex <= 0 Then
			lTBO = -1
			dValidDate = Date.MinValue
			Return False
		Else
			dValidDate = madDate(lIndex)
			lTBO = lIndex + mlFirstTBO
			Return True
		End If

	End Function

	''' <summary>
	''' Returns the daily trade date for dDate in adjustDate. It returns False only when the date is
	''' below mdMinDate; otherwise it returns True.
	''' </summary>
	Private Function INSTradePeriodPC_AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTZ As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate

		Dim dDateZero As Date
		Dim bNonDaily As Boolean


		If dDate < mdMinDate Then Return False

		' Adjust to exchange time (used for non-local feeds)
		If Not bLocalTZ Then
			' Applies the same conversion as DateTZExchangeToLocal, from the trade period's zone
			' to the system zone.
			dDate = moTradePeriod.TimeZone.ConvertDateTo(dDate, goSystemTimeZone, False)
		End If

		'First you check if you have a daily trade passed in and make sure that it is a daily trade
		GetDateZero(dDate, dDateZero)
		moTradePeriod.GetTradeSessionNumber(dDateZero, enuPeriodicity.enuDaily, bNonDaily)

		' Daily uses the cached bars: an in-session date snaps to its bar, and any other date
		' moves to the next bar. Other periodicities ask the trade period directly for the daily
		' date, bypassing the cache.
		If mnPeriodicity = enuPeriodicity.enuDaily Then
			If bNonDaily Then
				dAdjustDate = INSTradePeriodPC_MakeTradeDate(dDate)
			Else
				dAdjustDate = INSTradePeriodPC_NextTradeDate(dDate)
			End If
		Else
			If bNonDaily Then
				dAdjustDate = moTradePeriod.MakeTradeDate(dDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
			Else
				dAdjustDate = moTradePeriod.MakeNextTradeDate(dDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
			End If

			'When holidays are not ignored and dAdjustDate falls on a holiday
			'for daily data, move on to the next valid trade date
			If Not mbIgnoreHolidays Then
				' Repeats the step to the next daily trade date until it is off a holiday.
				While (moTradePeriod.IsHoliday(dAdjustDate))
					dAdjustDate = moTradePeriod.MakeNextTradeDate(dAdjustDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
				End While
			End If
		End If

		Return True

	End Function


	Private Function INSTradePeriodPC_MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
		' The floor here is 1/2/1970, not mdMinDate. The date is DST-unfixed, passed to the trade
		' period, and DST-fixed again.
		If dDate < #1/2/1970# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_MakeCloseDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		Dim dStandardTime As Date
		Dim dNewCloseDate As Date

		dStandardTime = moTradePeriod.UnfixDateDST(dDate)
		dNewCloseDate = moTradePeriod.MakeCloseDate(dStandardTime, mnPeriodicity)
		INSTradePeriodPC_MakeCloseDate = moTradePeriod.FixDateDST(dNewCloseDate)

	End Function

	Private Function INSTradePeriodPC_MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
		' Same DST round trip as MakeCloseDate, with the trade period's open date instead of its
		' close date.
		If dDate < #1/2/1970# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_MakeOpenDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		Dim dStandardTime As Date
		Dim dNewCloseDate As Date

		dStandardTime = moTradePeriod.UnfixDateDST(dDate)
		dNewCloseDate = moTradePeriod.MakeOpenDate(dStandardTime, mnPeriodicity)
		INSTradePeriodPC_MakeOpenDate = moTradePeriod.FixDateDST(dNewCloseDate)

	End Function


	'Function that should return the bar open date for the bar that contains the date passed in.
	Private Function INSTradePeriodPC_MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
		' Identical to MakeTradeDate.
		Return INSTradePeriodPC_MakeTradeDate(dDate)
	End Function

	'Function that should return the bar close date for the bar that contains the date passed in.
	Private Function INSTradePeriodPC_MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
		'We get the open date of the bar and we just add the pc to get to the end of the bar
		If IsIntradayPeriodicity(mnPeriodicity) Then
			' The close is one second before the next bar starts. For example, with compression 5
			' an open of 9:30:00 gives 9:34:59. Non-intraday bars use the trade period's close
			' date instead.
			Return INSTradePeriodPC_MakeTradeDate(dDate).AddSeconds(mnCompression * 60 - 1)
		Else
			Return INSTradePeriodPC_MakeCloseDate(dDate)
		End If
	End Function


	Private Function INSTradePeriodPC_InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
		Dim bInSession As Boolean, bNonDaily As Boolean
		Dim dNewDate As Date, dStandardTime As Date, iDayNumber As Integer
		Dim dDateZero As Date
		Dim dSessionDate As Date

		bInSession = False
		' The floor is 1/2/1970, not mdMinDate, and earlier dates raise error 1001.
		If dDate < #1/2/1970# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_InSession", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If

		dStandardTime = moTradePeriod.UnfixDateDST(dDate)
		dDateZero = GetDateZero(dStandardTime, dSessionDate)
		iDayNumber = moTradePeriod.GetTradeSessionNumber(dSessionDate, mnPeriodicity, bNonDaily)
		' Out of session, or not flagged as non-daily, leaves bInSession False.
		If iDayNumber < 0 Or bNonDaily = False Then
		ElseIf mbIgnoreHolidays Then
			bInSession = True
		Else
			' The trade period's indexed value for the session is added as ticks to the zero date
			' before the holiday test.
			dNewDate = dDateZero.AddTicks(moTradePeriod(iDayNumber).Ticks)
			bInSession = CBool(Not moTradePeriod.IsHoliday(dNewDate))
		End If

		Return bInSession

	End Function

	Private Function INSTradePeriodPC_DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
		If dDate < #1/1/1900# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateTZExchangeToLocal", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If
		' Converts from the trade period's time zone to the system zone, honouring bUseDST. The
		' 1/1/1900 floor is lower than that of the other methods.
		INSTradePeriodPC_DateTZExchangeToLocal = moTradePeriod.TimeZone.ConvertDateTo(dDate, goSystemTimeZone, bUseDST)

	End Function

	Private Function INSTradePeriodPC_DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
		If dDate < #1/1/1900# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateTZLocalToExchange", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If
		' The reverse direction of DateTZExchangeToLocal: from the system zone to the trade
		' period's zone.
		INSTradePeriodPC_DateTZLocalToExchange = goSystemTimeZone.ConvertDateTo(dDate, moTradePeriod.TimeZone, bUseDST)

	End Function

	Private Function INSTradePeriodPC_IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
		If dDate < #1/1/1900# Then
			Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_IsDuringDST", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & CStr(mnPeriodicity) & "/" & CStr(mnCompression) & ": Invalid date: " & Format(dDate))
		End If
		INSTradePeriodPC_IsDuringDST = moTradePeriod.TimeZone.DateInDaylightRange(dDate)
	End Function

	''' <summary>
	''' Range check, then first fill if needed. Any date within the cached span is accepted without
	''' a lookup. Outside the span, the bar count from the nearest cached end must stay below
	''' MaxTBOSize, and CreateOffsetFromDate must place the date; that call may grow the cache.
	''' </summary>
	Private Function INSTradePeriodPC_IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
		Dim lTempTBO As Integer
		Dim dTargetDate As Date
		Dim dBaseDate As Date

		' Bounds are refreshed here only before the first fill. After it, the stored mdMinDate and
		' mdMaxDate are used as they are.
		If Not mbTBOInitialized Then UpdateDateBounds()

		' Date within bounds?
		If dDate < mdMinDate Or dDate > mdMaxDate Then Return False

		If Not mbTBOInitialized Then
			If Not CalculateTBOInitial() Then Return False
			mbTBOInitialized = True
		End If

		' Simple tests are always valid
		If dDate > madDate(mlCount - 1) Then
			dTargetDate = madDate(mlCount - 1)
			dBaseDate = dDate
		ElseIf dDate < madDate(0) Then
			dTargetDate = dDate
			dBaseDate = madDate(0)
		Else
			' Shortcut avoids expensive lookup
			Return True
		End If


		' Discard valid dates that are very far away.
		' Compare difference with max tbo size value.

		lTempTBO = moTradePeriod.NumTradeBarsBetween(dTargetDate, dBaseDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
		' Rejects dates too many bars from the cache before any growth is attempted, so distant
		' dates cannot force a huge array.
		If Math.Abs(lTempTBO) >= MaxTBOSize(mnPeriodicity, mnCompression) Then
			Return False
		End If

		' Can we get a TBO from the date?
		If CreateOffsetFromDate(dDate) < 0 Then Return False

		' CreateOffsetFromDate returns -1 when the date cannot be placed, so reaching this line
		' means the date was placed and the cache covers it.
		Return True

	End Function

	Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
		Return moTradePeriod.IsHoliday(dDate)
	End Function

	Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
		Return moTradePeriod.GetHolidays(adHolidayStart, adHolidayEnd)
	End Function

	Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
		If bReverse Then
			' With bReverse the DST shift is removed, and otherwise it is applied.
			Return moTradePeriod.UnfixDateDST(dDate)
		Else
			Return moTradePeriod.FixDateDST(dDate)
		End If
	End Function


	Private Sub INSTradePeriodPC_GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
		' Bounds are recomputed on every call, and mdMaxDate moves with MyNow.
		UpdateDateBounds()
		dMinDate = mdMinDate
		dMaxDate = mdMaxDate

	End Sub

	'----------------------------------------------------------------------------------------
	'	Helper functions
	'
	'----------------------------------------------------------------------------------------
	Private Function CreateDateFromOffset(ByVal lTBO As Integer) As Date
		Dim lIndex As Integer
		Dim lGrowSize As Integer

		' Fills the cache if needed, then grows it toward the TBO plus GetGrowSize slack. For
		' example, with mlFirstTBO 500000, mlCount 350 and intraday, TBO 500400 gives 400 - 350 +
		' 500 = 550 new slots. TBO 499990 gives 10 + 500 = 510 slots before the start, after which
		' mlFirstTBO drops by the count produced.
		UpdateDateBounds()
		If Not mbTBOInitialized Then
			If Not CalculateTBOInitial() Then Return Date.MinValue
			mbTBOInitialized = True
		End If

		' Calculate offset forward into array
		lIndex = lTBO - mlFirstTBO
		If lIndex >= mlCount Then
			' Calculate array offset
			lGrowSize = lIndex - mlCount + GetGrowSize(True)
			' Rebuild TBOs forward
			If Not CalculateTBOForward(lGrowSize) Then Return Date.MinValue
		End If

		' Forward growth leaves mlFirstTBO unchanged, so the index is recomputed here for the
		' backward test.
		lIndex = lTBO - mlFirstTBO
		If lIndex < 0 Then
			lGrowSize = -lIndex + GetGrowSize(False)
			If Not CalculateTBOBackward(lGrowSize) Then Return Date.MinValue
			lIndex = lTBO - mlFirstTBO
		End If

		' Test index
		If lIndex < 0 Or lIndex > mlCount - 1 Then
			Return Date.MinValue
		End If

		' Return date
		Return madDate(lIndex)

	End Function

	''' <summary>
	''' Returns the array index of the bar that contains dDate, not the TBO, or -1. Out-of-range
	''' dates raise error vbObjectError + 1003. The forward or backward growth size is the
	''' trade-period bar count between the current end (or start) and the DST-unfixed target, plus
	''' GetGrowSize slack.
	''' </summary>
	Private Function CreateOffsetFromDate(ByVal dDate As Date) As Integer
		Dim lIndex As Integer
		Dim lGrowSize As Integer
		Dim dTargetDate As Date

		' Validate date
		UpdateDateBounds()
		If dDate < mdMinDate Or dDate > mdMaxDate Then
			Err.Raise(vbObjectError + 1003, "CalculateTBO", moTradePeriod.Country & ":" & moTradePeriod.Exchange & " PC=" & Format(mnPeriodicity) & "/" & Format(mnCompression) & ": Invalid date for TBO calculation.  Date=" & Format(dDate))
		End If

		If Not mbTBOInitialized Then
			' In this case we don't want to recalc array when
			' someone is messing with dates in the past; thus,
			' we speed up initial plots
			If Not CalculateTBOInitial() Then Return -1
			mbTBOInitialized = True
		End If

		' Rebuild if necessary
		If dDate > madDate(mlCount - 1) Then
			dTargetDate = moTradePeriod.UnfixDateDST(dDate)
			lGrowSize = moTradePeriod.NumTradeBarsBetween(mdEndDate, dTargetDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
			lGrowSize = lGrowSize + GetGrowSize(True)
			If Not CalculateTBOForward(lGrowSize) Then Return -1
		End If

		' Rebuild if necessary
		If dDate < madDate(0) Then
			dTargetDate = moTradePeriod.UnfixDateDST(dDate)
			lGrowSize = moTradePeriod.NumTradeBarsBetween(dTargetDate, mdStartDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
			lGrowSize = lGrowSize + GetGrowSize(False)
			If Not CalculateTBOBackward(lGrowSize) Then Return -1
		End If

		' Make sure date within bounds
		If dDate < madDate(0) Then
			' Backward growth stops at mdMinDate, so the date can still lie before the first bar.
			Return -1
		End If

		' Now find the date
		lIndex = BinarySearchDate(madDate, mlCount, dDate, False)
		If lIndex < 0 Then
			Return -1
		Else
			Return lIndex
		End If


	End Function

	''' <summary>
	''' Writes bar dates into madDate from lEndIndex - 1 down to lStartIndex when going backward, or
	''' from lStartIndex (plus 1 if it is above 0) up to lEndIndex when going forward, stepping bar
	''' by bar from dDate. It returns the number written, which the callers compare with the
	''' requested size to trim the array. It updates mdStartDate and mdEndDate as it goes.
	''' </summary>
	Private Function CalculateTBO(ByVal dDate As Date, ByVal lStartIndex As Integer, ByVal lEndIndex As Integer, ByVal bBackWards As Boolean) As Integer

		Dim lBarOffsetCount As Integer, lPos As Integer
		Dim dPrevDate As Date, dCurDate As Date

		' The seed date, with DST fix and offset applied, becomes the first comparison point; it
		' is not written itself. Each stored date must be strictly earlier (backward) or strictly
		' later (forward) than the previous stored one.
		dPrevDate = moTradePeriod.FixDateDST(dDate)
		AddDateOffset(dPrevDate)
		If bBackWards Then
			' Initialization
			lPos = lEndIndex - 1

			' Each pass takes the trade date one second before the previous one, which gives the
			' prior bar's start.
			Do While lPos >= lStartIndex
				' Find the next previous trade date.
				dDate = FixDate(dDate.AddSeconds(-1))
				dDate = moTradePeriod.MakeTradeDate(dDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
				If dDate = Date.MinValue Then
					Exit Do
				End If

				' Set the StartDate
				mdStartDate = dDate

				' Add to the array.
				'If NOT daily-or-hourly or
				'   (daily-or-hourly, but NOT 1, for example 2/N)
				If (mnPeriodicity <> enuPeriodicity.enuDaily Or (mnPeriodicity = enuPeriodicity.enuDaily And mnCompression > 1)) And _
				mnPeriodicity <> enuPeriodicity.enuIntraday Then
					' Add date offset if necessary.
					dCurDate = dDate
					' For compressed daily and all non-daily, non-intraday bars, a date on a
					' holiday is moved forward to the next daily trade date instead of being
					' dropped.
					AddDateOffset(dCurDate)
					If Not mbIgnoreHolidays Then
						Do While moTradePeriod.IsHoliday(dCurDate)
							dCurDate = moTradePeriod.MakeNextTradeDate(dCurDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
						Loop
					End If
					dCurDate = moTradePeriod.FixDateDST(dCurDate)
					' Equal dates are skipped silently, while out-of-order dates are logged and
					' skipped; either way lPos stays, so the slot is retried.
					If dCurDate >= dPrevDate Then
						If dCurDate > dPrevDate Then
							Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dPrevDate))
						End If
					Else
						' Add to the array.
						madDate(lPos) = dCurDate
						lPos = lPos - 1
						lBarOffsetCount = lBarOffsetCount + 1
						dPrevDate = dCurDate
					End If
				Else ' daily-or-hourly
					'Check that the date passed in is a valid trading date
					dCurDate = dDate
					AddDateOffset(dCurDate)
					'If we are not ignoring holidays then we skip it if it is a holiday
					If mbIgnoreHolidays = True OrElse moTradePeriod.IsHoliday(dDate) = False Then
						dCurDate = moTradePeriod.FixDateDST(dCurDate)
						If dCurDate >= dPrevDate Then
							If dCurDate > dPrevDate Then
								Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dPrevDate))
							End If
						Else
							' Add to the array.
							madDate(lPos) = dCurDate
							lPos = lPos - 1
							lBarOffsetCount = lBarOffsetCount + 1
							dPrevDate = dCurDate
						End If
					End If
				End If
				' Min practical date for TBO calculations
				If dCurDate < mdMinDate Then
					Exit Do
				End If
			Loop
		Else
			' Find the first date
			If lStartIndex > 0 Then
				' Slot lStartIndex already holds the existing last date during growth. The initial
				' fill, which passes 0, starts writing at slot 0.
				lPos = lStartIndex + 1
			Else
				lPos = lStartIndex
			End If

			Do While lPos <= lEndIndex
				' Find the next trade date.
				dDate = moTradePeriod.MakeNextTradeDate(dDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)

				' Check for error.
				If dDate = Date.MinValue Then
					Exit Do
				End If

				' Set the EndDate
				mdEndDate = dDate

				' Set the StartDate
				If lPos = 0 Then
					' During the initial forward fill, the date written to slot 0 becomes the
					' start date.
					mdStartDate = dDate
				End If

				' Add to the array.
				'If NOT daily-or-hourly or
				'   (daily-or-hourly, but NOT 1, for example 2/N)
				If (mnPeriodicity <> enuPeriodicity.enuDaily Or (mnPeriodicity = enuPeriodicity.enuDaily And mnCompression > 1)) And _
				mnPeriodicity <> enuPeriodicity.enuIntraday Then
					' Add date offset if necessary.
					dCurDate = dDate
					AddDateOffset(dCurDate)
					If Not mbIgnoreHolidays Then
						Do While moTradePeriod.IsHoliday(dCurDate)
							dCurDate = moTradePeriod.MakeNextTradeDate(dCurDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
						Loop
					End If
					dCurDate = moTradePeriod.FixDateDST(dCurDate)
					' Mirrors the backward checks: a candidate must be later than the last stored
					' date.
					If dCurDate <= dPrevDate Then
						If dCurDate < dPrevDate Then
							Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dPrevDate))
						End If
					Else
						' Add to the array.
						madDate(lPos) = dCurDate
						lPos = lPos + 1
						lBarOffsetCount = lBarOffsetCount + 1
						dPrevDate = dCurDate
					End If
				Else ' daily-or-hourly
					'Check that the date passed in is a valid trading date
					dCurDate = dDate
					AddDateOffset(dCurDate)
					If mbIgnoreHolidays = True OrElse moTradePeriod.IsHoliday(dDate) = False Then
						dCurDate = moTradePeriod.FixDateDST(dCurDate)
						If dCurDate <= dPrevDate Then
							If dCurDate < dPrevDate Then
								Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dPrevDate))
							End If
						Else
							' Add to the array.
							madDate(lPos) = dCurDate
							lPos = lPos + 1
							lBarOffsetCount = lBarOffsetCount + 1
							dPrevDate = dCurDate
						End If
					End If
				End If

				' Max practical date for TBO calculations
				If mnPeriodicity <= enuPeriodicity.enuDaily And dCurDate > mdMaxDate Then
					Exit Do
				End If
			Loop
		End If

		CalculateTBO = lBarOffsetCount

	End Function

	Private Function BinarySearchDate(ByRef adVals() As Date, ByVal lNumVals As Integer, ByVal dSearchVal As Date, ByVal bExactMatch As Boolean) As Integer

		Dim lIndex As Integer

		' Array.BinarySearch returns the bitwise complement of the insertion point when there is
		' no match. Not lIndex - 1 turns that into the last smaller element. For example, for
		' [9:30, 9:35, 9:40], searching 9:37 returns -3, Not gives 2, and minus 1 gives 1 (9:35);
		' searching 9:00 gives -1, and 10:00 gives 2.
		lIndex = [Array].BinarySearch(adVals, 0, lNumVals, dSearchVal)

		If lIndex < 0 Then
			If bExactMatch Then
				Return -1
			Else
				lIndex = (Not lIndex) - 1
				If lIndex < 0 Or lIndex > lNumVals Then Return -1
			End If
		End If
		Return lIndex

	End Function

	Private Sub MoveDateArray(ByRef adDate() As Date, ByVal lTo As Integer, ByVal lFrom As Integer, ByVal lCount As Integer)
		Dim alTmp() As Date
		Dim i As Integer

		' Copies through a temporary buffer so that overlapping source and destination ranges are
		' handled in either direction.
		If lTo = lFrom Then Exit Sub

		ReDim alTmp(0 To lCount - 1)
		For i = 0 To lCount - 1
			alTmp(i) = adDate(lFrom + i)
		Next
		For i = 0 To lCount - 1
			adDate(lTo + i) = alTmp(i)
		Next

	End Sub


	''' <summary>
	''' Seeds the cache. The last slot gets the initial end date, with offset and DST fix applied.
	''' The rest is filled backward from it; for compressed daily-and-coarser periods it is instead
	''' filled forward from 10/23/1989, the anchor Initialize uses for sizing. nStepLast is logged
	''' if an exception occurs, and in that case the function returns False.
	''' </summary>
	Private Function CalculateTBOInitial() As Boolean
		Dim nStepLast As Short

		Try
			' Value defaults
			nStepLast = 1

			' Date value is endpoint
			mdEndDate = DetermineInitialDate()
			AddDateOffset(mdEndDate)

			nStepLast = 2

			' First TBO value
			mlFirstTBO = 500000

			nStepLast = 3

			' Set initial value
			madDate(mlCount - 1) = moTradePeriod.FixDateDST(mdEndDate)

			nStepLast = 5
			' Calculate the new dates from the initial end date
			If mnPeriodicity >= enuPeriodicity.enuDaily And mnCompression <> 1 Then
				' Avoids recalc for future dates
				If CalculateTBO(#10/23/1989#, 0, mlCount - 1, False) < 0 Then
					Return False
				End If
			Else
				If CalculateTBO(mdEndDate, 0, mlCount - 1, True) < 0 Then
					Return False
				End If
			End If

			Return True
		Catch ex As Exception
			modOTError.Log(Description & ": CalculateTBOInitial failed. Err=" & CStr(Err.Number) & ", " & Err.Description & ", Step=" & CStr(nStepLast) & ", mlCount=" & CStr(mlCount))
			modOTError.LogError(ex, Err.Number, Err.Description, False)
		End Try

	End Function

	Private Function CalculateTBOForward(ByVal lGrowSize As Integer) As Boolean
		Dim lNewCount As Integer
		Dim lGrownCount As Integer

		lNewCount = mlCount + lGrowSize
		' ReDim Preserve keeps the existing dates at indices 0 to mlCount - 1. CalculateTBO starts
		' writing at mlCount because it is given lStartIndex = mlCount - 1.
		ReDim Preserve madDate(0 To lNewCount - 1)

		' Rebuild forward to 1 + number of elements
		lGrownCount = CalculateTBO(mdEndDate, mlCount - 1, lNewCount - 1, False)

		If lGrownCount < 0 Then
			Return False
		End If

		' Trims unused tail slots so that the array length matches the new mlCount.
		If lGrownCount < lGrowSize Then
			ReDim Preserve madDate(0 To mlCount + lGrownCount - 1)
		End If


		mlCount = mlCount + lGrownCount
		Return True

	End Function

	Private Function CalculateTBOBackward(ByVal lGrowSize As Integer) As Boolean
		Dim lNewCount As Integer
		Dim lGrownCount As Integer

		lNewCount = mlCount + lGrowSize
		' The existing dates are shifted to start at lGrowSize, and the gap below is filled
		' backward from slot lGrowSize - 1.
		ReDim Preserve madDate(0 To lNewCount - 1)

		' Move data to new position
		Call MoveDateArray(madDate, lGrowSize, 0, mlCount)

		' New count is number of elements we want to grow.
		lGrownCount = CalculateTBO(mdStartDate, 0, lGrowSize, True)
		If lGrownCount < 0 Then
			Return False
		End If

		' If fewer bars were produced, the filled block and the old data are moved down to slot 0.
		' For example, with mlCount 350, growth 510 and 300 produced, slots 210 to 859 move to 0,
		' the array is trimmed to 650, and mlFirstTBO drops by 300.
		If lGrownCount < lGrowSize Then

			' Rebuild array
			MoveDateArray(madDate, 0, lGrowSize - lGrownCount, mlCount + lGrownCount)
			ReDim Preserve madDate(0 To mlCount + lGrownCount - 1)
		End If

		' Update array globals
		mlCount = mlCount + lGrownCount
		' Lowering mlFirstTBO by the prepended count keeps every existing TBO pointing to the same
		' date.
		mlFirstTBO = mlFirstTBO - lGrownCount
		Return True

	End Function

	''' <summary>
	''' Slack added on top of the bars actually needed. Backward growth gets more slack than forward
	''' growth for every periodicity except intraday and unknown values, which use 500 both ways.
	''' </summary>
	Private Function GetGrowSize(ByVal bForward As Boolean) As Integer
		Select Case mnPeriodicity
			Case enuPeriodicity.enuIntraday
				Return 500
			Case enuPeriodicity.enuDaily
				Return CInt(IIf(bForward, 100, 500))
			Case enuPeriodicity.enuWeekly
				Return CInt(IIf(bForward, 50, 200))
			Case enuPeriodicity.enuMonthly
				Return CInt(IIf(bForward, 30, 100))
			Case enuPeriodicity.enuQuarterly
				Return CInt(IIf(bForward, 10, 50))
			Case enuPeriodicity.enuAnnual
				Return CInt(IIf(bForward, 10, 30))
			Case Else
				Return 500
		End Select
	End Function

	Private Sub UpdateDateBounds()
		Select Case mnPeriodicity
			Case enuPeriodicity.enuIntraday
				' The upper bound is a fixed span past MyNow, capped at 1/18/2038, then moved to
				' the next trade date, off holidays, and DST-fixed.
				mdMaxDate = DateAdd(DateInterval.Day, 3650, MyNow)
			Case enuPeriodicity.enuDaily
				mdMaxDate = DateAdd(DateInterval.Day, 10000, MyNow)
			Case enuPeriodicity.enuWeekly
				mdMaxDate = DateAdd(DateInterval.WeekOfYear, 1000, MyNow)
			Case enuPeriodicity.enuMonthly
				mdMaxDate = DateAdd(DateInterval.Month, 1000, MyNow)
			Case enuPeriodicity.enuQuarterly
				mdMaxDate = DateAdd(DateInterval.Quarter, 500, MyNow)
			Case enuPeriodicity.enuAnnual
				mdMaxDate = DateAdd(DateInterval.Year, 100, MyNow)
			Case Else
				mdMaxDate = DateAdd(DateInterval.Day, 100, MyNow)
		End Select

		' Maximum date
		If mdMaxDate > #1/18/2038# Then mdMaxDate = #1/18/2038#
		mdMaxDate = moTradePeriod.MakeNextTradeDate(mdMaxDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
		If Not mbIgnoreHolidays Then
			Do While moTradePeriod.IsHoliday(mdMaxDate)
				mdMaxDate = moTradePeriod.MakeNextTradeDate(mdMaxDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
			Loop
		End If
		mdMaxDate = moTradePeriod.FixDateDST(mdMaxDate)

		' Min practical date

		If mdMinDate <> Date.MinValue AndAlso mdMinDate < mdMaxDate Then Return

		Dim dMinDate As Date, nMinutesPerDay As Integer
		Dim dCurDate As Date
		Dim lBarCount As Integer
		Dim lTBOCount As Integer
		Dim nBufferDays As Integer
		Dim oTP As CTradePeriod

		' mdMinDate is recomputed only when it is unset or no longer below mdMaxDate. Non-intraday
		' periodicities use 1/1/1970. Intraday steps back from the first cached date, or from
		' MyNow, by one day per nBufferDays TBOs between mlFirstTBO and 2 * nBufferDays.
		If mnPeriodicity <> enuPeriodicity.enuIntraday Then
			mdMinDate = #1/1/1970#
		Else
			'Intraday
			dCurDate = GetDateZero(mdMaxDate, dMinDate)

			oTP = moTradePeriod
			For lBarCount = 0 To oTP.NumSessions - 1
				Dim i As Integer
				' Session length in minutes, rounded up to whole bars. For example, a 390-minute
				' session at compression 7 gives 55 bars plus 1 for the remainder of 5, which is
				' 56.
				i = CInt(DateDiff(DateInterval.Minute, dCurDate.AddTicks(oTP(lBarCount).Ticks), dCurDate.AddTicks(oTP.SessionClose(lBarCount).Ticks)))
				' Convert to number of bars
				nMinutesPerDay = nMinutesPerDay + (i \ mnCompression)

				If i Mod mnCompression > 0 Then
					nMinutesPerDay = nMinutesPerDay + 1
				End If
			Next
			oTP = Nothing

			' CInt rounds the result. For example, 78 bars per day gives 78 / 7 + 1 = 12.14, so
			' 12.
			nBufferDays = CInt(nMinutesPerDay / 7 + 1)

			If mbTBOInitialized And mlCount > 0 Then
				mdMinDate = madDate(0)
			Else
				mdMinDate = MyNow
			End If

			' Max delimit bars
			lTBOCount = mlFirstTBO
			' With mlFirstTBO 500000 and nBufferDays 12, the loop would take about 41,665 one-day
			' steps, so unless the start date is more than about 114 years after 1/1/1970, the
			' floor below ends it.
			Do While lTBOCount > 2 * nBufferDays
				mdMinDate = DateAdd(DateInterval.Day, -1, mdMinDate)
				If mdMinDate < #1/1/1970# Then
					' Avoid dates less than 1/1/1970
					mdMinDate = #1/1/1970#
					Exit Do
				End If

				lTBOCount = lTBOCount - nBufferDays
			Loop
		End If

		' Adjust min date from exchange time
		mdMinDate = moTradePeriod.MakeTradeDate(mdMinDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)

		' Moves forward past the 1970 floor and, unless holidays are ignored, past holidays.
		' Intraday steps a daily trade date at a time.
		Do While mdMinDate <= #1/1/1970# OrElse ((Not mbIgnoreHolidays) AndAlso moTradePeriod.IsHoliday(mdMinDate))
			' Increment a day
			If IsIntradayPeriodicity(mnPeriodicity) Then
				mdMinDate = moTradePeriod.MakeNextTradeDate(mdMinDate, enuPeriodicity.enuDaily, 1, mbIgnoreHolidays)
			Else
				mdMinDate = moTradePeriod.MakeNextTradeDate(mdMinDate, mnPeriodicity, 1, mbIgnoreHolidays)
			End If

		Loop

		mdMinDate = moTradePeriod.FixDateDST(mdMinDate)

	End Sub


	''' <summary>
	''' Daily is fixed at 260 and weekly at 52; every other non-intraday periodicity is 1. Intraday
	''' multiplies 260 by the number of bars in session 0 on MyNow; for example, a 390-minute
	''' session at compression 5 gives 260 * 78 = 20,280.
	''' </summary>
	Private Sub CalcNumBarsPerYear()

		Select Case mnPeriodicity
			Case enuPeriodicity.enuDaily
				mlNumBarsPerYear = 260
			Case enuPeriodicity.enuWeekly
				mlNumBarsPerYear = 52
			Case enuPeriodicity.enuIntraday
				Dim bd As Date
				Dim ed As Date
				Dim dNow As Date

				dNow = MyNow
				' These calls raise error 1001 if MyNow is before mdMinDate.
				bd = INSTradePeriodPC_SessionOpenDate(dNow, 0)
				ed = INSTradePeriodPC_SessionCloseDate(dNow, 0)
				mlNumBarsPerYear = CInt(260 * (Math.Abs(ed.Ticks - bd.Ticks) / (mnCompression * DATE_MINUTE.Ticks)))
			Case Else
				mlNumBarsPerYear = 1
		End Select
	End Sub

	Private Function InSessionInternal(ByVal dDate As Date) As Boolean
		' Easy test to see if date is within trade session
		Dim dDateZero As Date
		Dim dSessionDate As Date
		Dim bNonDaily As Boolean
		Dim lSessionNumber As Integer

		dDate = moTradePeriod.UnfixDateDST(dDate)

		' Create session date zero for dDate
		dDateZero = GetDateZero(dDate, dSessionDate)
		lSessionNumber = moTradePeriod.GetTradeSessionNumber(dSessionDate, mnPeriodicity, bNonDaily)
		' Same session test as InSession, without the holiday check, and without raising for early
		' dates.
		Return bNonDaily AndAlso Not (lSessionNumber < 0)

	End Function


	Private Function DetermineInitialDate() As Date
		' Determine the initial end date and check against limits
		Dim dDate As Date
		Dim nPeriodicity As enuPeriodicity
		Dim nCompression As Short

		dDate = MyNow
		nPeriodicity = mnPeriodicity
		nCompression = mnCompression


		' Compressed non-intraday bars take their initial date from the next coarser periodicity
		' with compression 1. For example, weekly with compression 2 uses monthly with compression
		' 1; annual keeps annual.
		If Not IsIntradayPeriodicity(mnPeriodicity) AndAlso mnCompression > 1 Then
			Select Case mnPeriodicity
				Case enuPeriodicity.enuDaily
					nPeriodicity = enuPeriodicity.enuWeekly
				Case enuPeriodicity.enuWeekly
					nPeriodicity = enuPeriodicity.enuMonthly
				Case enuPeriodicity.enuMonthly
					nPeriodicity = enuPeriodicity.enuQuarterly
				Case enuPeriodicity.enuQuarterly
					nPeriodicity = enuPeriodicity.enuAnnual
				Case enuPeriodicity.enuAnnual
				Case Else
					Throw New ApplicationException("Invalid periodicity: " & mnPeriodicity.ToString)
			End Select
			nCompression = 1
		End If

		Dim dDateTmp As Date
		' The date is the next trade date at or after one hour past MyNow. If it lands on a
		' holiday, it steps back one second at a time to the prior trade date until it is off
		' holidays.
		dDateTmp = moTradePeriod.MakeNextTradeDate(dDate.AddHours(1), nPeriodicity, nCompression, mbIgnoreHolidays)
		'If holidays are not ignored, step back from a holiday to the previous trade date
		'so that bars are still built for the initial date.
		If Not mbIgnoreHolidays Then
			While moTradePeriod.IsHoliday(dDateTmp)
				dDateTmp = dDateTmp.AddSeconds(-1)
				dDateTmp = moTradePeriod.MakeTradeDate(dDateTmp, nPeriodicity, nCompression, mbIgnoreHolidays)
			End While
		End If
		Return dDateTmp

	End Function

	Private Sub AddDateOffset(ByRef dDate As Date)
		' Add date offset if necessary.
		If mnOffset = 0 Then Exit Sub

		Select Case mnOffsetPeriodicity
			Case enuPeriodicity.enuIntraday
				dDate = dDate.AddMinutes(mnOffset)
			Case enuPeriodicity.enuDaily
				dDate = dDate.AddDays(mnOffset)
			Case enuPeriodicity.enuWeekly
				dDate = dDate.AddDays(mnOffset * 5)
			Case enuPeriodicity.enuMonthly
				dDate = dDate.AddMonths(CInt(mnOffset))
			Case enuPeriodicity.enuQuarterly
				dDate = dDate.AddMonths(mnOffset * 3)
			Case enuPeriodicity.enuAnnual
				dDate = dDate.AddYears(mnOffset)
			Case Else
				Throw New NotSupportedException(String.Format("{0} not suported as trade period offset", mnOffsetPeriodicity))
		End Select
	End Sub

End Class
