' Represents a chart timeframe as a periodicity and compression, plus a base periodicity and
' compression and a pipe-separated parameter string for calculated bars such as range, renko,
' volume and point-and-figure, and converts it to and from text. GetDescription turns the fields
' into one of eight text formats. GetTimeframe reads such text back: ParseTimeframe first splits
' it into a main part, a base part and parameters, then candidate descriptions are generated with
' the same GetDescription and compared without regard to case. Calculated bars pack either their
' unit and value or their base timeframe into the Short compression through CodeCompression, and
' DecodeCompression unpacks them. Compare orders periods by periodicity and compression alone,
' FieldPrefix and DeductPrefix map a timeframe to and from a field-name prefix, and the fuzzy
' setters read hand-typed text by keyword search.
Imports CallaRo

<Serializable()>
<ComClass("0555EF93-89CC-4970-AACE-0E01EA99ADBA", "8AC5A11E-7C39-4F63-A2CA-C244838509EB")>
Partial Public Class CPeriod
    Implements System.Collections.IComparer, IComparable, IPeriod, IComparer(Of CPeriod)

    ''' <summary>
    ''' Main timeframe. After GetTimeframe, three-line-break and Heikin-Ashi bars hold their base
    ''' timeframe packed into this compression by CodeCompression(enuPeriodicity, Short), and range,
    ''' renko and point-and-figure bars hold their unit and value packed by
    ''' CodeCompression(enuPriceUnit, Single), so the compression is not always a plain count.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity, mnCompression As Short
    ''' <summary>
    ''' Timeframe the bars are built from. GetTimeframe copies the main pair here for plain time
    ''' periodicities, fixes one minute for ticks, and fills it for calculated bars from the text
    ''' after their separator.
    ''' </summary>
    Private mnBasePeriodicity As enuPeriodicity, mnBaseCompression As Short
    ''' <summary>
    ''' Pipe-separated calculation parameters in the field order written by BuildPeriodParamsString
    ''' and read by ParsePeriodParams. Nothing or empty means none, which GetDescription rejects for
    ''' any periodicity that HasParameters accepts.
    ''' </summary>
    Private msParameters As String
    ''' <summary>
    ''' Analysis flags; the Analyze property reads them together as an Or and writes both at once.
    ''' </summary>
    Private mbAnalyzeStrategies, mbAnalyzePatterns As Boolean
    ''' <summary>
    ''' Bar counts carried with the period; LastBars is exposed to IPeriod as NumBarsToLoad. Neither
    ''' count takes part in comparison, keys or descriptions.
    ''' </summary>
    Private mnLastBars, mnMinRecs As Integer

#Region "Constructor and initialization and termination"
    ''' <summary>
    ''' Starts as no periodicity with compression 1 on both the main and the base timeframe;
    ''' parameters stay Nothing, the flags False and the counts 0.
    ''' </summary>
    Public Sub New()
        mnPeriodicity = enuPeriodicity.rigNone
        mnCompression = 1
        mnBasePeriodicity = enuPeriodicity.rigNone
        mnBaseCompression = 1
    End Sub
    ''' <summary>
    ''' Clone constructor. Use for simple value type objects only.
    ''' </summary>
    ''' <param name="oPeriod"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal oPeriod As CPeriod)

        ' Copies all nine fields of the source one by one, the analysis flags and bar counts
        ' included; a Nothing argument raises NullReferenceException on the first property read.
        mnPeriodicity = oPeriod.Periodicity
        mnCompression = oPeriod.Compression
        mnBasePeriodicity = oPeriod.BasePeriodicity
        mnBaseCompression = oPeriod.BaseCompression
        msParameters = oPeriod.Parameters
        mnMinRecs = oPeriod.MinRecs
        mnLastBars = oPeriod.LastBars
        mbAnalyzePatterns = oPeriod.AnalyzePatterns
        mbAnalyzeStrategies = oPeriod.AnalyzeStrategies

    End Sub
    ''' <summary>
    ''' Only the main timeframe is given. The base pair and the parameters are left to
    ''' CProfile.GetBasePeriodicity, which receives the three fields as its last three arguments, so
    ''' this object holds whatever that call leaves in them.
    ''' </summary>
    Public Sub New(ByVal nPeriodicity As enuPeriodicity, Optional ByVal nCompression As Short = 1)

        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        CProfile.GetBasePeriodicity(nPeriodicity, nCompression, mnBasePeriodicity, mnBaseCompression, msParameters)

    End Sub

    ''' <summary>
    ''' Sets all five timeframe fields exactly as given, with no check that a packed compression
    ''' agrees with CodeCompression; the flags and counts keep their defaults.
    ''' </summary>
    Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal sParameters As String)

        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression
        msParameters = sParameters

    End Sub
    ''' <summary>
    ''' Initial used when passing CPeriod to AS objects.
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="nBasePeriodicity"></param>
    ''' <param name="nBaseCompression"></param>
    ''' <param name="sParameters"></param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, Optional ByVal sParameters As String = Nothing)

        ' Overwrites the five timeframe fields as the five-argument constructor does, but leaves
        ' the analysis flags, LastBars and MinRecs as they were. An omitted sParameters clears the
        ' parameters to Nothing rather than keeping the old string.
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression
        msParameters = sParameters

    End Sub

#End Region

#Region "Custom compare function to be used in arrays"

    ''' <summary>
    ''' Called to determine relationship between CPeriod objects. 
    ''' </summary>
    ''' <param name="x">CPeriod</param>
    ''' <param name="y">CPeriod</param>
    ''' <returns>-1: x &lt; y, 0: x = y, +1: x &gt; y</returns>
    ''' <remarks>This function is called from VB60. It is also used to implement IComparar interface for this 
    ''' class. Overload method added to fix C# problems aroung IComparer interface.</remarks>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        ' Or evaluates both tests. An argument that is not a CPeriod raises ArgumentException, and
        ' its second argument, the parameter name, carries both objects' ToString texts.
        If Not (TypeOf x Is CPeriod) Or Not (TypeOf y Is CPeriod) Then
            Throw New ArgumentException("Invalid object type (!=CPeriod).", x.ToString() & "; " & y.ToString())
        End If
        ' Only periodicity and compression take part in the ordering, so two periods that differ
        ' only in base timeframe or parameters compare as equal.
        Dim oX As CPeriod = x
        Dim oY As CPeriod = y

        '' This comparation won't make much sense for PF and Renko bars... BUT for sort of PF it make sense.
        Return ComparePC(oX.Periodicity, oX.Compression, oY.Periodicity, oY.Compression)

    End Function

    ''' <summary>
    ''' Orders two periodicity-compression pairs in three tiers. A shared periodicity compares
    ''' compressions. A pair where either side is at or below rigM in enum order compares calculated
    ''' status, then enum value. Any other pair compares an estimated span counted in daily bars.
    ''' </summary>
    Private Function ComparePC(ByVal nPeriodicityX As enuPeriodicity, ByVal nCompressionX As Short, ByVal nPeriodicityY As enuPeriodicity, ByVal nCompressionY As Short) As Integer

        '' Time frames compared basedo on number of business days they represent.
        Const datSomeTradeDate As Date = #11/22/2009#
        Dim nBarsPerMonthX As Integer
        Dim nBarsPerMonthY As Integer

        ' Same periodicity: returns the difference of the compressions, e.g. 5 minutes against 15
        ' minutes gives -10, so callers must read only the sign.
        If nPeriodicityX = nPeriodicityY Then
            Return nCompressionX - nCompressionY

        ElseIf nPeriodicityX <= enuPeriodicity.rigM OrElse nPeriodicityY <= enuPeriodicity.rigM Then
            ' At least one side is at or below rigM in enum order. A calculated periodicity ranks
            ' above a non-calculated one, and two of the same kind are ordered by the difference
            ' of their enum values, with compression ignored.
            If CPeriod.IsCalculated(nPeriodicityX) = CPeriod.IsCalculated(nPeriodicityY) Then
                Return nPeriodicityX - nPeriodicityY
            ElseIf CPeriod.IsCalculated(nPeriodicityX) Then
                Return 1
            Else
                Return -1
            End If

        Else
            ' Both sides lie above rigM in enum order. nMonths is the absolute value that the
            ' daily object's NumTradeBarsBetween returns for the span from the weekly object's
            ' trade date for the fixed date back to that object's previous trade date. The
            ' weightings below use it as the number of daily units in one week.
            Dim oTradePeriodMonthX As INSTradePeriodPC = goTradePeriodMgr(enuPeriodicity.rigD, 1)
            Dim oTradePeriodMonthY As INSTradePeriodPC = goTradePeriodMgr(enuPeriodicity.rigW, 1)
            Dim datPrevDate As Date = oTradePeriodMonthY.PrevTradeDate(oTradePeriodMonthY.MakeTradeDate(datSomeTradeDate))
            Dim nMonths As Integer = Math.Abs(oTradePeriodMonthX.NumTradeBarsBetween(oTradePeriodMonthY.MakeTradeDate(datSomeTradeDate), datPrevDate))

            ' Converts X into daily units. Daily is its compression, weekly is nMonths times it,
            ' monthly rounds nMonths × 4.4, quarterly counts 13 weeks and yearly 52. With nMonths
            ' = 5 and compression 1 that gives 5, 22, 65 and 260 for weekly, monthly, quarterly
            ' and yearly. Any other periodicity leaves the count at 0.
            If nPeriodicityX = enuPeriodicity.rigD Then
                nBarsPerMonthX = nCompressionX
            ElseIf nPeriodicityX = enuPeriodicity.rigW Then
                nBarsPerMonthX = nMonths * nCompressionX
            ElseIf nPeriodicityX = enuPeriodicity.rigO Then
                nBarsPerMonthX = CInt(Math.Round(nMonths * 4.4) * nCompressionX)
            ElseIf nPeriodicityX = enuPeriodicity.rigQ Then
                nBarsPerMonthX = nMonths * 13 * nCompressionX
            ElseIf nPeriodicityX = enuPeriodicity.rigY Then
                nBarsPerMonthX = nMonths * 52 * nCompressionX
            End If

            ' The same weighting for Y, so both sides are measured on one scale before the
            ' comparison.
            If nPeriodicityY = enuPeriodicity.rigD Then
                nBarsPerMonthY = nCompressionY
            ElseIf nPeriodicityY = enuPeriodicity.rigW Then
                nBarsPerMonthY = nMonths * nCompressionY
            ElseIf nPeriodicityY = enuPeriodicity.rigO Then
                nBarsPerMonthY = CInt(Math.Round(nMonths * 4.4) * nCompressionY)
            ElseIf nPeriodicityY = enuPeriodicity.rigQ Then
                nBarsPerMonthY = nMonths * 13 * nCompressionY
            ElseIf nPeriodicityY = enuPeriodicity.rigY Then
                nBarsPerMonthY = nMonths * 52 * nCompressionY
            End If

            ' Worked case with nMonths = 5: 15 days (15) against 2 weeks (10) returns 1. 5 days
            ' against 1 week ties at 5 and falls back to the enum difference, so equal spans still
            ' order by periodicity.
            If nBarsPerMonthX > nBarsPerMonthY Then
                Return 1

            ElseIf nBarsPerMonthX = nBarsPerMonthY Then
                Return nPeriodicityX - nPeriodicityY

            Else
                Return -1

            End If

        End If

    End Function

    ''' <summary>
    ''' Called to determine relationship between CPeriod objects. 
    ''' </summary>
    ''' <param name="x">CPeriod</param>
    ''' <param name="y">CPeriod</param>
    ''' <returns>-1: x &lt; y, 0: x = y, +1: x &gt; y</returns>
    ''' <remarks>Overload method added to fix C# problems aroung IComparer interface.</remarks>
    Public Function Compare1(x As CPeriod, y As CPeriod) As Integer Implements IComparer(Of CPeriod).Compare
        ' Typed IComparer(Of CPeriod) entry that forwards to the object version, so it keeps the
        ' same type check and the same ordering.
        Return Compare(x, y)
    End Function
#End Region

#Region "Custom IComparable (CompareTo) implementation"

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Puts this instance on the left, so the sign follows ComparePC with Me as x; a
        ' non-CPeriod obj raises ArgumentException.
        Return Compare(Me, obj)
    End Function

#End Region

#Region "Custom ToString() like methods"

    ''' <summary>
    ''' The first eight members take consecutive implicit values in declaration order, and TestPC
    ''' walks formats from enuRegular to enuXShortTL, so that range must stay contiguous. The later
    ''' members are aliases that share a value with enuShort or enuRegular and need no case of their
    ''' own in GetDescription.
    ''' </summary>
    Public Enum enuCPeriodDescription
        enuRegular
        enuRegularTL
        enuNiceCase
        enuNiceCaseTL
        enuShort
        enuShortTL
        enuXShort
        enuXShortTL
        ''' <summary>
        ''' Alias of enuShort, so a description asked for under this name comes out in the short
        ''' form and is parsed with the short rules.
        ''' </summary>
        enuNsOptimize = enuShort
        ' Another name of a member, as 065's matrix writes it (the timeframe in its training description)
        enuLong = enuRegular
        ' The long (full) description under the name 026 gives it
        CPD_LONG = enuRegular
        ' The long and the short description under the names 075 gives them
        ebdLong = enuRegular
        Concise = enuShort
    End Enum

    ''' <summary>
    ''' Unpacks the object's five timeframe fields and delegates to the universal overload; the
    ''' analysis flags and counts play no part.
    ''' </summary>
    Public Shared Function GetDescription(ByVal oPeriod As CPeriod, ByVal nFormat As enuCPeriodDescription) As String
        Return GetDescription(oPeriod.Periodicity, oPeriod.Compression, oPeriod.BasePeriodicity, oPeriod.BaseCompression, oPeriod.Parameters, nFormat)
    End Function

    '' Wrapper for chart/overlay/scale descriptions
    Private Shared Function GetDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nFormat As enuCPeriodDescription) As String
        ' Uses the timeframe as its own base with empty parameters, so every case takes its
        ' self-based branch. For a periodicity where HasParameters is true, the universal overload
        ' raises ApplicationException. GetDescription calls this wrapper for base texts, and
        ' GetTimeframe calls it for the time, tick, three-line-break and Heikin-Ashi candidates.
        Return GetDescription(nPeriodicity, nCompression, nPeriodicity, nCompression, "", nFormat)
    End Function
    Private Shared Function GetDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sParams As String, ByVal nFormat As enuCPeriodDescription) As String
        ' Like the wrapper above but carries a parameter string; GetTimeframe uses it to rebuild
        ' volume, range, renko and point-and-figure texts from the parameters ParseTimeframe has
        ' just derived.
        Return GetDescription(nPeriodicity, nCompression, nPeriodicity, nCompression, sParams, nFormat)
    End Function
    '' Universal description function.
    Public Shared Function GetDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal sParameters As String, ByVal nFormat As enuCPeriodDescription) As String

        ' ParsePeriodParams fills nCalcValue, nCalcPeriods, nCalcReversal and bCalcTickBased, and
        ' its user-parameter field is used here as the reversal amount shown after ";R".
        Dim nCalcValue As Single        ' _only_ NOTA BENE: Value in percentages, ATR exponents ... NOT CPeriod compression value!!! 
        Dim nCalcPeriods As Integer
        Dim nCalcReversal As Single
        Dim bCalcTickBased As Boolean
        ' Holds the text "T" or "B" that follows ":" whenever a base description is shown.
        Dim bCalcBodyBased As String
        Dim sUnit As String = String.Empty
        ' Stays UNDEFINED when no parameters are parsed, which selects the plain point or share
        ' unit text below.
        Dim nCalcUnit As enuPriceUnit = enuPriceUnit.UNDEFINED

        '' Decoode calc parameters if period is calculated time period
        If Not sParameters Is Nothing AndAlso sParameters.Length > 0 Then
            ' Non-empty parameters are parsed for any periodicity, even one that never prints
            ' them; only periodicities with parameters use the parsed values.
            ParsePeriodParams(sParameters, nCalcUnit, nCalcValue, nCalcPeriods, nCalcReversal, bCalcTickBased)
        ElseIf HasParameters(nPeriodicity) Then
            ' A periodicity that needs parameters cannot be described without them, and a wrapper
            ' overload that passes an empty string for such a periodicity ends here too.
            Throw New System.ApplicationException("No parameters passed in for " & nPeriodicity.ToString)
        Else
            ' NaN marks the value as absent. The periodicities that print the value all need
            ' parameters and so have already thrown above, so the NaN never reaches the text.
            nCalcValue = Single.NaN
        End If

        ' The unit text is built once and shared by every format below. UNDEFINED and
        ' ABSOLUTE give "P"/"Pt" ("S"/"Shares" for volume); PERCENTAGE gives "%"; any other
        ' unit gives the averaging form with its period count, such as "A(14)" or
        ' "Atr(14)". A nonzero reversal adds ";R" and the amount, so a range of 2 with ATR 14
        ' and reversal 3 reads "2A(14);R3".
        If HasParameters(nPeriodicity) Then
            '' Calculated timeframe descriptions:
            '' Point&Figure - 1B;R3T or 1B/1D:T - alt desc.
            '' Point&Figure - 1B/1D:T;R3 - sec alt desc.
            '' Point&Figure - 1B - desc for standard time bases
            '' Volume - 3B/1H - desc for standard time bases

            '' Calculation quantification
            If nCalcUnit = enuPriceUnit.UNDEFINED OrElse nCalcUnit = enuPriceUnit.ABSOLUTE Then
                '' Undefinedn units
                Select Case nFormat
                    Case enuCPeriodDescription.enuShort, enuCPeriodDescription.enuShortTL, enuCPeriodDescription.enuXShort, enuCPeriodDescription.enuXShortTL
                        ' The four short formats, translated or not, take the one-letter unit;
                        ' every other format takes the spelled-out one, and the volume periodicity
                        ' swaps price words for share words.
                        sUnit = TIIf(nPeriodicity = enuPeriodicity.rigS, "S", "P")
                    Case Else
                        sUnit = TIIf(nPeriodicity = enuPeriodicity.rigS, "Shares", "Pt")
                End Select
            ElseIf nCalcUnit = enuPriceUnit.PERCENTAGE Then
                '' Percentages units
                sUnit = "%"
            Else
                '' ATR (or ADX or something else later) units
                Select Case nFormat
                    Case enuCPeriodDescription.enuShort, enuCPeriodDescription.enuShortTL, enuCPeriodDescription.enuXShort, enuCPeriodDescription.enuXShortTL
                        ' The period count sits in parentheses after the unit; ParseTimeframe
                        ' reads both "A(" and "AV(" through their leading A and takes the count
                        ' from between the parentheses.
                        sUnit = TIIf(nPeriodicity = enuPeriodicity.rigS, "AV(", "A(") & nCalcPeriods.ToString & ")"
                    Case Else
                        sUnit = TIIf(nPeriodicity = enuPeriodicity.rigS, "AvgVol(", "Atr(") & nCalcPeriods.ToString & ")"
                End Select
            End If

            '' Reversal pending
            If nCalcReversal <> 0 Then sUnit = sUnit & ";R" & Format(nCalcReversal)

            '' Price base
            bCalcBodyBased = TIIf(bCalcTickBased, "T", "B")

        End If

        '' Description
        Select Case nFormat
            ' Every format block below has the same shape. Calculated bars print their value and
            ' unit, and add "/", the base description and ":T" or ":B" only when the base
            ' periodicity differs from the main one. Plain time periodicities print a count word.
            Case enuCPeriodDescription.enuRegular
                Select Case nPeriodicity

                    ' A three-line-break bar whose base is itself unpacks the base from the
                    ' compression first, as in the other formats.
                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                            ' The base text comes from the wrapper overload, so a base that needs
                            ' parameters would raise; a 5-minute base reads "3LINE BREAK - 5
                            ' MINUTES".
                            Return "3LINE BREAK - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        Else
                            Return "3LINE BREAK - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            ' Self-based: no "/" part, so a value of 100 with absolute units reads
                            ' "VOLUME - 100SHARES".
                            Return "VOLUME - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "VOLUME - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return "RANGE - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            ' Worked case: value 2, ATR unit, 14 periods, reversal 3 and tick flag
                            ' 1 on a 5-minute base give "RANGE - 2ATR(14);R3/5 MINUTES:T".
                            ' ParseTimeframe splits exactly this shape back apart at "-", "/" and
                            ' ":".
                            Return "RANGE - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return "RENKO - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "RENKO - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            ' Heikin-Ashi takes no parameters, so only its base is shown, and a
                            ' self-based one is the bare name.
                            Return "HEIKINASHI"
                        Else
                            Return "HEIKINASHI - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            ' Point-and-figure follows the range pattern, value and upper-cased
                            ' unit first, then the base after "/" when the base differs.
                            Return "POINT&FIGURE - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "POINT&FIGURE - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigT
                        ' Time periodicities print only the compression. 1 or less, including 0
                        ' and negative values, gives the singular word, and 15 gives "15 TICKS".
                        Return TIIf(nCompression <= 1, "TICK", Format(nCompression) & " TICKS")
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, "1 MINUTE", Format(nCompression) & " MINUTES")
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, "DAILY", Format(nCompression) & " DAYS")
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, "WEEKLY", Format(nCompression) & " WEEKS")
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, "MONTHLY", Format(nCompression) & " MONTHS")
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, "QUARTERLY", Format(nCompression) & " QUARTERS")
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, "YEARLY", Format(nCompression) & " YEARS")
                    Case enuPeriodicity.rigAll
                        Return "ALL"
                    Case Else
                        ' Periodicities not listed, rigKg and rigNone among them, fall to this
                        ' text; GetTimeframe recognises rigNone by comparing against the same
                        ' fallback.
                        Return "UNKNOWN"
                End Select
            ' The same texts as enuRegular, passed through TL with %1 to %4 placeholders for the
            ' variable parts, so the fixed part of each pattern stays one literal.
            Case enuCPeriodDescription.enuRegularTL
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)
                            Return "3LINE BREAK - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        Else
                            Return TL("3LINE BREAK - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return TL("VOLUME - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("VOLUME - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return TL("RANGE - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RANGE - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return TL("RENKO - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RENKO - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return TL("HEIKINASHI")
                        Else
                            Return TL("HEIKINASHI - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return TL("POINT&FIGURE - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("POINT&FIGURE - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigT
                        ' Passes the Short compression itself as the TL argument, where the
                        ' untranslated formats use Format(nCompression).
                        Return TIIf(nCompression <= 1, TL("TICK"), TL("%1 TICKS", nCompression))
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, TL("1 MINUTE"), TL("%1 MINUTES", nCompression))
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, TL("DAILY"), TL("%1 DAYS", nCompression))
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, TL("WEEKLY"), TL("%1 WEEKS", nCompression))
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, TL("MONTHLY"), TL("%1 MONTHS", nCompression))
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, TL("QUARTERLY"), TL("%1 QUARTERS", nCompression))
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, TL("YEARLY"), TL("%1 YEARS", nCompression))
                    Case enuPeriodicity.rigAll
                        Return TL("ALL")
                    Case Else
                        Return "UNKNOWN"
                End Select

            ' Mixed-case texts. This format alone does not upper-case the unit; GetTimeframe
            ' compares case-insensitively, so parsing is unaffected.
            Case enuCPeriodDescription.enuNiceCase
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return "3Line Break - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        Else
                            Return "3Line Break - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return "Volume - " & Format(nCalcValue) & sUnit
                        Else
                            Return "Volume - " & Format(nCalcValue) & sUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return "Range - " & Format(nCalcValue) & sUnit
                        Else
                            Return "Range - " & Format(nCalcValue) & sUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return "Renko - " & Format(nCalcValue) & sUnit
                        Else
                            Return "Renko - " & Format(nCalcValue) & sUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return "HeikinAshi"
                        Else
                            Return "HeikinAshi - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return "Point&Figure - " & Format(nCalcValue) & sUnit
                        Else
                            Return "Point&Figure - " & Format(nCalcValue) & sUnit & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigT
                        Return TIIf(nCompression <= 1, "Tick", Format(nCompression) & " Ticks")
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, "1 Minute", Format(nCompression) & " Minutes")
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, "Daily", Format(nCompression) & " Days")
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, "Weekly", Format(nCompression) & " Weeks")
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, "Monthly", Format(nCompression) & " Months")
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, "Quarterly", Format(nCompression) & " Quarters")
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, "Yearly", Format(nCompression) & " Years")
                    Case enuPeriodicity.rigAll
                        Return "All"
                    Case Else
                        ' The fallback text here is mixed case, where the other formats return
                        ' "UNKNOWN".
                        Return "Unknown"
                End Select

            Case enuCPeriodDescription.enuNiceCaseTL
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return TL("3Line Break - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        Else
                            Return TL("3Line Break - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return TL("Volume - %1%2", Format(nCalcValue), sUnit)
                        Else
                            Return TL("Volume - %1%2/%3:%4", Format(nCalcValue), sUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return TL("Range - %1%2", Format(nCalcValue), sUnit)
                        Else
                            Return TL("Range - %1%2/%3:%4", Format(nCalcValue), sUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return TL("Renko - %1%2", Format(nCalcValue), sUnit)
                        Else
                            Return TL("Renko - %1%2/%3:%4", Format(nCalcValue), sUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return TL("HeikinAshi")
                        Else
                            Return TL("HeikinAshi - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return TL("Point&Figure - %1%2", Format(nCalcValue), sUnit)
                        Else
                            Return TL("Point&Figure - %1%2/%3:%4", Format(nCalcValue), sUnit, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigT
                        Return TIIf(nCompression <= 1, TL("Tick"), TL("%1 Ticks", nCompression))
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, TL("1 Minute"), TL("%1 Minutes", nCompression))
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, TL("Daily"), TL("%1 Days", nCompression))
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, TL("Weekly"), TL("%1 Weeks", nCompression))
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, TL("Monthly"), TL("%1 Months", nCompression))
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, TL("Quarterly"), TL("%1 Quarters", nCompression))
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, TL("Yearly"), TL("%1 Years", nCompression))
                    Case enuPeriodicity.rigAll
                        Return TL("All")
                    Case Else
                        Return "UNKNOWN"
                End Select
            ' Abbreviated names. Days keep "DAY"/"DAYS" here, while weeks, months, quarters and
            ' years use two-letter codes.
            Case enuCPeriodDescription.enuShort
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return "3LPB - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        Else
                            Return "3LPB - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return "VOL - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            ' This format joins the base with "/", as all the other formats,
                            ' enuShortTL included, do; it is the separator
                            ' ParseTimeframe looks for.
                            Return "VOL - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return "RN - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "RN - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return "RK - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "RK - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return "HA"
                        Else
                            Return "HA - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return "P&F - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "P&F - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigT
                        ' Ticks and minutes take the same shapes as in enuXShort, "5 T" for five
                        ' ticks and "5 M" for five minutes.
                        Return TIIf(nCompression <= 1, "T", Format(nCompression) & " T")
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, "DAY", Format(nCompression) & " DAYS")
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, "WK", Format(nCompression) & " WK")
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, "QT", Format(nCompression) & " QT")
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, "YR", Format(nCompression) & " YR")
                    Case enuPeriodicity.rigAll
                        Return "ALL"
                    Case Else
                        Return "UNKNOWN"
                End Select
            ' Short texts passed through TL; the placeholders follow the enuShort shapes one to
            ' one.
            Case enuCPeriodDescription.enuShortTL
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return TL("3LPB - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        Else
                            Return TL("3LPB - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return TL("VOL - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("VOL - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return TL("RN - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RN - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return TL("RK - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RK - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return TL("HA")
                        Else
                            Return TL("HA - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return TL("P&F - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("P&F - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigT
                        Return TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, TL("DAY"), TL("%1 DAYS", nCompression))
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, TL("WK"), TL("%1 WK", nCompression))
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, TL("QT"), TL("%1 QT", nCompression))
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, TL("YR"), TL("%1 YR", nCompression))
                    Case enuPeriodicity.rigAll
                        Return TL("ALL")
                    Case Else
                        Return "UNKNOWN"
                End Select
            ' Shortest texts: single letters for days, weeks, quarters, years and All. Months keep
            ' "MN" so they stay apart from minutes' "M", and the three-line-break prefix drops the
            ' spaces around "-".
            Case enuCPeriodDescription.enuXShort
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return "3LPB-" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        Else
                            Return "3LPB-" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            ' Volume shortens to "V", and range, renko and point-and-figure keep
                            ' the "RN", "RK" and "PF" codes.
                            Return "V - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "V - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return "RN - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "RN - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return "RK - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "RK - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return "HA"
                        Else
                            Return "HA - " & GetDescription(nBasePeriodicity, nBaseCompression, nFormat)
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return "PF - " & Format(nCalcValue) & sUnit.ToUpper
                        Else
                            Return "PF - " & Format(nCalcValue) & sUnit.ToUpper & "/" & GetDescription(nBasePeriodicity, nBaseCompression, nFormat) & ":" & bCalcBodyBased
                        End If

                    Case enuPeriodicity.rigT
                        Return TIIf(nCompression <= 1, "T", Format(nCompression) & " T")
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, "D", Format(nCompression) & " D")
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, "W", Format(nCompression) & " W")
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, "Q", Format(nCompression) & " Q")
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, "Y", Format(nCompression) & " Y")
                    Case enuPeriodicity.rigAll
                        Return "A"
                    Case Else
                        Return "UNKNOWN"
                End Select
            ' Extra-short texts passed through TL, matching the enuXShort shapes.
            Case enuCPeriodDescription.enuXShortTL
                Select Case nPeriodicity

                    Case enuPeriodicity.rigL3B
                        If nBasePeriodicity = enuPeriodicity.rigL3B Then
                            DecodeCompression(nCompression, nBasePeriodicity, nBaseCompression)

                            Return TL("3LPB-%1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        Else
                            Return TL("3LPB-%1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigS
                        If nBasePeriodicity = enuPeriodicity.rigS Then
                            Return TL("V - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("V - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigR
                        If nBasePeriodicity = enuPeriodicity.rigR Then
                            Return TL("RN - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RN - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigRK
                        If nBasePeriodicity = enuPeriodicity.rigRK Then
                            Return TL("RK - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("RK - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigH
                        If nBasePeriodicity = enuPeriodicity.rigH Then
                            Return TL("HA")
                        Else
                            Return TL("HA - %1", GetDescription(nBasePeriodicity, nBaseCompression, nFormat))
                        End If

                    Case enuPeriodicity.rigF
                        If nBasePeriodicity = enuPeriodicity.rigF Then
                            Return TL("PF - %1%2", Format(nCalcValue), sUnit.ToUpper)
                        Else
                            Return TL("PF - %1%2/%3:%4", Format(nCalcValue), sUnit.ToUpper, GetDescription(nBasePeriodicity, nBaseCompression, nFormat), bCalcBodyBased)
                        End If

                    Case enuPeriodicity.rigT
                        Return TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                    Case enuPeriodicity.rigM
                        Return TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                    Case enuPeriodicity.rigD
                        Return TIIf(nCompression <= 1, TL("D"), TL("%1 D", nCompression))
                    Case enuPeriodicity.rigW
                        Return TIIf(nCompression <= 1, TL("W"), TL("%1 W", nCompression))
                    Case enuPeriodicity.rigO
                        Return TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                    Case enuPeriodicity.rigQ
                        Return TIIf(nCompression <= 1, TL("Q"), TL("%1 Q", nCompression))
                    Case enuPeriodicity.rigY
                        Return TIIf(nCompression <= 1, TL("Y"), TL("%1 Y", nCompression))
                    Case enuPeriodicity.rigAll
                        Return TL("A")
                    Case Else
                        Return "UNKNOWN"
                End Select
        End Select

        ' Reached only when nFormat is none of the eight handled values, because every inner case
        ' returns.
        Return "UNKNOWN"

    End Function

#End Region

#Region "Convert description to CPeriod and return short description"
    ''' <summary>
    ''' Inverse of GetDescription for one format. ParseTimeframe splits the text, a leading number
    ''' becomes the compression, and each candidate periodicity is described with that compression
    ''' and format and compared without regard to case; the first match sets the outputs. Text that
    ''' matches nothing leaves rigNone and compression 1, and the base pair is written only on the
    ''' paths that assign it.
    ''' </summary>
    Public Shared Sub GetTimeframe(ByVal sDescription As String, _
                                   ByVal nFormat As enuCPeriodDescription, _
                                   ByRef nPeriodicity As enuPeriodicity, _
                                   ByRef nCompression As Short, _
                                   ByRef nBasePeriodicity As enuPeriodicity, _
                                   ByRef nBaseCompression As Short, _
                                   ByRef sParameters As String)

        ' The base pair is not reset here, so a caller's values survive whenever the matched case
        ' does not write them.
        nPeriodicity = enuPeriodicity.rigNone
        nCompression = 1
        ' Blank input returns rigNone with compression 1 and leaves the base pair and the
        ' parameters untouched.
        If sDescription Is Nothing OrElse sDescription.Trim.Length = 0 Then
            Exit Sub
        Else
            ' Replace makes one pass, so a run of four spaces becomes two; generated descriptions
            ' use single spaces between words.
            sDescription = sDescription.Replace("  ", " ")
        End If

        Dim sMainDescription As String
        Dim sBaseDescription As String
        Dim nCalcUnit As enuPriceUnit
        Dim nCalcValue As Single        ' _only_ NOTA BENE: Value in percentages, ATR exponents ... NOT CPeriod compression value!!! 
        ' Splits into main text, base text and a rebuilt parameter string. nCalcUnit and
        ' nCalcValue are written only for texts containing a "-", and only when a unit and value
        ' are found.
        ParseTimeframe(sDescription, sMainDescription, sBaseDescription, sParameters, nCalcUnit, nCalcValue)

        '' First extract compression if given
        If IsNumeric(Left$(sDescription, 1)) Then nCompression = Left$(sDescription, 1)
        ' Together with the line above, tries prefixes of one to five characters and keeps the
        ' longest numeric one, so "15 MINUTES" gives 15. A five-character number beyond the Short
        ' range makes the implicit conversion raise OverflowException.
        If IsNumeric(Left$(sDescription, 2)) Then nCompression = Left$(sDescription, 2)
        If IsNumeric(Left$(sDescription, 3)) Then nCompression = Left$(sDescription, 3)
        If IsNumeric(Left$(sDescription, 4)) Then nCompression = Left$(sDescription, 4)
        If IsNumeric(Left$(sDescription, 5)) Then nCompression = Left$(sDescription, 5)
        ' Zero or a negative lead falls back to 1, so "0 DAYS" is compared against "DAILY" and
        ' matches no time periodicity.
        If nCompression <= 0 Then nCompression = 1

        '' Resolve by testing and also decode compression for calculated bars (or get default base bars is that's not available or relevant)
        '' Perform testing of the bar by deconding description to string using the same algorithm as for encoding. 
        Select Case True
            ' Order matters. Time periodicities and ticks are compared against the whole text,
            ' calculated ones against the main part only, and the first true case wins.
            Case StrComp(GetDescription(enuPeriodicity.rigM, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigM
            Case StrComp(GetDescription(enuPeriodicity.rigD, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigD
            Case StrComp(GetDescription(enuPeriodicity.rigW, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigW
            Case StrComp(GetDescription(enuPeriodicity.rigO, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigO
            Case StrComp(GetDescription(enuPeriodicity.rigQ, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigQ
            Case StrComp(GetDescription(enuPeriodicity.rigY, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigY
            Case StrComp(GetDescription(enuPeriodicity.rigT, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigT
                ' A tick description carries no base part, so the base is fixed at one minute.
                nBasePeriodicity = enuPeriodicity.rigM
                nBaseCompression = 1
            ' Three-line-break and Heikin-Ashi bars parse their base text recursively and pack
            ' it into the compression with CodeCompression(enuPeriodicity, Short).
            ' A three-line-break description always carries its base, so only its main part,
            ' before the "-", is compared.
            Case StrComp(GetDescription(enuPeriodicity.rigL3B, nCompression, nFormat).Split("-"c)(0).Trim, sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigL3B
                ' Recursion parses the base text with the same format, and the values it writes
                ' into the Nothing arguments are discarded. Once matched, "3LINE BREAK - 5
                ' MINUTES" ends with base minutes 5 and a compression of CodeCompression(rigM, 5).
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
                nCompression = CodeCompression(nBasePeriodicity, nBaseCompression)
            ' Heikin-Ashi is matched on the whole main text, which for a self-based description is
            ' the bare name, e.g. "HEIKINASHI" taken from "HEIKINASHI - DAILY".
            Case StrComp(GetDescription(enuPeriodicity.rigH, nCompression, nFormat), sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigH
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
                nCompression = CodeCompression(nBasePeriodicity, nBaseCompression)
            ' Calculated candidates are rebuilt from the parameters just parsed, so the main part
            ' must reproduce value, unit, periods and reversal exactly as GetDescription writes
            ' them. Volume without a parsed unit keeps compression 1; otherwise unit and value are
            ' packed.
            Case StrComp(GetDescription(enuPeriodicity.rigS, nCompression, sParameters, nFormat), sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigS
                If nCalcUnit = enuPriceUnit.UNDEFINED Then
                    nCompression = 1
                Else
                    nCompression = CodeCompression(nCalcUnit, nCalcValue)
                End If
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
            Case StrComp(GetDescription(enuPeriodicity.rigR, nCompression, sParameters, nFormat), sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigR
                ' Range, renko and point-and-figure always pack unit and value; for "RANGE -
                ' 2ATR(14);R3/5 MINUTES:T" the value 2 goes in as 20 tenths in the low bits.
                nCompression = CodeCompression(nCalcUnit, nCalcValue)
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
            Case StrComp(GetDescription(enuPeriodicity.rigRK, nCompression, sParameters, nFormat), sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigRK
                nCompression = CodeCompression(nCalcUnit, nCalcValue)
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
            Case StrComp(GetDescription(enuPeriodicity.rigF, nCompression, sParameters, nFormat), sMainDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigF
                nCompression = CodeCompression(nCalcUnit, nCalcValue)
                GetTimeframe(sBaseDescription, nFormat, nBasePeriodicity, nBaseCompression, Nothing, Nothing, Nothing)
            ' All and None are tried last and against the whole text, after every other candidate
            ' has failed.
            Case StrComp(GetDescription(enuPeriodicity.rigAll, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigAll
            Case StrComp(GetDescription(enuPeriodicity.rigNone, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                nPeriodicity = enuPeriodicity.rigNone
        End Select

        '' Resolve timebases (was previously done in PC at VBase)
        If IsTimeBased(nPeriodicity) And Not IsCalculated(nPeriodicity) Then
            nBasePeriodicity = nPeriodicity
            nBaseCompression = nCompression
        End If
    End Sub
#End Region

#Region "Query period type"

    ''' <summary>
    ''' True for minutes and ticks only; calculated bars count as not intraday whatever their base.
    ''' </summary>
    Public ReadOnly Property Intraday() As Boolean Implements IPeriod.Intraday
        Get
            Return IsIntradayPeriodicity(mnPeriodicity)
        End Get
    End Property
    Public ReadOnly Property TimeBased() As Boolean Implements IPeriod.TimeBased
        Get
            ' Tests the main periodicity only; the base timeframe is not consulted.
            Return IsTimeBased(mnPeriodicity)
        End Get
    End Property

    Public ReadOnly Property Calculated() As Boolean Implements IPeriod.Calculated
        Get
            Return IsCalculated(mnPeriodicity)
        End Get
    End Property


    ''' <summary>
    ''' The base timeframe of a calculated bar is not consulted, so a range bar on a 5-minute base
    ''' is not intraday here.
    ''' </summary>
    Public Shared Function IsIntradayPeriodicity(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return (nPeriodicity = enuPeriodicity.rigM) OrElse (nPeriodicity = enuPeriodicity.rigT)
    End Function

    ''' <summary>
    ''' Includes Heikin-Ashi but not ticks, so rigH is the one periodicity that is both time-based
    ''' and calculated.
    ''' </summary>
    Public Shared Function IsTimeBased(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return nPeriodicity = enuPeriodicity.rigM _
            Or nPeriodicity = enuPeriodicity.rigD _
            Or nPeriodicity = enuPeriodicity.rigW _
            Or nPeriodicity = enuPeriodicity.rigO _
            Or nPeriodicity = enuPeriodicity.rigQ _
            Or nPeriodicity = enuPeriodicity.rigY _
            Or nPeriodicity = enuPeriodicity.rigH
    End Function

    ''' <summary>
    ''' Seven periodicities whose bars are derived from a base; ComparePC ranks these above
    ''' non-calculated ones whenever either side is at or below rigM.
    ''' </summary>
    Public Shared Function IsCalculated(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return nPeriodicity = enuPeriodicity.rigL3B _
            Or nPeriodicity = enuPeriodicity.rigKg _
            Or nPeriodicity = enuPeriodicity.rigRK _
            Or nPeriodicity = enuPeriodicity.rigF _
            Or nPeriodicity = enuPeriodicity.rigS _
            Or nPeriodicity = enuPeriodicity.rigR _
            Or nPeriodicity = enuPeriodicity.rigH
    End Function

    ''' <summary>
    ''' The subset of calculated periodicities that need a parameter string. Three-line-break and
    ''' Heikin-Ashi are calculated but take none, and GetDescription raises ApplicationException
    ''' when one of these five arrives without parameters.
    ''' </summary>
    Public Shared Function HasParameters(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return nPeriodicity = enuPeriodicity.rigKg _
            Or nPeriodicity = enuPeriodicity.rigF _
            Or nPeriodicity = enuPeriodicity.rigR _
            Or nPeriodicity = enuPeriodicity.rigS _
            Or nPeriodicity = enuPeriodicity.rigRK
    End Function

    ''' <summary>
    ''' Ticks plus the calculated periodicities except Heikin-Ashi; SetPCFromFuzzyDescription leaves
    ''' exactly these uncapped at 1000.
    ''' </summary>
    Public Shared Function IsNonTimeBased(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return nPeriodicity = enuPeriodicity.rigT _
            Or nPeriodicity = enuPeriodicity.rigS _
            Or nPeriodicity = enuPeriodicity.rigR _
            Or nPeriodicity = enuPeriodicity.rigKg _
            Or nPeriodicity = enuPeriodicity.rigRK _
            Or nPeriodicity = enuPeriodicity.rigF _
            Or nPeriodicity = enuPeriodicity.rigL3B
    End Function

#End Region

#Region "Clone current time period"
    Public Function Clone() As CPeriod
        ' Goes through the copy constructor, so every field, the flags and bar counts included, is
        ' carried over.
        Return New CPeriod(Me)
    End Function
#End Region

#Region "Public properties: Period descriptions"

    Public Property AnalyzeStrategies() As Boolean
        Get
            Return mbAnalyzeStrategies
        End Get
        Set(ByVal bAnalyzeStrategies As Boolean)
            mbAnalyzeStrategies = bAnalyzeStrategies
        End Set
    End Property

    Public Property AnalyzePatterns() As Boolean
        Get
            Return mbAnalyzePatterns
        End Get
        Set(ByVal bAnalyzePatterns As Boolean)
            mbAnalyzePatterns = bAnalyzePatterns
        End Set
    End Property
    Public Property Analyze() As Boolean
        Get
            ' Reads True if either flag is set and writes the same value into both, so setting
            ' False clears both and a later read gives False.
            Return mbAnalyzeStrategies Or mbAnalyzePatterns
        End Get
        Set(ByVal bAnalyze As Boolean)
            mbAnalyzeStrategies = bAnalyze
            mbAnalyzePatterns = bAnalyze
        End Set
    End Property
    ''' <summary>
    ''' Exposed to IPeriod under the name NumBarsToLoad.
    ''' </summary>
    Public Property LastBars() As Integer Implements IPeriod.NumBarsToLoad
        Get
            Return mnLastBars
        End Get
        Set(ByVal nLastBars As Integer)
            mnLastBars = nLastBars
        End Set
    End Property
    Public Property MinRecs() As Integer
        Get
            Return mnMinRecs
        End Get
        Set(ByVal nMinRecs As Integer)
            mnMinRecs = nMinRecs
        End Set
    End Property

    ''' <summary>
    ''' The four timeframe properties are read-only. The fields change only through the
    ''' constructors, Initialize, the description setters and the fuzzy-description methods.
    ''' </summary>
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

    Public ReadOnly Property BasePeriodicity() As enuPeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Public ReadOnly Property BaseCompression() As Short
        Get
            Return mnBaseCompression
        End Get
    End Property

    ''' <summary>
    ''' Private implementations of the IPeriod members; callers through the interface read the same
    ''' fields as the public properties above.
    ''' </summary>
    Private ReadOnly Property MyPeriodicity() As enuPeriodicity Implements IPeriod.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property MyCompression() As Short Implements IPeriod.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private ReadOnly Property MyBasePeriodicity() As enuPeriodicity Implements IPeriod.BasePeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Private ReadOnly Property MyBaseCompression() As Short Implements IPeriod.BaseCompression
        Get
            Return mnBaseCompression
        End Get
    End Property

    Public ReadOnly Property Parameters() As String Implements IPeriod.Parameters
        Get
            Return msParameters
        End Get
    End Property

    ' 'vb60
    Public Property Description() As String Implements IPeriod.Description
        Get
            ' The regular upper-case description built from all five timeframe fields and the
            ' parameters.
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuRegular)
        End Get
        Set(ByVal sDescription As String)
            ' GetTimeframe receives the fields themselves as ByRef arguments and writes rigNone
            ' and compression 1 into them first, so those values stand whenever no case matches.
            ' The flags and bar counts are untouched.
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuRegular, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    ' 'vb60
    Public Property DescriptionNiceCase() As String
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuNiceCase)
        End Get
        Set(ByVal sDescription As String)
            ' Each description setter parses with the format its getter writes, so a round trip
            ' works only within one format; "Daily" set through ShortDescription would not be read
            ' back as daily, because the short format expects "DAY".
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCase, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    Public Property DescriptionNiceCaseTL() As String
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuNiceCaseTL)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCaseTL, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property
    Public Property DescriptionTL() As String Implements IPeriod.DescriptionTL
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuRegularTL)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuRegularTL, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    ' 'vb60
    Public Property ShortDescription() As String Implements IPeriod.ShortDescription
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuShort)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuShort, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property
    Public Property ShortDescriptionTL() As String Implements IPeriod.ShortDescriptionTL
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuShortTL)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuShortTL, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    ' 'vb60
    Public Property XShortDescription() As String Implements IPeriod.XShortDescription
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuXShort)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuXShort, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    Public Property XShortDescriptionTL() As String Implements IPeriod.XShortDescriptionTL
        Get
            Return GetDescription(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters, enuCPeriodDescription.enuXShortTL)
        End Get
        Set(ByVal sDescription As String)
            CPeriod.GetTimeframe(sDescription, enuCPeriodDescription.enuXShortTL, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Uses the short translated form, so ToString, and with it the ArgumentException text
        ' built in Compare, runs GetDescription and can raise for a period that needs parameters
        ' but has none.
        Return Me.ShortDescriptionTL
    End Function

#End Region

#Region "Translate stuff entered manually into standard time frame"

    ''' <summary>
    ''' Runs the keyword parser, then clamps. The compression becomes at least 1, periodicities
    ''' outside IsNonTimeBased are capped at 1000, and LimitCompression is applied again. "1500m" is
    ''' parsed as minutes 1500 and lowered to 1000 here. Neither method changes the base pair or the
    ''' parameters.
    ''' </summary>
    Public Sub SetPCFromFuzzyDescription(ByVal sDescription As String)

        SetPCFromFuzzyDescriptionUnSafe(sDescription)

        '' Bring back under the ceiling.
        Dim nPeriodicity As enuPeriodicity = mnPeriodicity
        Dim nCompression As Short = mnCompression
        If nCompression <= 0 Then nCompression = 1
        If Not CPeriod.IsNonTimeBased(nPeriodicity) AndAlso nCompression > 1000 Then nCompression = 1000
        nCompression = LimitCompression(nPeriodicity, nCompression)
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
    End Sub
    ''' <summary>
    ''' Keyword search in a fixed order: the first keyword found within its allowed window sets the
    ''' periodicity, and later ones are skipped. "2 weeks" gives weekly 2 and "15m" minutes 15, but
    ''' "1500 min" has its M at position 6, outside the window, and ends as rigNone with compression
    ''' 1.
    ''' </summary>
    Public Sub SetPCFromFuzzyDescriptionUnSafe(ByVal sDescription As String)
        Dim nPeriodicity As enuPeriodicity = enuPeriodicity.rigNone
        Dim nCompression As Short
        Dim nPos As Integer
        ' InStr is 1-based and returns 0 when the text is absent, so the 1-to-4 window means the
        ' letter must start within the first four characters.
        nPos = InStr(sDescription, "D", CompareMethod.Text)
        If nPos >= 1 And nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigD
        End If

        nPos = InStr(sDescription, "W", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigW
        End If

        ' MN and MO both mean months and are tested before the lone M, so "1 MN" and "Monthly"
        ' become months rather than minutes.
        nPos = InStr(sDescription, "MN", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigO
        End If
        nPos = InStr(sDescription, "MO", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigO
        End If
        nPos = InStr(sDescription, "Q", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigQ
        End If
        nPos = InStr(sDescription, "Y", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 4 Then
            nPeriodicity = enuPeriodicity.rigY
        End If
        ' Minutes, ticks, volume and range get a window of five characters, one wider than the
        ' day-to-year letters above.
        nPos = InStr(sDescription, "M", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 5 Then
            nPeriodicity = enuPeriodicity.rigM
        End If
        nPos = InStr(sDescription, "T", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 5 Then
            nPeriodicity = enuPeriodicity.rigT
        End If
        nPos = InStr(sDescription, "V", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 5 Then
            nPeriodicity = enuPeriodicity.rigS
        End If
        nPos = InStr(sDescription, "R", CompareMethod.Text)
        ' Range is skipped when "RK" or "RENKO" appears anywhere, leaving those texts to the renko
        ' checks below.
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 5 AndAlso InStr(sDescription, "RK", CompareMethod.Text) = 0 AndAlso InStr(sDescription, "RENKO", CompareMethod.Text) = 0 Then
            nPeriodicity = enuPeriodicity.rigR
        End If
        nPos = InStr(sDescription, "3L", CompareMethod.Text)
        ' "3L" must start within the first three characters to mean three-line-break.
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 AndAlso nPos <= 3 Then
            nPeriodicity = enuPeriodicity.rigL3B
        End If

        nPos = InStr(sDescription, "RK", CompareMethod.Text)
        ' From here on, the longer names are accepted at any position, but only if no
        ' single-letter keyword matched first.
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigRK
        End If
        nPos = InStr(sDescription, "RENKO", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigRK
        End If

        ' Heikin-Ashi is accepted either as "HA" or as the full name anywhere in the text.
        nPos = InStr(sDescription, "HA", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigH
        End If
        nPos = InStr(sDescription, "HeikinAshi", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigH
        End If

        ' Point-and-figure accepts the full name, "P&F" or "PF".
        nPos = InStr(sDescription, "Point&Figure", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigF
        End If
        nPos = InStr(sDescription, "P&F", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigF
        End If
        nPos = InStr(sDescription, "PF", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigF
        End If

        ' Kagi is accepted as "KG" or as the full word.
        nPos = InStr(sDescription, "KG", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigKg
        End If
        nPos = InStr(sDescription, "KAGI", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigKg
        End If

        nPos = InStr(sDescription, "PF", CompareMethod.Text)
        If nPeriodicity = enuPeriodicity.rigNone AndAlso nPos >= 1 Then
            nPeriodicity = enuPeriodicity.rigF
        End If

        ' Uses the same leading-number rule as GetTimeframe, the longest numeric prefix of up to
        ' five characters. Without one the compression stays 0 and becomes 1 below.
        If IsNumeric(Left$(sDescription, 1)) Then nCompression = Left$(sDescription, 1)
        If IsNumeric(Left$(sDescription, 2)) Then nCompression = Left$(sDescription, 2)
        If IsNumeric(Left$(sDescription, 3)) Then nCompression = Left$(sDescription, 3)
        If IsNumeric(Left$(sDescription, 4)) Then nCompression = Left$(sDescription, 4)
        If IsNumeric(Left$(sDescription, 5)) Then nCompression = Left$(sDescription, 5)

        If nCompression <= 0 Then nCompression = 1

        ' Clamped by periodicity before storing; unrecognised text is rigNone, which
        ' LimitCompression forces to compression 1.
        nCompression = LimitCompression(nPeriodicity, nCompression)

        mnPeriodicity = nPeriodicity
        mnCompression = nCompression

    End Sub

#End Region

#Region "Period key"
    Public Function Key() As String
        ' Built from the five timeframe fields only, so the flags and bar counts do not affect the
        ' key.
        Key = MakeKey(mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression, msParameters)
    End Function

    ''' <summary>
    ''' Pads periodicity and compression to at least three digits, writes the base pair unpadded,
    ''' then the raw parameter text, all joined by "_"; Nothing parameters leave an empty tail.
    ''' Compression 5 with base compression 5 appears as "005" in the second field and "5" in the
    ''' fourth. Periods that Compare calls equal can still get different keys through their base or
    ''' parameters.
    ''' </summary>
    Public Function MakeKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal sParameters As String) As String
        Return _
            Format(CInt(nPeriodicity), "000") _
            & "_" _
            & Format(CInt(nCompression), "000") _
            & "_" _
            & Format(CInt(nBasePeriodicity), "0") _
            & "_" _
            & Format(CInt(nBaseCompression), "0") _
            & "_" _
            & TIIf(sParameters Is Nothing, "", sParameters)
    End Function
#End Region

#Region "Period related code for generating fields and finding charts"

    ''' <summary>
    ''' Creates variable prefix (used in some subroutines as field prefix). Has to be here ... but outisde Function Chart.
    ''' It is solved in the same way in VB6, so I see no other way to make it left versions compatible but to place it here as
    ''' a worksround for non-OOP transition of the code.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Suggestion: Return enuPeriodicity or name of the variable separately from compression and let the
    ''' rest handle the mess... (elsewhere)</remarks>
    Public Function FieldPrefixVB60(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        ' Instance wrapper over the shared FieldPrefix; it uses its arguments, not this object's
        ' fields.
        Return FieldPrefix(nPeriodicity, nCompression)
    End Function

    Public Function FieldPrefix() As String
        ' Prefix for this object's own periodicity and compression.
        Return FieldPrefix(mnPeriodicity, mnCompression)
    End Function

    ''' <summary>
    ''' Maps the periodicity to one lower-case letter, appends the compression when it exceeds 1 or
    ''' the periodicity is intraday, then adds "_". Daily 1 gives "d_", weekly 2 "w2_", minutes 1
    ''' "m1_". Periodicities without a letter, such as rigKg, rigAll and rigNone, give only the
    ''' compression part and "_". DeductPrefix reads back at most three compression digits.
    ''' </summary>
    Public Shared Function FieldPrefix(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

        Dim sPrefix As String = ""

        Select Case nPeriodicity
            Case enuPeriodicity.rigY
                sPrefix = "y"
            Case enuPeriodicity.rigQ
                sPrefix = "q"
            Case enuPeriodicity.rigO
                sPrefix = "o"
            Case enuPeriodicity.rigW
                sPrefix = "w"
            Case enuPeriodicity.rigD
                sPrefix = "d"
            Case enuPeriodicity.rigM
                sPrefix = "m"
            Case enuPeriodicity.rigT
                sPrefix = "t"
            Case enuPeriodicity.rigS
                sPrefix = "s"
            Case enuPeriodicity.rigR
                sPrefix = "r"
            Case enuPeriodicity.rigL3B
                sPrefix = "p"
            Case enuPeriodicity.rigRK
                sPrefix = "e"
            Case enuPeriodicity.rigF
                sPrefix = "x"
            Case enuPeriodicity.rigH
                sPrefix = "h"
        End Select
        ' Intraday prefixes always carry the number, so minutes and ticks of 1 read "m1_" and
        ' "t1_"; a packed compression would print as its whole Short value.
        If nCompression > 1 OrElse IsIntradayPeriodicity(nPeriodicity) Then
            sPrefix = sPrefix & Format(nCompression)
        End If
        sPrefix = sPrefix & "_"

        Return sPrefix
    End Function

    ''' <summary>
    ''' Wrapper for DeductPrefix function for VB60... we need a function that side-steps CPeriod enums type TimeBaseVAriables.
    ''' </summary>
    ''' <param name="sFieldName"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sCleanFieldName"></param>
    ''' <returns></returns>
    ''' <remarks>Suggestion: Return enuPeriodicity or name of the variable separately from compression and let the
    ''' rest handle the mess... (elsewhere)</remarks>
    Public Function DeductPrefixVB60(ByVal sFieldName As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean
        ' Instance wrapper that forwards to the shared DeductPrefix with the same ByRef outputs.
        Return DeductPrefix(sFieldName, nPeriodicity, nCompression, sCleanFieldName)
    End Function

    ''' <summary>
    ''' Inverse of FieldPrefix. It reads the letter, up to three digits of compression and the
    ''' underscore, and returns the rest of the name in sCleanFieldName. "m15_Open" gives minutes 15
    ''' and "Open"; "d_Close" gives daily 1 and "Close".
    ''' </summary>
    Public Shared Function DeductPrefix(ByVal sFieldName As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean

        '' First make sure that this field has prefix.
        If Len(sFieldName) < 3 Then
            ' Names shorter than three characters cannot hold a letter, an underscore and a name,
            ' so they are returned unchanged, and nPeriodicity and nCompression are not written on
            ' this path.
            sCleanFieldName = sFieldName
            Return False
        End If

        '' Check if this field has prefix
        Dim bHasPrefix As Boolean = False

        '' First char of the name
        Dim sPrefix As String = LCase(Left$(sFieldName, 1))
        nCompression = 1

        Dim nLen As Integer

        Select Case sPrefix
            Case "y"
                nPeriodicity = enuPeriodicity.rigY
                bHasPrefix = True
            Case "q"
                nPeriodicity = enuPeriodicity.rigQ
                bHasPrefix = True
            Case "o"
                nPeriodicity = enuPeriodicity.rigO
                bHasPrefix = True
            Case "w"
                nPeriodicity = enuPeriodicity.rigW
                bHasPrefix = True
            Case "d"
                nPeriodicity = enuPeriodicity.rigD
                bHasPrefix = True
            Case "m"
                nPeriodicity = enuPeriodicity.rigM
                bHasPrefix = True
            Case "t"
                nPeriodicity = enuPeriodicity.rigT
                bHasPrefix = True
            Case "s"
                nPeriodicity = enuPeriodicity.rigS
                bHasPrefix = True
            Case "r"
                nPeriodicity = enuPeriodicity.rigR
                bHasPrefix = True
            Case "p"
                nPeriodicity = enuPeriodicity.rigL3B
                bHasPrefix = True
            Case "e"
                nPeriodicity = enuPeriodicity.rigRK
                bHasPrefix = True
            Case "x"
                nPeriodicity = enuPeriodicity.rigF
                bHasPrefix = True
            Case "h"
                nPeriodicity = enuPeriodicity.rigH
                bHasPrefix = True
        End Select

        ' Digit runs are tried longest first: three, then two, then one character after the
        ' letter. "w2_Close" fails the three- and two-character tests because of the underscore
        ' and is read through the one-digit branch.
        If IsNumeric(Mid$(sFieldName, 2, 3)) Then
            nCompression = Mid$(sFieldName, 2, 3)
            ' The clean name starts after the letter, the digits and the underscore. A name with
            ' nothing after them leaves sCleanFieldName unset and keeps the result of the letter
            ' test.
            nLen = Len(sFieldName) - 5
            If nLen > 0 Then
                sCleanFieldName = Right$(sFieldName, nLen)
                ' The underscore test replaces the letter match, so a known letter without the
                ' underscore, as in "dClose", does not count as a prefix.
                bHasPrefix = (Mid$(sFieldName, 5, 1) = "_")
            End If
        ElseIf IsNumeric(Mid$(sFieldName, 2, 2)) Then
            nCompression = Mid$(sFieldName, 2, 2)
            nLen = Len(sFieldName) - 4
            If nLen > 0 Then
                sCleanFieldName = Right$(sFieldName, nLen)
                bHasPrefix = (Mid$(sFieldName, 4, 1) = "_")
            End If
        ElseIf IsNumeric(Mid$(sFieldName, 2, 1)) Then
            nCompression = Mid$(sFieldName, 2, 1)
            nLen = Len(sFieldName) - 3
            If nLen > 0 Then
                sCleanFieldName = Right$(sFieldName, nLen)
                bHasPrefix = (Mid$(sFieldName, 3, 1) = "_")
            End If
        Else
            nCompression = 1
            nLen = Len(sFieldName) - 2
            If nLen > 0 Then
                sCleanFieldName = Right$(sFieldName, nLen)
                bHasPrefix = (Mid$(sFieldName, 2, 1) = "_")
            End If
        End If

        ' Without a prefix the caller gets ticks with compression 0 together with False, so the
        ' return value, not the periodicity, tells whether a prefix was found.
        If Not bHasPrefix Then
            nPeriodicity = enuPeriodicity.rigT
            nCompression = 0
            sCleanFieldName = sFieldName
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region "Codeing and decoding cpecial compressions and parameters/cpecials used in them"

    ''' <summary>
    ''' Writes five "|"-separated fields in the order ParsePeriodParams reads them: value, unit, ATR
    ''' periods, user parameter and tick flag. The unit is joined through &amp; and so appears as
    ''' its numeric value, and the tick flag goes in as 1 or 0. ParseTimeframe passes the reversal
    ''' amount as the user parameter, which GetDescription shows after ";R".
    ''' </summary>
    Public Shared Function BuildPeriodParamsString(ByVal fValue As Single, ByVal nUnit As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal fUserParam1 As Single, ByVal bUpdateOnTicks As Boolean) As String
        Return NumericToUS(fValue) & "|" & nUnit & "|" & NumericToUS(nATRPeriods) & "|" & NumericToUS(fUserParam1) & "|" & NumericToUS(TIIf(bUpdateOnTicks, 1, 0))
    End Function
    ''' <summary>
    ''' Packs atribute of the calculated bar into 2 byte short to be used as compression
    ''' </summary>
    ''' <param name="nParamUnit"></param>
    ''' <param name="fParamValue"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Calculated bars have a "base" and an atribute.Base is any of *D*,*W*,*M*,*T* time base and constitues of 2 lower bits of the 
    ''' bar "type"; if base is tickbar; compression is number of ticks.
    ''' </remarks>
    Public Shared Function CodeCompression(ByVal nParamUnit As enuPriceUnit, ByVal fParamValue As Single) As Short
        '' Unit in the upper bits, value in tenths in the lower bits.
        Return CShort((CInt(nParamUnit) << 13) + CShort(fParamValue / 0.1))
    End Function

    ''' <summary>
    ''' Instance wrapper for the base-timeframe packing; the argument types select the
    ''' (enuPeriodicity, Short) overload.
    ''' </summary>
    Public Function CodeCompressionFromBaseTimeframeVB6(ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short) As Short
        Return CodeCompression(nBasePeriodicity, nBaseCompression)
    End Function
    ''' <summary>
    ''' Packs a base timeframe with the periodicity from bit 12 up and the compression added below
    ''' it, so an underlying value p with compression 5 gives p × 4096 + 5. The sum must fit a
    ''' signed Short or CShort raises OverflowException, and a compression of 4096 or more spills
    ''' into the periodicity bits.
    ''' </summary>
    Public Shared Function CodeCompression(ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short) As Short
        Return CShort((CInt(nBasePeriodicity) << 12) + nBaseCompression)
    End Function

    ''' <summary>
    ''' Undoes the unit packing, where the unit sits from bit 13 up and the value is stored in
    ''' tenths in the low 13 bits; value 2 is stored as 20, with CShort rounding the tenths. The
    ''' right shifts are arithmetic, so stored tenths from 0 to 4095, values 0 to 409.5, round-trip,
    ''' and a set bit 12 reads back negative. Always returns True.
    ''' </summary>
    Public Shared Function DecodeCompression(ByVal nCompression As Short, ByRef nParamUnit As enuPriceUnit, ByRef fParamValue As Single) As Boolean
        nParamUnit = nCompression >> 13
        fParamValue = ((nCompression << 3) >> 3) * 0.1
        Return True
    End Function

    ''' <summary>
    ''' Undoes CodeCompression(enuPeriodicity, Short). The periodicity comes from bit 12 up and the
    ''' base compression from the low 12 bits sign-extended from bit 11, so compressions 0 to 2047
    ''' round-trip and p × 4096 + 5 gives back p and 5. Always returns True.
    ''' </summary>
    Public Shared Function DecodeCompression(ByVal nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short) As Boolean
        nBasePeriodicity = nCompression >> 12
        nBaseCompression = ((nCompression << 4) >> 4)
        Return True
    End Function

    ''' <summary>
    ''' Reads the string BuildPeriodParamsString writes, and only the value field is required. With
    ''' fewer than three fields the unit stays UNDEFINED, periods and user parameter stay 0 and the
    ''' tick flag stays True; a second field alone is ignored. Three fields add unit and periods,
    ''' four the user parameter, and five or more the tick flag as any nonzero value.
    ''' </summary>
    Public Shared Sub ParsePeriodParams(ByVal sParams As String, ByRef nParamType As enuPriceUnit, ByRef fParamValue As Single, ByRef nATRPeriods As Integer, ByRef fUserParam1 As Single, ByRef bUpdateOnTicks As Boolean)
        ' Trim runs first, so whitespace-only text becomes empty and is rejected with
        ' ApplicationException.
        sParams = sParams.Trim
        If sParams Is Nothing OrElse sParams = String.Empty Then
            Throw New ApplicationException("No parameters specified for calculated period.")
        End If

        Dim narrParams() As String = sParams.Split("|"c)
        ' The value is read before the defaults are set, so it is the one field every parameter
        ' string must carry.
        fParamValue = Convert.ToSingle(StringToDecimalUS(narrParams(0)))

        nParamType = enuPriceUnit.UNDEFINED
        nATRPeriods = 0
        fUserParam1 = 0
        bUpdateOnTicks = True
        ' With fewer than three fields the defaults just set stand.
        If narrParams.Length < 3 Then Exit Sub

        nParamType = StringToIntegerUS(narrParams(1))
        nATRPeriods = StringToIntegerUS(narrParams(2))
        If narrParams.Length < 4 Then
            Exit Sub
        ElseIf narrParams.Length < 5 Then
            fUserParam1 = Convert.ToSingle(StringToDecimalUS(narrParams(3)))
            Exit Sub
        Else
            fUserParam1 = Convert.ToSingle(StringToDecimalUS(narrParams(3)))
            bUpdateOnTicks = StringToIntegerUS(narrParams(4)) <> 0
        End If

    End Sub

#End Region

#Region "Test stuff"

    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")>
    Public Function IsNonTimeBasedVB60(nPeriodicity As enuPeriodicity) As Boolean
        ' The three obsolete instance wrappers forward unchanged to the shared tests of the same
        ' name without the suffix.
        Return IsNonTimeBased(nPeriodicity)
    End Function

    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")>
    Public Function IsCalculatedVB60(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return IsCalculated(nPeriodicity)
    End Function

    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")>
    Public Function IsIntradayPeriodicityVB60(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return IsIntradayPeriodicity(nPeriodicity)
    End Function

    ''' <summary>
    ''' Round-trip self-test over twelve periodicities; rigKg, rigRK, rigF and rigH are not
    ''' included. nNumTests grows by one per periodicity, while nNumFailed grows by one per failing
    ''' format-and-compression pair, up to 120 per periodicity.
    ''' </summary>
    Public Sub Test(ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        TestPC(enuPeriodicity.rigNone, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigT, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigS, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigR, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigL3B, nNumTests, nNumFailed)
        '
        TestPC(enuPeriodicity.rigM, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigD, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigW, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigO, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigQ, nNumTests, nNumFailed)
        TestPC(enuPeriodicity.rigY, nNumTests, nNumFailed)
        '
        TestPC(enuPeriodicity.rigAll, nNumTests, nNumFailed)
    End Sub

    ''' <summary>
    ''' For each of the eight formats and compressions 1 to 15, builds a description with the
    ''' wrapper overload, lower-cases it and parses it back. A case fails when the periodicity
    ''' differs, or when the compression differs for any periodicity other than rigNone and rigAll.
    ''' </summary>
    Private Shared Sub TestPC(ByVal nPeriodicity As enuPeriodicity, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        nNumTests = nNumTests + 1
        Dim nCompression As Short
        Dim nFormat As enuCPeriodDescription
        ' The loop relies on the first eight enum members being consecutive from enuRegular to
        ' enuXShortTL; the aliases share those values and add no iterations.
        For nFormat = enuCPeriodDescription.enuRegular To enuCPeriodDescription.enuXShortTL
            nCompression = 1
            For nCompression = 1 To 15

                Dim sDesc As String = GetDescription(nPeriodicity, nCompression, nFormat)
                Dim nChartTypeNew As enuPeriodicity = enuPeriodicity.rigNone
                ' GetTimeframe overwrites both values at its start, so these initial values never
                ' reach the check.
                Dim nCompressionNew As Short = -5

                ' Lower-casing checks that parsing ignores case; GetTimeframe compares with
                ' CompareMethod.Text.
                GetTimeframe(LCase(sDesc), nFormat, nChartTypeNew, nCompressionNew, Nothing, Nothing, Nothing)

                If Not (nPeriodicity = nChartTypeNew And (nCompression = nCompressionNew Or nPeriodicity = enuPeriodicity.rigNone Or nPeriodicity = enuPeriodicity.rigAll)) Then
                    nNumFailed = nNumFailed + 1
                End If

            Next
        Next

    End Sub

#End Region

#Region "Limit enuTimeBase and Compression to acceptable values"
    ''' <summary>
    ''' Only weekly compressions are range-checked, and anything above 15 drops to 1. The other
    ''' listed cases have empty bodies and keep their value, since VB cases do not fall through,
    ''' while every unlisted periodicity, such as months, quarters, years, rigAll and rigNone, is
    ''' forced to 1. So 20 weeks becomes 1 week, 20 days stays 20 days and 3 months becomes 1 month.
    ''' </summary>
    Private Shared Function LimitCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Short
        Select Case nPeriodicity
            Case enuPeriodicity.rigT
            Case enuPeriodicity.rigM
            Case enuPeriodicity.rigS
            Case enuPeriodicity.rigR
            Case enuPeriodicity.rigL3B
            Case enuPeriodicity.rigRK
            Case enuPeriodicity.rigKg
            Case enuPeriodicity.rigF
            Case enuPeriodicity.rigH
            Case enuPeriodicity.rigD
            Case enuPeriodicity.rigW
                If nCompression > 15 Then nCompression = 1
            Case Else
                nCompression = 1
        End Select

        Return nCompression
    End Function
#End Region

#Region "Parse given description in tree non-overlapping parts"

    ''' <summary>
    ''' Splits a description into a main part, a base part and a parameter string, in one of three
    ''' shapes. A text with "-" and "/" is read as value, unit, periods and reversal before the "/",
    ''' the base after it and a tick flag after ":". A text with "-" but no "/" takes the part after
    ''' "-" as the base and reads a value from its start. A text without a usable "-" is taken
    ''' whole.
    ''' </summary>
    Private Shared Sub ParseTimeframe(ByVal sDescription As String, ByRef sMainDescription As String, _
       ByRef sBaseDescription As String, ByRef sParameters As String, ByRef nParamUnit As enuPriceUnit, _
       ByRef fParamValue As Single)

        Dim nPos As Integer

        Dim sTempsDescriptionPartToDecodeALTERNATIVE As String
        Dim sTemp As String
        Dim sTokens() As String
        ' Default period count written into the parameters whenever the unit is not read from an
        ' "A(n)" form.
        Dim nParamPeriods As Integer = 14    '' For ATR mode
        Dim nParamReversal As Single
        ' The tick flag stays True when no ":" part follows the base.
        Dim bParamIsTickBased As Boolean = True
        Dim nStaPos As Integer          '' Temp pointer while dismantilng base description
        Dim nEndPos As Integer

        ' IndexOf is 0-based and the test is > 0, so a "-" as the first character counts as no
        ' separator.
        nPos = sDescription.IndexOf("-")
        If nPos > 0 Then
            If sDescription.Contains("/") Then
                '' Typical description: "[ValueComponent]CharComont* x - [#ATRPeriods(#)*][UNIT][;reversal[a-z]*[#reversalvalue]][/descriptor]
                sTokens = sDescription.Substring(nPos + 1).Trim.Split("/:".ToCharArray)
                ' Splitting the part after "-" on "/" and ":" gives the value-and-unit, the base
                ' and the tick flag; "RANGE - 2ATR(14);R3/5 MINUTES:T" yields "2ATR(14);R3", "5
                ' MINUTES" and "T".
                sTemp = sTokens(0)

                '' Main description
                sMainDescription = sDescription.Substring(0, nPos).Trim & " - " & sTemp

                '' Base description
                If sTokens.Length > 1 Then
                    sBaseDescription = sTokens(1)
                    If sTokens.Length > 2 Then bParamIsTickBased = (sTokens(2).Trim.ToUpper = "T")
                Else
                    ' Without a base token the base text becomes "NA", which no generated
                    ' description equals.
                    sBaseDescription = "NA"
                End If

                '' (return combination of caracters that is -->the value component<--
                ''  so that value can be convered and used to decode parameters)
                nPos = 0
                ' Collects the leading value characters up to the first letter, "%" or space, so
                ' "2ATR(14);R3" yields "2"; a decimal point or sign stays part of the value.
                Do While (nPos < sTemp.Length) AndAlso (sTemp.Chars(nPos) <> "%"c) AndAlso (Char.IsLetter(sTemp.Chars(nPos)) = False) AndAlso (Char.IsWhiteSpace(sTemp.Chars(nPos)) = False)
                    sTempsDescriptionPartToDecodeALTERNATIVE &= sTemp.Chars(nPos)
                    nPos += 1
                Loop

                '' Decode price unit.
                If nPos < sTemp.Length Then
                    ' The character after the value picks the unit: P or S absolute, A an
                    ' averaging unit whose count is read from the following parentheses, % a
                    ' percentage, anything else absolute. In the worked text "(" and ")" sit at 4
                    ' and 7, which gives 14 periods and leaves nPos on the ")".
                    Select Case sTemp.Chars(nPos)
                        Case "P"c, "p"c, "S"c, "s"c
                            nParamUnit = enuPriceUnit.ABSOLUTE
                            nPos += 1
                        Case "A"c, "a"c
                            nParamUnit = enuPriceUnit.ATR
                            '' Number of ATR periods is given in brackets behind the unit character.
                            nStaPos = sTemp.IndexOf("(", nPos + 1)
                            nEndPos = sTemp.IndexOf(")", nStaPos + 1)
                            nParamPeriods = CType(sTemp.Substring(nStaPos + 1, nEndPos - nStaPos - 1), Integer)
                            nPos = nEndPos
                        Case "%"c
                            nParamUnit = enuPriceUnit.PERCENTAGE
                            nPos += 1
                        Case Else
                            nParamUnit = enuPriceUnit.ABSOLUTE
                            nPos += 1
                    End Select

                    '' Next part should be reversal amount...
                Else
                    ' Text that is only a value has no unit character; the value is discarded, so
                    ' the parameters come out empty.
                    sTempsDescriptionPartToDecodeALTERNATIVE = String.Empty
                End If

                If Not (sTempsDescriptionPartToDecodeALTERNATIVE Is Nothing) AndAlso sTempsDescriptionPartToDecodeALTERNATIVE.Length > 0 AndAlso IsNumeric(sTempsDescriptionPartToDecodeALTERNATIVE) Then

                    ' The value text converts implicitly to Single. The reversal is the number
                    ' after the first ";" at or after nPos, with one leading letter skipped, so
                    ' ";R3" gives 3 and no ";" gives 0.
                    fParamValue = sTempsDescriptionPartToDecodeALTERNATIVE
                    '' Look for reversal value or point
                    nStaPos = sTemp.IndexOf(";", nPos)
                    If nStaPos >= nPos Then
                        nStaPos += 1
                        If Char.IsLetter(sTemp.Chars(nStaPos)) Then nStaPos += 1
                        nParamReversal = CType(sTemp.Substring(nStaPos), Single)
                    Else
                        nParamReversal = 0
                    End If

                    ' Rebuilds the string GetDescription parses; the worked text gives value 2,
                    ' the ATR unit, 14 periods, reversal 3 and tick flag True.
                    sParameters = BuildPeriodParamsString(fParamValue, nParamUnit, nParamPeriods, nParamReversal, bParamIsTickBased)
                Else
                    ' An unreadable value gives an empty parameter string rather than keeping the
                    ' caller's value.
                    sParameters = ""
                End If

            Else
                '' [PeriodValueDescription/CPeriod(Base) description]
                '' PeriodValueDescription = [CPeriod price unit code][ValueDescription] 
                sMainDescription = sDescription.Substring(0, nPos).Trim
                ' No "/": everything after "-" is the base, as in "3LINE BREAK - 5 MINUTES" or
                ' "HEIKINASHI - DAILY".
                sBaseDescription = sDescription.Substring(nPos + 1).Trim

                '' (look for char that will be the first char used to determine parameter type)
                nPos = 0
                ' The first character picks the unit only when it is not a digit: A for averaging,
                ' % for percentage, anything else absolute. In those cases that character is
                ' skipped before the value is read.
                nParamUnit = enuPriceUnit.ABSOLUTE
                If Not Char.IsDigit(sDescription.Chars(0)) Then
                    nPos += 1
                    Select Case sDescription.Chars(0)
                        Case "A"c, "a"c
                            nParamUnit = enuPriceUnit.ATR
                        Case "%"c
                            nParamUnit = enuPriceUnit.PERCENTAGE
                    End Select
                End If
                '' (return combination of caracters that is -->the value component<--
                ''  so that value can be convered and used to decode parameters)
                Do While (nPos < sDescription.Length) AndAlso (Char.IsLetter(sDescription.Chars(nPos)) = False) AndAlso (Char.IsWhiteSpace(sDescription.Chars(nPos)) = False)
                    ' Collects the value up to the first letter or space; for "3LINE BREAK - 5
                    ' MINUTES" this is "3", so even a three-line-break text yields an
                    ' absolute-unit parameter string with value 3.
                    sTempsDescriptionPartToDecodeALTERNATIVE &= sDescription.Chars(nPos)
                    nPos += 1
                Loop

                '' Decode price unit.
                If Not (sTempsDescriptionPartToDecodeALTERNATIVE Is Nothing) AndAlso sTempsDescriptionPartToDecodeALTERNATIVE.Length > 0 AndAlso IsNumeric(sTempsDescriptionPartToDecodeALTERNATIVE) Then
                    fParamValue = CType(sTempsDescriptionPartToDecodeALTERNATIVE, Single)
                    ' Periods, user parameter and tick flag are fixed at 0, 0 and True on this
                    ' path.
                    sParameters = BuildPeriodParamsString(fParamValue, nParamUnit, 0, 0, True)
                Else
                    sParameters = ""
                End If

            End If
        Else
            ' Without a "-", both parts are the whole text, and the parameter, unit and value
            ' outputs are left as the caller passed them.
            sMainDescription = sDescription
            sBaseDescription = sDescription
            sTemp = ""
        End If

    End Sub
#End Region

End Class
