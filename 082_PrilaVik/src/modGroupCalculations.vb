' Builds a market-cap-weighted group composite index from per-symbol daily bars, or from
' market-cap totals stored earlier, and provides correlation, beta and relative-strength figures
' between two close series. The composite walks every calendar day from the earliest to the latest
' date in the inputs. For each day it collects the symbols with a usable quote, turns their prices
' into market caps, and updates the divisor as symbols enter, leave or change share counts. It
' then divides summed caps by that divisor to produce a bar. The first bar is pinned at
' BASE_PRICE, and later divisor changes keep the level continuous across membership changes.
Option Strict On
Option Explicit On

Imports System.Collections.Specialized
Imports PrilaVik.modPrilaVikStorage


Public Module modGroupCalculations

    ''' <summary>
    ''' Level of the first composite bar: the starting divisor is total close cap divided by this
    ''' value, so day one closes at 100.00.
    ''' </summary>
    Private Const BASE_PRICE As Single = 100.0#

    ''' <summary>
    ''' Market-cap values for one date: a single symbol's caps, or a group total built with Add.
    ''' CompareTo also accepts a bare Date, so Array.BinarySearch can look up an element by date,
    ''' provided the array is sorted ascending by dDate.
    ''' </summary>
    Structure TypeMarketCap
        Implements IComparable

        Friend dCapHigh As Double
        Friend dCapLow As Double
        Friend dCapOpen As Double
        Friend dCapClose As Double
        Friend fVolume As Single
        Friend dDate As Date

        ''' <summary>
        ''' Zeroes every figure and sets the date to DateTime.MinValue so the value can be reused as
        ''' an accumulator.
        ''' </summary>
        Friend Sub Reset()
            dCapHigh = 0.0#
            dCapLow = 0.0#
            dCapOpen = 0.0#
            dCapClose = 0.0#
            fVolume = 0.0#
            dDate = DateTime.MinValue
        End Sub

        ''' <summary>
        ''' Adds the price caps and volume field by field and leaves dDate unchanged, so the caller
        ''' sets the date of a running total separately.
        ''' </summary>
        Friend Sub Add(tMarketCap As TypeMarketCap)
            dCapHigh += tMarketCap.dCapHigh
            dCapLow += tMarketCap.dCapLow
            dCapOpen += tMarketCap.dCapOpen
            dCapClose += tMarketCap.dCapClose
            fVolume += tMarketCap.fVolume
        End Sub

        ''' <summary>
        ''' Sums only the first nNumMarketCap elements, because callers pass arrays that may be
        ''' longer than the count of active symbols.
        ''' </summary>
        Friend Sub Add(atMarketCap() As TypeMarketCap, nNumMarketCap As Integer)
            Dim n As Integer
            For n = 0 To nNumMarketCap - 1
                Add(atMarketCap(n))
            Next
        End Sub

        ''' <summary>
        ''' A structure argument is compared by its dDate; any other argument is cast to Date, and
        ''' anything that is not a Date makes the cast throw.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf (obj) Is TypeMarketCap Then
                Dim tOther As TypeMarketCap = DirectCast(obj, TypeMarketCap)
                Return CompareDates(dDate, tOther.dDate)
            Else
                Return CompareDates(dDate, DirectCast(obj, Date))
            End If
        End Function

    End Structure

    ''' <summary>
    ''' Cap movement between consecutive bars. It holds today's total close cap, the prior bar's
    ''' total, and the cap that entered or left through new, dropped or re-weighted symbols. The
    ''' divisor rescaling reads these figures.
    ''' </summary>
    Structure TypeMarketCapChange
        Implements IComparable

        Friend dDate As Date
        Friend dCapCurrent As Double
        Friend dCapPrior As Double
        Friend dCapAdded As Double
        Friend dCapRemoved As Double

        ''' <summary>
        ''' Clears all four cap figures and the date before a fresh sum is built.
        ''' </summary>
        Friend Sub Reset()
            dCapCurrent = 0.0#
            dCapPrior = 0.0#
            dCapAdded = 0.0#
            dCapRemoved = 0.0#
            dDate = DateTime.MinValue
        End Sub

        ''' <summary>
        ''' Sums the four cap figures and keeps this instance's date.
        ''' </summary>
        Friend Sub Add(tMarketCapChange As TypeMarketCapChange)
            dCapCurrent += tMarketCapChange.dCapCurrent
            dCapPrior += tMarketCapChange.dCapPrior
            dCapAdded += tMarketCapChange.dCapAdded
            dCapRemoved += tMarketCapChange.dCapRemoved
        End Sub

        ''' <summary>
        ''' Accumulates only the first nNumMarketCapChange entries.
        ''' </summary>
        Friend Sub Add(atMarketCapChange() As TypeMarketCapChange, nNumMarketCapChange As Integer)
            Dim n As Integer
            For n = 0 To nNumMarketCapChange - 1
                Add(atMarketCapChange(n))
            Next
        End Sub

        ''' <summary>
        ''' Uses the same date-based ordering as TypeMarketCap, so change arrays can also be
        ''' searched by Date.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf (obj) Is TypeMarketCapChange Then
                Dim tOther As TypeMarketCapChange = DirectCast(obj, TypeMarketCapChange)
                Return CompareDates(dDate, tOther.dDate)
            Else
                Return CompareDates(dDate, DirectCast(obj, Date))
            End If
        End Function

    End Structure

    ''' <summary>
    ''' Entry point for column-oriented data. It converts each symbol's parallel date/price/volume
    ''' arrays into bar arrays and passes them to the bar-based overload. The market-cap and
    ''' active-symbol outputs of that overload are discarded. When nNumSymbols is zero or negative
    ''' it returns 0 and leaves every output untouched.
    ''' </summary>
    Friend Function CalculateGroupComposite(tSymbol As TypeSymbol, nNumSymbols As Integer, ByRef atSymbols() As TypeSymbol, _
        ByRef adDate()() As Date, ByRef afOpen()() As Single, afHigh()() As Single, ByRef afLow()() As Single, ByRef afClose()() As Single, _
        ByRef afVolume()() As Single, ByRef afOpenInt()() As Single, ByRef anNumBars() As Integer, ByRef adSymbolSharesOut() As Double, _
        ByRef adDivisors() As Double, ByRef atGroupBars() As TypeBar) As Integer

        If nNumSymbols > 0 Then

            Dim nSymbol As Integer
            Dim atSymbolData(nNumSymbols - 1)() As TypeBar
            For nSymbol = 0 To nNumSymbols - 1
                Call ConvertArraysToBars(adDate(nSymbol), afOpen(nSymbol), afHigh(nSymbol), afLow(nSymbol), afClose(nSymbol), _
                    afVolume(nSymbol), afOpenInt(nSymbol), anNumBars(nSymbol), atSymbolData(nSymbol))
            Next

            ' Nothing and 0 go to ByRef parameters here, so the callee's writes to them land in
            ' temporaries that are discarded.
            Return CalculateGroupComposite(tSymbol, nNumSymbols, atSymbols, adSymbolSharesOut, atSymbolData, adDivisors, atGroupBars, Nothing, Nothing, _
                0, Nothing, Nothing, Nothing)

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Produces one composite bar per calendar day on which at least one symbol has a valid quote
    ''' and positive shares outstanding, and returns the bar count. The output arrays are first
    ''' sized for every day in the range and then trimmed to the bars written. The prior-day
    ''' snapshot (symbols, shares, caps) advances only when a bar is stored, so each cap change is
    ''' measured against the last stored bar.
    ''' </summary>
    Friend Function CalculateGroupComposite(tSymbol As TypeSymbol, nNumSymbols As Integer, ByRef atSymbols() As TypeSymbol, _
        ByRef adSymbolSharesOut() As Double, ByRef atSymbolData()() As TypeBar, ByRef adDivisors() As Double, ByRef atGroupBars() As TypeBar, _
        ByRef atMarketCap() As TypeMarketCap, ByRef atMarketCapChange() As TypeMarketCapChange, ByRef nSymbolsActive As Integer, _
        ByRef colActiveSymbols As StringCollection, ByRef adActiveShares() As Double, ByRef atActiveQuotes() As TypeQuote) As Integer

        Dim dMinDate As Date = Date.MaxValue
        Dim dMaxDate As Date = Date.MinValue
        DetermineMinMaxDates(nNumSymbols, atSymbolData, dMinDate, dMaxDate)

        Dim dCurrentDate As Date = dMinDate

        Dim nBar As Integer
        Dim adPriorShares() As Double
        Dim colPriorSymbols As StringCollection = Nothing
        Dim nSymbolsPriorDate As Integer
        Dim atPriorMarketCap() As TypeMarketCap
        Dim atCurrentMarketCap() As TypeMarketCap
        Dim dDivisor As Double
        Dim tCapChange As TypeMarketCapChange

        ' One slot per day, inclusive: a gap of 2 days between the first and last dates gives
        ' DateDiff 2, so the arrays get indices 0 to 2.
        Dim nNumBars As Integer = CInt(DateDiff(DateInterval.Day, dMinDate, dMaxDate))
        ReDim Preserve atGroupBars(nNumBars), adDivisors(nNumBars), atMarketCap(nNumBars), atMarketCapChange(nNumBars)

        ' The active-symbol outputs are cleared up front. After the loop they hold whatever was
        ' gathered for the last date visited.
        nSymbolsActive = 0
        colActiveSymbols = Nothing
        adActiveShares = Nothing
        atActiveQuotes = Nothing

        Do While dCurrentDate <= dMaxDate
            ' A new collection is created every day because colPriorSymbols keeps a reference to
            ' the previous day's collection, and refilling that same object would erase the prior
            ' membership.
            colActiveSymbols = New StringCollection
            Dim tCompQuote As New TypeQuote
            If ObtainInfoFromHistory(dCurrentDate, nNumSymbols, atSymbols, atSymbolData, adSymbolSharesOut, _
                                     atActiveQuotes, adActiveShares, colActiveSymbols, nSymbolsActive) Then
                CalculateMarketCaps(nSymbolsActive, Nothing, adActiveShares, atActiveQuotes, atCurrentMarketCap)
                ' From the second bar on, the change is measured against the previous stored bar.
                ' On the first bar there is no prior bar, so only the current total close cap is
                ' summed, and that total seeds the divisor.
                If nBar > 0 Then
                    CalculateCapChange(colActiveSymbols, colPriorSymbols, adActiveShares, adPriorShares, atCurrentMarketCap, atPriorMarketCap, tCapChange)
                Else
                    tCapChange.Reset()
                    Dim n As Integer
                    For n = 0 To nSymbolsActive - 1
                        tCapChange.dCapCurrent += atCurrentMarketCap(n).dCapClose
                    Next
                End If
                ' A positive divisor with a prior day is rescaled for entries, exits and share
                ' changes. Otherwise it is rebased so the total close cap maps to BASE_PRICE; for
                ' example, a total of 5,000,000 gives divisor 50,000 and a close of 100.00.
                If dDivisor > 0.0# And nSymbolsPriorDate > 0 Then
                    dDivisor = CalculateDivisor(tCapChange.dCapPrior, tCapChange.dCapAdded, tCapChange.dCapRemoved, dDivisor)
                Else
                    dDivisor = CalculateDivisor(tCapChange.dCapCurrent, BASE_PRICE)
                End If

                CalculateComposite(tSymbol, nSymbolsActive, dDivisor, atCurrentMarketCap, atActiveQuotes, tCompQuote)

                ' A bar is written only when its date differs from the last stored one. Only then
                ' are the date stamps set and the snapshot for the next day's comparison taken.
                If nBar = 0 OrElse dCurrentDate <> atGroupBars(nBar - 1).dDate Then
                    atGroupBars(nBar).dDate = dCurrentDate
                    atGroupBars(nBar).tQuote = tCompQuote
                    adDivisors(nBar) = dDivisor
                    atMarketCapChange(nBar) = tCapChange
                    atMarketCapChange(nBar).dDate = dCurrentDate
                    atMarketCap(nBar).dDate = dCurrentDate
                    atMarketCap(nBar).Add(atCurrentMarketCap, nSymbolsActive)
                    ' Holding the references is enough: ObtainInfoFromHistory and
                    ' CalculateMarketCaps allocate new arrays on every call, so the next day
                    ' cannot overwrite these.
                    atPriorMarketCap = atCurrentMarketCap
                    adPriorShares = adActiveShares
                    colPriorSymbols = colActiveSymbols
                    nSymbolsPriorDate = nSymbolsActive
                    nBar += 1
                End If

            End If
            ' The loop steps by whole calendar days. Weekends and holidays with no active symbol
            ' produce no bar, which is why the arrays are trimmed after the loop.
            dCurrentDate = dCurrentDate.AddDays(1.0#)
        Loop

        ' Shrinks every output to the bars actually written. If no day qualified, nBar is 0 and
        ' the arrays become empty.
        ReDim Preserve atGroupBars(nBar - 1), adDivisors(nBar - 1), atMarketCap(nBar - 1), atMarketCapChange(nBar - 1)

        Return nBar

    End Function

    ''' <summary>
    ''' Builds the composite from per-symbol market-cap and cap-change histories saved earlier,
    ''' instead of from prices. Each day's totals are the sums over symbols that have an entry for
    ''' that exact date. The divisor update and the bar storage follow the same rules as the
    ''' bar-based overload. The output arrays are reallocated, not preserved, before filling.
    ''' </summary>
    Friend Function CalculateGroupCompositeFromMarketCap(tSymbol As TypeSymbol, nNumSymbols As Integer, aatMarketCap()() As TypeMarketCap, _
        aatMarketCapChange()() As TypeMarketCapChange, ByRef adDivisors() As Double, ByRef atGroupBars() As TypeBar, ByRef atMarketCap() As TypeMarketCap, _
        ByRef atMarketCapChange() As TypeMarketCapChange) As Integer

        Dim dMinDate As Date = Date.MaxValue
        Dim dMaxDate As Date = Date.MinValue
        DetermineMinMaxDates(nNumSymbols, aatMarketCap, dMinDate, dMaxDate)

        Dim dCurrentDate As Date = dMinDate
        Dim nBar As Integer
        Dim dDivisor As Double
        Dim tCapChange As TypeMarketCapChange

        Dim nNumBars As Integer = CInt(DateDiff(DateInterval.Day, dMinDate, dMaxDate))
        ReDim atGroupBars(nNumBars), adDivisors(nNumBars), atMarketCap(nNumBars), atMarketCapChange(nNumBars)

        Do While dCurrentDate <= dMaxDate
            Dim tCompQuote As New TypeQuote
            Dim tMarketCap As TypeMarketCap
            If ObtainInfoFromMarketCapHistory(dCurrentDate, nNumSymbols, Nothing, aatMarketCap, aatMarketCapChange, tMarketCap, tCapChange) Then
                ' On the first qualifying day dDivisor is still 0, so it is based on that day's
                ' summed current cap. After that it is rescaled from the summed prior, added and
                ' removed caps.
                dDivisor = CalculateDivisor(tCapChange, dDivisor)
                CalculateComposite(tSymbol, tMarketCap, dDivisor, tCompQuote)
                If nBar = 0 OrElse dCurrentDate <> atGroupBars(nBar - 1).dDate Then
                    atGroupBars(nBar).dDate = dCurrentDate
                    atGroupBars(nBar).tQuote = tCompQuote
                    adDivisors(nBar) = dDivisor
                    atMarketCap(nBar) = tMarketCap
                    atMarketCapChange(nBar) = tCapChange
                    nBar += 1
                End If
            End If
            dCurrentDate = dCurrentDate.AddDays(1.0#)
        Loop

        ' Trims to the days that produced a bar. The return value equals the length of every
        ' output array.
        ReDim Preserve atGroupBars(nBar - 1), adDivisors(nBar - 1), atMarketCap(nBar - 1), atMarketCapChange(nBar - 1)

        Return nBar

    End Function

    ''' <summary>
    ''' Chooses between rebasing and rescaling: with no divisor yet, the current cap is mapped to
    ''' BASE_PRICE; otherwise the existing divisor is scaled by the change in cap.
    ''' </summary>
    Friend Function CalculateDivisor(tCapChange As TypeMarketCapChange, dCurrentDivisor As Double) As Double

        If dCurrentDivisor > 0.0# Then
            Return CalculateDivisor(tCapChange.dCapPrior, tCapChange.dCapAdded, tCapChange.dCapRemoved, dCurrentDivisor)
        Else
            Return CalculateDivisor(tCapChange.dCapCurrent, BASE_PRICE)
        End If

    End Function

    ''' <summary>
    ''' Adds up the open/high/low/close caps of the first nNumSymbols active symbols and divides
    ''' each sum by the divisor. Each price is rounded to two decimals. Volume is the plain sum of
    ''' the quote volumes and is never divided. When the divisor is not positive, tQuote is left as
    ''' it came in.
    ''' </summary>
    Friend Sub CalculateComposite(tSymbol As TypeSymbol, nNumSymbols As Integer, dDivisor As Double, ByRef atActiveCap() As TypeMarketCap, _
        ByRef atActiveQuotes() As TypeQuote, ByRef tQuote As TypeQuote)

        If dDivisor > 0.0# Then

            Dim nSymbolsActive As Integer
            Dim dSumCapOpen As Double
            Dim dSumCapHigh As Double
            Dim dSumCapLow As Double
            Dim dSumCapClose As Double
            Dim fSumVolume As Single
            For nSymbolsActive = 0 To nNumSymbols - 1
                dSumCapOpen += atActiveCap(nSymbolsActive).dCapOpen
                dSumCapHigh += atActiveCap(nSymbolsActive).dCapHigh
                dSumCapLow += atActiveCap(nSymbolsActive).dCapLow
                dSumCapClose += atActiveCap(nSymbolsActive).dCapClose
                fSumVolume += atActiveQuotes(nSymbolsActive).fVolume
            Next

            ' With caps summing to 1,234,567 and divisor 10,000, the close becomes 123.4567, which
            ' rounds below to 123.46.
            tQuote.fOpen = CSng(dSumCapOpen / dDivisor)
            tQuote.fHigh = CSng(dSumCapHigh / dDivisor)
            tQuote.fLow = CSng(dSumCapLow / dDivisor)
            tQuote.fClose = CSng(dSumCapClose / dDivisor)
            tQuote.fVolume = fSumVolume

            tQuote.fOpen = CSng(Math.Round(tQuote.fOpen, 2))
            tQuote.fHigh = CSng(Math.Round(tQuote.fHigh, 2))
            tQuote.fLow = CSng(Math.Round(tQuote.fLow, 2))
            tQuote.fClose = CSng(Math.Round(tQuote.fClose, 2))

        End If

    End Sub

    ''' <summary>
    ''' Same scaling as the array overload, applied to one pre-summed cap total. Its volume field is
    ''' copied through unchanged.
    ''' </summary>
    Friend Sub CalculateComposite(tSymbol As TypeSymbol, tMarketCap As TypeMarketCap, dDivisor As Double, ByRef tQuote As TypeQuote)

        If dDivisor > 0.0# Then

            tQuote.fOpen = CSng(tMarketCap.dCapOpen / dDivisor)
            tQuote.fHigh = CSng(tMarketCap.dCapHigh / dDivisor)
            tQuote.fLow = CSng(tMarketCap.dCapLow / dDivisor)
            tQuote.fClose = CSng(tMarketCap.dCapClose / dDivisor)
            tQuote.fVolume = tMarketCap.fVolume

            tQuote.fOpen = CSng(Math.Round(tQuote.fOpen, 2))
            tQuote.fHigh = CSng(Math.Round(tQuote.fHigh, 2))
            tQuote.fLow = CSng(Math.Round(tQuote.fLow, 2))
            tQuote.fClose = CSng(Math.Round(tQuote.fClose, 2))

        End If

    End Sub

    ''' <summary>
    ''' Computes each active symbol's cap as shares outstanding times price, separately for open,
    ''' high, low and close; 1,000 shares at a close of 25.5 give 25,500. A new array of nNumSymbols
    ''' elements is allocated on every call, and its indices match the shares and quote arrays.
    ''' </summary>
    Friend Sub CalculateMarketCaps(nNumSymbols As Integer, atSymbols() As TypeSymbol, ByRef adSharesOut() As Double, ByRef atQuotes() As TypeQuote, ByRef atMarketCap() As TypeMarketCap)

        ReDim atMarketCap(nNumSymbols - 1)

        Dim nActiveSymbol As Integer
        For nActiveSymbol = 0 To nNumSymbols - 1
            atMarketCap(nActiveSymbol).dCapOpen = adSharesOut(nActiveSymbol) * atQuotes(nActiveSymbol).fOpen
            atMarketCap(nActiveSymbol).dCapHigh = adSharesOut(nActiveSymbol) * atQuotes(nActiveSymbol).fHigh
            atMarketCap(nActiveSymbol).dCapLow = adSharesOut(nActiveSymbol) * atQuotes(nActiveSymbol).fLow
            atMarketCap(nActiveSymbol).dCapClose = adSharesOut(nActiveSymbol) * atQuotes(nActiveSymbol).fClose
            atMarketCap(nActiveSymbol).fVolume = atQuotes(nActiveSymbol).fVolume
        Next

    End Sub

    ''' <summary>
    ''' Array convenience overload: copies both symbol lists into StringCollections and delegates,
    ''' so position i in each list still matches index i in its shares and cap arrays.
    ''' </summary>
    Friend Sub CalculateCapChange(ByRef asActiveSymbols() As String, ByRef asPriorSymbols() As String, ByRef adActiveShares() As Double, ByRef adPriorShares() As Double, _
        ByRef atActiveCap() As TypeMarketCap, ByRef atPriorCap() As TypeMarketCap, ByRef tCapChange As TypeMarketCapChange)

        Dim colActiveSymbols As New StringCollection
        Dim colPriorSymbols As New StringCollection
        colActiveSymbols.AddRange(asActiveSymbols)
        colPriorSymbols.AddRange(asPriorSymbols)

        Call CalculateCapChange(colActiveSymbols, colPriorSymbols, adActiveShares, adPriorShares, atActiveCap, atPriorCap, tCapChange)

    End Sub

    ''' <summary>
    ''' Fills tCapChange from two snapshots whose symbol lists are index-aligned with their shares
    ''' and cap arrays. A symbol new today counts its whole close cap as added. A continuing symbol
    ''' whose share count changed adds or removes its close-cap difference. A symbol present only in
    ''' the prior snapshot counts its prior close cap as removed. Example: prior A 600 and B 400,
    ''' today A 650 with the same shares and new C 300. This gives current 950, added 300, removed
    ''' 400 and prior 1000.
    ''' </summary>
    Friend Sub CalculateCapChange(colActiveSymbols As StringCollection, colPriorSymbols As StringCollection, _
        ByRef adActiveShares() As Double, ByRef adPriorShares() As Double, ByRef atActiveCap() As TypeMarketCap, _
        ByRef atPriorCap() As TypeMarketCap, ByRef tCapChange As TypeMarketCapChange)

        Dim nActiveSymbol As Integer
        Dim nPriorSymbol As Integer
        Dim dCapDiff As Double

        tCapChange.Reset()
        For nActiveSymbol = 0 To colActiveSymbols.Count - 1
            tCapChange.dCapCurrent += atActiveCap(nActiveSymbol).dCapClose
            If Not colPriorSymbols Is Nothing Then
                If Not colPriorSymbols.Contains(colActiveSymbols(nActiveSymbol)) Then
                    tCapChange.dCapAdded += atActiveCap(nActiveSymbol).dCapClose
                Else
                    ' The position in the prior list is the index into adPriorShares and
                    ' atPriorCap, because both snapshots were built in the same compacted order.
                    nPriorSymbol = colPriorSymbols.IndexOf(colActiveSymbols(nActiveSymbol))
                    If adActiveShares(nActiveSymbol) <> adPriorShares(nPriorSymbol) Then
                        dCapDiff = atActiveCap(nActiveSymbol).dCapClose - atPriorCap(nPriorSymbol).dCapClose
                        If dCapDiff > 0.0# Then
                            tCapChange.dCapAdded += dCapDiff
                        Else
                            tCapChange.dCapRemoved += -dCapDiff
                        End If
                    End If
                End If
            End If
        Next

        ' Without a prior list, prior equals current and added and removed stay 0, so a divisor
        ' rescaled from this change stays unchanged.
        If Not colPriorSymbols Is Nothing Then
            For nPriorSymbol = 0 To colPriorSymbols.Count - 1
                tCapChange.dCapPrior += atPriorCap(nPriorSymbol).dCapClose
                If Not colActiveSymbols.Contains(colPriorSymbols(nPriorSymbol)) Then
                    tCapChange.dCapRemoved += atPriorCap(nPriorSymbol).dCapClose
                End If
            Next
        Else
            tCapChange.dCapPrior = tCapChange.dCapCurrent
        End If

    End Sub

    ''' <summary>
    ''' Correlation of two series over the most recent nCorrPeriods. Both series are smoothed with
    ''' an EMA, converted to percent returns over nSecantPeriods bars, and standardised with the
    ''' mean and standard deviation at the final element of each indicator array. The average
    ''' product of the z-scores is returned. Any failed step, too little data or a zero deviation
    ''' gives 0.
    ''' </summary>
    Public Function Correlation(afDataX() As Single, afDataY() As Single, nCorrPeriods As Integer, nEMAPeriods As Integer, nSecantPeriods As Integer) As Single

        Dim nBar As Integer
        Dim fSumOfProducts As Single
        Dim fTempCorr As Single
        Dim fX As Single
        Dim fY As Single

        Dim indi As New GartaRa.CIndicatorLib
        ' Only the overlapping length is used, and the EMA is computed over that many leading
        ' elements of each input.
        Dim nSmallestDataLen As Integer = Math.Min(afDataX.Length, afDataY.Length)
        ' Each return looks nSecantPeriods back, and the EMA needs its own warm-up, so the
        ' shortest usable input is the sum of the three periods.
        Dim nMinSize As Integer = nCorrPeriods + nEMAPeriods + nSecantPeriods
        Dim afEMAX(nSmallestDataLen - 1) As Single
        Dim afEMAY(nSmallestDataLen - 1) As Single
        Dim afReturnX(nCorrPeriods - 1) As Single
        Dim afReturnY(nCorrPeriods - 1) As Single
        Dim afSMAX(nCorrPeriods - 1) As Single
        Dim afSMAY(nCorrPeriods - 1) As Single
        Dim afStdDevX(nCorrPeriods - 1) As Single
        Dim afStdDevY(nCorrPeriods - 1) As Single

        If nSmallestDataLen < nMinSize Then
            Return 0.0!
        ElseIf Not indi.indExpMovAvg(0, nSmallestDataLen, afDataX, nEMAPeriods, afEMAX) Then
            Return 0.0!
        ElseIf Not indi.indExpMovAvg(0, nSmallestDataLen, afDataY, nEMAPeriods, afEMAY) Then
            Return 0.0!
        ElseIf Not PercentReturn(afEMAX, nCorrPeriods, nSecantPeriods, afReturnX) Then
            Return 0.0!
        ElseIf Not PercentReturn(afEMAY, nCorrPeriods, nSecantPeriods, afReturnY) Then
            Return 0.0!
        ElseIf Not indi.indSimpleMovAvg(0, nCorrPeriods, afReturnX, nCorrPeriods, afSMAX) Then
            Return 0.0!
        ElseIf Not indi.indSimpleMovAvg(0, nCorrPeriods, afReturnY, nCorrPeriods, afSMAY) Then
            Return 0.0!
        ElseIf Not indi.indStdDev(0, nCorrPeriods, afReturnX, nCorrPeriods, afStdDevX) Then
            Return 0.0!
        ElseIf Not indi.indStdDev(0, nCorrPeriods, afReturnY, nCorrPeriods, afStdDevY) Then
            Return 0.0!
        ElseIf afStdDevX(nCorrPeriods - 1) = 0.0! OrElse afStdDevY(nCorrPeriods - 1) = 0.0! Then
            Return 0.0!
        Else
            For nBar = 0 To nCorrPeriods - 1
                fX = (afReturnX(nBar) - afSMAX(nCorrPeriods - 1)) / afStdDevX(nCorrPeriods - 1)
                fY = (afReturnY(nBar) - afSMAY(nCorrPeriods - 1)) / afStdDevY(nCorrPeriods - 1)
                fSumOfProducts += fX * fY
            Next
            ' A result above 1.2 is returned as 1.0; every other value is returned unchanged.
            fTempCorr = fSumOfProducts / nCorrPeriods
            If fTempCorr > 1.2! Then
                Return 1.0!
            Else
                indi = Nothing
                Return fTempCorr
            End If
        End If

    End Function

    ''' <summary>
    ''' Beta of the X series against Y over the last nCorrPeriods one-bar returns. It is the
    ''' correlation of the raw (unsmoothed) returns multiplied by the ratio of X's standard
    ''' deviation to Y's. Too little data, a failed indicator step or a zero deviation gives 0.
    ''' </summary>
    Public Function GroupBeta(afDataX() As Single, afDataY() As Single, nCorrPeriods As Integer) As Single

        Dim nBar As Integer
        Dim fSumOfProducts As Single
        Dim fTempCorr As Single
        Dim fX As Single
        Dim fY As Single

        Dim indi As New GartaRa.CIndicatorLib
        Dim nSmallestDataLen As Integer = Math.Min(afDataX.Length, afDataY.Length)
        Dim nSecantPeriods As Integer = 1
        ' One-bar returns need one extra element before the window, so nCorrPeriods + 1 values is
        ' the minimum.
        Dim nMinSize As Integer = nCorrPeriods + nSecantPeriods
        Dim afReturnX(nCorrPeriods - 1) As Single
        Dim afReturnY(nCorrPeriods - 1) As Single
        Dim afSMAX(nCorrPeriods - 1) As Single
        Dim afSMAY(nCorrPeriods - 1) As Single
        Dim afStdDevX(nCorrPeriods - 1) As Single
        Dim afStdDevY(nCorrPeriods - 1) As Single

        If nSmallestDataLen < nMinSize Then
            Return 0.0!
        ElseIf Not PercentReturn(afDataX, nCorrPeriods, nSecantPeriods, afReturnX) Then
            Return 0.0!
        ElseIf Not PercentReturn(afDataY, nCorrPeriods, nSecantPeriods, afReturnY) Then
            Return 0.0!
        ElseIf Not indi.indSimpleMovAvg(0, nCorrPeriods, afReturnX, nCorrPeriods, afSMAX) Then
            Return 0.0!
        ElseIf Not indi.indSimpleMovAvg(0, nCorrPeriods, afReturnY, nCorrPeriods, afSMAY) Then
            Return 0.0!
        ElseIf Not indi.indStdDev(0, nCorrPeriods, afReturnX, nCorrPeriods, afStdDevX) Then
            Return 0.0!
        ElseIf Not indi.indStdDev(0, nCorrPeriods, afReturnY, nCorrPeriods, afStdDevY) Then
            Return 0.0!
        ElseIf afStdDevX(nCorrPeriods - 1) = 0.0! OrElse afStdDevY(nCorrPeriods - 1) = 0.0! Then
            Return 0.0!
        Else
            For nBar = 0 To nCorrPeriods - 1
                fX = (afReturnX(nBar) - afSMAX(nCorrPeriods - 1)) / afStdDevX(nCorrPeriods - 1)
                fY = (afReturnY(nBar) - afSMAY(nCorrPeriods - 1)) / afStdDevY(nCorrPeriods - 1)
                fSumOfProducts += fX * fY
            Next
            fTempCorr = fSumOfProducts / nCorrPeriods
            If afStdDevY(nCorrPeriods - 1) = 0.0! Then
                Return Single.NaN
            Else
                ' With correlation 0.5, X deviation 0.02 and Y deviation 0.01, beta is 0.5 * 0.02
                ' / 0.01 = 1.0.
                Dim fBeta As Single = fTempCorr * afStdDevX(nCorrPeriods - 1) / afStdDevY(nCorrPeriods - 1)
                indi = Nothing
                Return fBeta
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the last relative-strength value of the child series against the parent over
    ''' nPeriods, in percent-per-bar units. It returns 0 when the period exceeds the shorter input,
    ''' when the library call fails, or when the result is NaN or infinite.
    ''' </summary>
    Public Function GroupRelativeStrength(afChildData() As Single, afParentData() As Single, nPeriods As Integer) As Single

        Dim indi As New GartaRa.CIndicatorLib
        Dim afRelStr(afChildData.Length - 1) As Single

        If nPeriods > Math.Min(afChildData.Length, afParentData.Length) Then
            Return 0.0!
        ElseIf Not indi.indRelativeStrength(0, afChildData.Length, nPeriods, CallaRo.enuUnitType.PercentPerBar, afChildData, afParentData, afRelStr) Then
            Return 0.0!
        Else
            Dim fRelStr As Single = afRelStr(afChildData.Length - 1)
            If Single.IsNaN(fRelStr) OrElse Single.IsInfinity(fRelStr) Then
                Return 0.0!
            Else
                indi = Nothing
                Return fRelStr
            End If
        End If

    End Function

    ''' <summary>
    ''' Fills afValues with fractional changes over nSecant bars, from the newest element backward:
    ''' index 0 compares the last element with the one nSecant before it. For example, 50 then 55
    ''' with nSecant 1 gives 0.1. A zero base gives 0 rather than a division by zero. The data must
    ''' hold at least nBarsBack + nSecant elements, which the callers' minimum-size checks ensure.
    ''' </summary>
    Private Function PercentReturn(afData() As Single, nBarsBack As Integer, nSecant As Integer, afValues() As Single) As Boolean

        Dim nBar As Integer
        Dim nArrayBar As Integer

        For nBar = 0 To nBarsBack - 1

            nArrayBar = afData.Length - 1 - nBar
            afValues(nBar) = afData(nArrayBar) - afData(nArrayBar - nSecant)

            If afData(nArrayBar - nSecant) = 0 Then
                afValues(nBar) = 0
            Else
                afValues(nBar) = afValues(nBar) / afData(nArrayBar - nSecant)
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Pairs each child bar's close with the parent close on the same date or, failing that, the
    ''' latest earlier parent date. Child bars that precede every parent bar are dropped. The
    ''' outputs are trimmed to the pairs found, and False means no pair was found. atParentBars must
    ''' be sorted ascending by date for the binary search.
    ''' </summary>
    Public Function GetClose(atChildBars() As TypeBar, atParentBars() As TypeBar, ByRef afChildData() As Single, ByRef afParentData() As Single) As Boolean

        Dim nNumBars As Integer = Math.Max(atChildBars.Length, atParentBars.Length)
        ' Allocated one larger than the longer input, which is room for every possible pair before
        ' trimming.
        ReDim afChildData(nNumBars), afParentData(nNumBars)

        Dim nBar As Integer
        Dim nIndex As Integer
        Dim dDate As Date
        Dim nCount As Integer

        For nBar = 0 To atChildBars.Length - 1
            dDate = atChildBars(nBar).dDate
            nIndex = Array.BinarySearch(atParentBars, dDate)
            If nIndex < 0 Then
                ' A miss returns the bitwise complement of the insertion point: -3 means insertion
                ' at 2, and Not -3 - 1 = 1, the last parent bar earlier than the child date. A
                ' child date before every parent date gives -1 and is skipped.
                nIndex = (Not nIndex) - 1
            End If
            If nIndex >= 0 Then
                afChildData(nCount) = atChildBars(nBar).tQuote.fClose
                afParentData(nCount) = atParentBars(nIndex).tQuote.fClose
                nCount += 1
            End If
        Next

        If nCount = 0 Then
            Return False
        Else
            ReDim Preserve afChildData(nCount - 1), afParentData(nCount - 1)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Widens the caller's dMinDate/dMaxDate to cover every non-empty symbol series. It reads only
    ''' the first and last elements, so each series must be sorted ascending by date. Null or empty
    ''' series are ignored, and the caller's starting sentinel values stay in place when no series
    ''' has data.
    ''' </summary>
    Private Sub DetermineMinMaxDates(nNumSymbols As Integer, atSymbolData()() As TypeBar, ByRef dMinDate As Date, ByRef dMaxDate As Date)

        Dim dSymbolMinDate As Date = Date.MaxValue
        Dim dSymbolMaxDate As Date = DateTime.MinValue
        Dim nTempNumBars As Integer

        Dim n As Integer
        For n = 0 To nNumSymbols - 1
            If Not atSymbolData(n) Is Nothing AndAlso atSymbolData(n).Length > 0 Then
                nTempNumBars = atSymbolData(n).Length
                dSymbolMinDate = atSymbolData(n)(0).dDate
                dSymbolMaxDate = atSymbolData(n)(nTempNumBars - 1).dDate
                If nTempNumBars > 0 Then
                    If dSymbolMinDate < dMinDate Then
                        dMinDate = dSymbolMinDate
                    End If
                    If dSymbolMaxDate > dMaxDate Then
                        dMaxDate = dSymbolMaxDate
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same date-range scan as the bar overload, applied to per-symbol market-cap histories, with
    ''' the same ascending-order requirement.
    ''' </summary>
    Private Sub DetermineMinMaxDates(nNumSymbols As Integer, atMarketCapData()() As TypeMarketCap, ByRef dMinDate As Date, ByRef dMaxDate As Date)

        Dim dSymbolMinDate As Date = Date.MaxValue
        Dim dSymbolMaxDate As Date = DateTime.MinValue
        Dim nTempNumBars As Integer

        Dim n As Integer
        For n = 0 To nNumSymbols - 1
            If Not atMarketCapData(n) Is Nothing AndAlso atMarketCapData(n).Length > 0 Then
                nTempNumBars = atMarketCapData(n).Length
                dSymbolMinDate = atMarketCapData(n)(0).dDate
                dSymbolMaxDate = atMarketCapData(n)(nTempNumBars - 1).dDate
                If nTempNumBars > 0 Then
                    If dSymbolMinDate < dMinDate Then
                        dMinDate = dSymbolMinDate
                    End If
                    If dSymbolMaxDate > dMaxDate Then
                        dMaxDate = dSymbolMaxDate
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Starting divisor: the market cap divided by the starting level, so the first composite value
    ''' equals fInitialStart. A non-positive start gives 0, which the composite routines treat as
    ''' "produce no prices".
    ''' </summary>
    Private Function CalculateDivisor(dMarketCap As Double, fInitialStart As Single) As Double

        Dim dDivisor As Double
        If fInitialStart > 0.0! Then
            dDivisor = dMarketCap / fInitialStart
        End If

        Return dDivisor

    End Function

    ''' <summary>
    ''' Scales the divisor by how much cap entered or left relative to the prior total. Divisor 10,
    ''' prior 1000, added 300 and removed 400 give 10 * 900 / 1000 = 9. A non-positive prior cap
    ''' gives 0, which forces a rebase on the next use.
    ''' </summary>
    Private Function CalculateDivisor(dPriorCap As Double, dSumCapAdded As Double, dSumCapRemoved As Double, dCurrentDivisor As Double) As Double

        Dim dDivisor As Double
        If dPriorCap > 0.0# Then
            dDivisor = dCurrentDivisor * ((dPriorCap + dSumCapAdded - dSumCapRemoved) / dPriorCap)
        End If

        Return dDivisor

    End Function

    ''' <summary>
    ''' Collects, for one date, the quote and shares of every symbol that has a usable bar and
    ''' positive shares outstanding. The results are compacted into new arrays whose indices match
    ''' the order of the symbols added to colCurrentSymbols. Returns True only when at least one
    ''' symbol qualifies; with none, both arrays end up empty.
    ''' </summary>
    Private Function ObtainInfoFromHistory(dBarDate As Date, nNumSymbols As Integer, ByRef atSymbols() As TypeSymbol, ByRef atSymbolData()() As TypeBar, _
        ByRef adSymbolSharesOut() As Double, ByRef atQuotes() As TypeQuote, ByRef adSharesOut() As Double, ByRef colCurrentSymbols As StringCollection, _
        ByRef nSymbolsActive As Integer) As Boolean

        ReDim atQuotes(nNumSymbols - 1), adSharesOut(nNumSymbols - 1)
        nSymbolsActive = 0

        Dim nActiveSymbol As Integer
        Dim nBarIndex As Integer
        For nActiveSymbol = 0 To nNumSymbols - 1
            ' A symbol with a bar but zero or negative shares outstanding is excluded, because its
            ' cap would not contribute to the weighting.
            If AddBarIndex(dBarDate, nActiveSymbol, atSymbolData, nBarIndex) AndAlso adSymbolSharesOut(nActiveSymbol) > 0.0# Then
                atQuotes(nSymbolsActive) = atSymbolData(nActiveSymbol)(nBarIndex).tQuote
                adSharesOut(nSymbolsActive) = adSymbolSharesOut(nActiveSymbol)
                colCurrentSymbols.Add(atSymbols(nActiveSymbol).sSymbol)
                nSymbolsActive += 1
            End If
        Next

        ReDim Preserve atQuotes(nSymbolsActive - 1), adSharesOut(nSymbolsActive - 1)

        Return nSymbolsActive > 0

    End Function

    ''' <summary>
    ''' Sums, for one date, the cap record and the matching cap-change record of every symbol that
    ''' has a cap entry on exactly that date. No carry-forward is done. A missing change entry
    ''' leaves that symbol's change out of the sum while its cap still counts. Both totals are
    ''' stamped with dBarDate, and the result is True when any symbol matched.
    ''' </summary>
    Private Function ObtainInfoFromMarketCapHistory(dBarDate As Date, nNumSymbols As Integer, atSymbols() As TypeSymbol, aatCapData()() As TypeMarketCap, _
        aatCapChange()() As TypeMarketCapChange, ByRef tCapTotal As TypeMarketCap, ByRef tCapChangeTotal As TypeMarketCapChange) As Boolean

        tCapTotal.Reset()
        tCapTotal.dDate = dBarDate

        tCapChangeTotal.Reset()
        tCapChangeTotal.dDate = dBarDate

        Dim nActiveSymbol As Integer
        Dim nIndex As Integer
        Dim nSymbolCount As Integer = 0
        For nActiveSymbol = 0 To nNumSymbols - 1
            nIndex = Array.BinarySearch(aatCapData(nActiveSymbol), dBarDate)
            If nIndex >= 0 Then
                tCapTotal.Add(aatCapData(nActiveSymbol)(nIndex))
                nIndex = Array.BinarySearch(aatCapChange(nActiveSymbol), dBarDate)
                If nIndex >= 0 Then
                    tCapChangeTotal.Add(aatCapChange(nActiveSymbol)(nIndex))
                End If
                nSymbolCount += 1
            End If
        Next

        Return nSymbolCount > 0

    End Function

    ''' <summary>
    ''' Finds the bar to use for dBarDate: the bar on that exact date if its quote is valid.
    ''' Otherwise, when the series continues past dBarDate, the latest earlier valid bar is used,
    ''' carrying a symbol across its missing days. When the series has already ended on or before
    ''' dBarDate without a valid bar for that date, the result is False and the symbol drops out.
    ''' </summary>
    Private Function AddBarIndex(dBarDate As Date, nSymbol As Integer, ByRef atSymbolData()() As TypeBar, _
        ByRef nBarIndex As Integer) As Boolean

        If atSymbolData Is Nothing OrElse atSymbolData(nSymbol) Is Nothing OrElse atSymbolData(nSymbol).Length <= 0 Then
            Return False
        Else
            nBarIndex = Array.BinarySearch(atSymbolData(nSymbol), dBarDate)
            If nBarIndex >= 0 AndAlso IsValidQuote(atSymbolData(nSymbol)(nBarIndex).tQuote) Then
                Return True
            Else
                ' The carry-forward applies only inside a symbol's lifetime, so a symbol whose
                ' history has ended is treated as removed rather than frozen at its last price.
                If atSymbolData(nSymbol)(atSymbolData(nSymbol).Length - 1).dDate > dBarDate Then
                    Dim nBar As Integer
                    For nBar = atSymbolData(nSymbol).Length - 1 To 0 Step -1
                        If atSymbolData(nSymbol)(nBar).dDate < dBarDate AndAlso IsValidQuote(atSymbolData(nSymbol)(nBar).tQuote) Then
                            nBarIndex = nBar
                            Return True
                        End If
                    Next
                End If
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' A quote is usable only when all four prices are positive; a zero price would produce zero
    ''' cap.
    ''' </summary>
    Private Function IsValidQuote(tQuote As TypeQuote) As Boolean

        Return tQuote.fOpen > 0.0! And tQuote.fHigh > 0.0! And tQuote.fLow > 0.0! And tQuote.fClose > 0.0!

    End Function

End Module
