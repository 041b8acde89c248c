' Reads a Jet database at msPath whose rule, disabled-gene, iteration-info, symbol and group
' tables are named msName plus a suffix, and turns their contents into figures for callers.
' CheckKBs and AdjustFilter load rules through LoadRules and total their Hits. AdjustFilter then
' bisects one statistic's threshold until the signal count per 1000 training bars meets a target,
' and stores the result in mfAdjustedFilterValue. GetFitness calls GetNoOfIterations to size its
' arrays before GetInfo fills them by iteration number. Each query method opens its own connection
' per call, and mbDynamic switches on per-date filtering throughout.
#Region " Imports "


Imports PelviLix
Imports CallaRo


#End Region

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region " Members "

    ''' <summary>
    ''' Suffix joined to msName to form the symbol table name, so msName "X" gives table
    ''' "X_Symbols".
    ''' </summary>
    Public Const SYMBOLS_TABLE As String = "_Symbols"

#End Region

    ''' <summary>
    ''' Fills the ByRef outputs from the database and the ini file. bLong and bShort report only
    ''' whether each rules table exists; LoadRules runs either way. The rule and signal counts for a
    ''' side are written only when LoadRules returns True, so otherwise they keep the caller's
    ''' values. nNumSymbols is written only when the data table exists.
    ''' </summary>
    Public Overloads Sub CheckKBs(ByVal colGenes As Collection, _
                        ByVal tFilter As TypeGALookup, _
                        ByVal dDate As Date, _
                        ByVal sDisabledLong As String, _
                        ByVal sDisabledShort As String, _
                        ByRef nTrainBarsCount As Integer, _
                        ByRef bLong As Boolean, _
                        ByRef nLongRules As Integer, _
                        ByRef nLongSignals As Integer, _
                        ByRef bShort As Boolean, _
                        ByRef nShortRules As Integer, _
                        ByRef nShortSignals As Integer, _
                        ByRef nNumSymbols As Integer)

        Dim aDisabledGenes() As Integer = Nothing
        Dim nIndex As Integer
        Dim ini As New CIni(msPath, msName)
        ' Jet OLE DB connection to the file at msPath; Mode=Share Deny None lets the other methods
        ' here open their own connections to the same file.
        Dim dbPriceData As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)
        Dim dtSourceSymbols As DataTable
        Dim sSQL As String
        Dim sTableName As String
        Dim nCount As Integer
        Dim aChromLong() As CChromosome = Nothing
        Dim aChromShort() As CChromosome = Nothing

        ' Database values
        nTrainBarsCount = ini.LoadData("TrainBarsCount", "Value", 0)

        ' The ini file was read first, so nTrainBarsCount holds the stored value before any
        ' dynamic override below.
        dbPriceData.Open()

        ' find symbols
        sTableName = msName + DATA_TABLE
        ' Jet SQL has no COUNT(DISTINCT ...), so the distinct symbols are selected in a subquery
        ' and counted outside it.
        sSQL = "SELECT COUNT(*) AS NumSymbols FROM (SELECT DISTINCT Symbol FROM [" + sTableName + "])"

        If dbPriceData.TableExists(sTableName) Then
            dtSourceSymbols = dbPriceData.GetDataTable(sSQL, sTableName)
            ' An aggregate COUNT always returns one row, so Rows(0) exists even when the table is
            ' empty. In dynamic mode the stored bar count is replaced by symbols times
            ' mnBarsPriorTo; for example, 4 symbols and 250 bars give 1000.
            nNumSymbols = dtSourceSymbols.Rows(0)("NumSymbols")
            ' adjust number of training bars for special case
            If mbDynamic Then nTrainBarsCount = nNumSymbols * mnBarsPriorTo
            dtSourceSymbols.Dispose()
        End If

        ini.Dispose()

        ' Long side: the table check feeds bLong only, and LoadRules fills aChromLong using the
        ' enuPPT lookup.
        sTableName = msName + LONG_RULES_TABLE
        bLong = dbPriceData.TableExists(sTableName)
        If colGenes IsNot Nothing Then
            ' The signal total is the sum of Hits over every loaded rule; for example, rules with
            ' 3, 5 and 2 hits give nLongSignals 10.
            If LoadRules(colGenes, True, msName, CountInputs(colGenes, True), dDate, True, tFilter, False, enuGALookupType.enuPPT, Nothing, aChromLong) Then
                nLongRules = aChromLong.Length
                nLongSignals = 0
                For nIndex = 0 To aChromLong.Length - 1
                    nLongSignals += aChromLong(nIndex).Hits
                Next nIndex
            End If
        End If

        ' Short side, the same as the long side but with the False direction flag and the short
        ' rules table.
        sTableName = msName + SHORT_RULES_TABLE
        bShort = dbPriceData.TableExists(sTableName)
        If colGenes IsNot Nothing Then
            If LoadRules(colGenes, False, msName, CountInputs(colGenes, False), dDate, True, tFilter, False, enuGALookupType.enuPPT, Nothing, aChromShort) Then
                nShortRules = aChromShort.Length
                nShortSignals = 0
                For nIndex = 0 To aChromShort.Length - 1
                    nShortSignals += aChromShort(nIndex).Hits
                Next nIndex
            End If
        End If

        ' The connection is only used for the table-existence checks, so it is closed after both
        ' sides are loaded.
        dbPriceData.Close() : dbPriceData.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the Gene numbers of rows flagged Disabled for one side, in ascending order. If the
    ''' table is missing or no row matches, anDisabled is left exactly as the caller passed it.
    ''' </summary>
    Public Sub DisabledGenes(ByVal dEndDate As Date, _
                             ByVal bLong As Boolean, _
                             ByRef anDisabled() As Integer)

        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Dim sTableName As String
        Dim dbDisabledGenes As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)
        Dim nIndex As Integer
        Dim nGene As Integer

        dbDisabledGenes.Open()

        ' Disabled genes
        sTableName = msName + If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)
        If dbDisabledGenes.TableExists(sTableName) Then
            ' Only genes marked Disabled are fetched. In dynamic mode each end date has its own
            ' set, so the date is added as a US-format Jet date literal.
            sSQL = "SELECT * FROM [" + sTableName + "] WHERE [Disabled] = True"
            ' New GA -- there can be a disabled gene table per date
            If mbDynamic Then sSQL &= " And [Date] = #" + DateFormatToUS(dEndDate) + "#"
            ' Ordering by Gene makes the returned array ascending.
            sSQL &= " ORDER BY [Gene] ASC"
            dt = dbDisabledGenes.GetDataTable(sSQL, sTableName)
        End If

        ' GetDataTable has already copied the rows into memory, so the connection can be closed
        ' before they are read.
        dbDisabledGenes.Close() : dbDisabledGenes.Dispose()
        ' Exiting here skips the ReDim, which is what leaves the caller's array unchanged on empty
        ' results.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub

        ' ReDim replaces the caller's array with one slot per disabled row.
        ReDim anDisabled(dt.Rows.Count - 1)
        For nIndex = 0 To dt.Rows.Count - 1
            nGene = dt.Rows(nIndex)("Gene")
            anDisabled(nIndex) = nGene
        Next nIndex

        dt.Dispose()

    End Sub

    ''' <summary>
    ''' Finds the threshold on one statistic (nLookup) at which the loaded rules yield
    ''' fDesiredSignals signals per 1000 training bars. It loads the long rules, or the short rules
    ''' if none are found, and takes the statistic's min and max over them. It then bisects that
    ''' range, counting Hits only for rules on the passing side of the midpoint. Returns False when
    ''' colGenes is Nothing or no rules load; otherwise it sets fAdjustedValue and
    ''' mfAdjustedFilterValue and returns True.
    ''' </summary>
    Public Function AdjustFilter(ByVal colGenes As Collection, _
                                 ByVal tFilter As TypeGALookup, _
                                 ByVal dDate As Date, _
                                 ByVal nLookup As enuGALookupType, _
                                 ByVal sDisabledLong As String, _
                                 ByVal sDisabledShort As String, _
                                 ByVal fDesiredSignals As Single, _
                                 ByRef nTrainBarsCount As Integer, _
                                 ByRef fAdjustedValue As Single) As Boolean

        Dim bFound As Boolean
        Dim bLastLess As Boolean
        Dim fLastValue As Single
        Dim fValue As Single
        Dim nDecimalPlaces As Integer
        Dim fMaxValue As Single
        Dim fMinValue As Single
        Dim sSQL As String
        Dim sTableName As String
        Dim nCount As Integer
        Dim nIteration As Integer
        Dim nLastCount As Integer
        Dim nLastMinCount As Integer
        Dim fMidValue As Single
        Dim aChrom() As CChromosome = Nothing
        Dim dbWork As CADOConnection
        Dim sInput As String
        Dim sDisabled As String
        Dim bDescending As Boolean

        ' Returns before goMouse.Busy, so no Done call is needed on this path; every later return
        ' calls goMouse.Done.
        If colGenes Is Nothing Then Return False
        goMouse.Busy()

        dbWork = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)
        dbWork.Open()

        sTableName = msName + LONG_RULES_TABLE
        ' Long rules are tried first and only when their table exists; bFound stays False if the
        ' table is missing or LoadRules finds nothing.
        If dbWork.TableExists(sTableName) Then
            bFound = LoadRules(colGenes, True, msName, CountInputs(colGenes, True), dDate, True, tFilter, True, nLookup, Nothing, aChrom)
            sDisabled = sDisabledLong
        End If

        ' The connection was only needed for the existence check. The short-side fallback below
        ' calls LoadRules without checking that its table exists.
        dbWork.Close() : dbWork.Dispose()

        If bFound = False Then
            sTableName = msName + SHORT_RULES_TABLE
            LoadRules(colGenes, False, msName, CountInputs(colGenes, False), dDate, True, tFilter, True, nLookup, Nothing, aChrom)
            sDisabled = sDisabledShort
        End If

        ' Sets the rounding precision used by the bisection for each lookup. bDescending marks the
        ' upper-bound statistics (StDev, MaxActiveGenes, MaxBIT), where a rule passes when its
        ' value is at or below the threshold. A lookup not listed here leaves nDecimalPlaces at 0
        ' and bDescending False.
        Select Case nLookup
            Case enuGALookupType.enuPPT : nDecimalPlaces = 2
            Case enuGALookupType.enuHR : nDecimalPlaces = 2
            Case enuGALookupType.enuAPR : nDecimalPlaces = 2
            Case enuGALookupType.enuStDev : bDescending = True : nDecimalPlaces = 3
            Case enuGALookupType.enuHits : nDecimalPlaces = 1
            Case enuGALookupType.enuUniqueness : nDecimalPlaces = 2
            Case enuGALookupType.enuSNR : nDecimalPlaces = 4
            Case enuGALookupType.enuExcursion : nDecimalPlaces = 2
            Case enuGALookupType.enuWildersRisk : nDecimalPlaces = 4
            Case enuGALookupType.enuMinActiveGenes : nDecimalPlaces = 1
            Case enuGALookupType.enuMaxActiveGenes : bDescending = True : nDecimalPlaces = 1
            Case enuGALookupType.enuMaxBIT : bDescending = True : nDecimalPlaces = 2
            Case enuGALookupType.enuMinBIT : nDecimalPlaces = 2
        End Select

        ' With no rules there is no range to search, so the method fails after restoring the
        ' cursor.
        If aChrom Is Nothing OrElse aChrom.Length <= 0 Then
            goMouse.Done() : Return False
        End If

        ' Starting at opposite infinities lets the first rule's value set both bounds.
        fMinValue = Single.PositiveInfinity
        fMaxValue = Single.NegativeInfinity
        nCount = 0

        ' First pass collects the full value range and the total hits of all rules, which is the
        ' most signals any threshold can yield.
        For nIteration = 0 To aChrom.Length - 1
            Select Case nLookup
                Case enuGALookupType.enuPPT : fValue = aChrom(nIteration).Profit
                Case enuGALookupType.enuHR : fValue = aChrom(nIteration).HitRate
                Case enuGALookupType.enuAPR : fValue = aChrom(nIteration).APR
                Case enuGALookupType.enuStDev : fValue = aChrom(nIteration).StandardDeviation
                Case enuGALookupType.enuHits : fValue = aChrom(nIteration).Hits
                Case enuGALookupType.enuUniqueness : fValue = aChrom(nIteration).Uniqueness
                Case enuGALookupType.enuSNR : fValue = aChrom(nIteration).SignalToNoiseRatio
                Case enuGALookupType.enuExcursion : fValue = aChrom(nIteration).Excursion
                Case enuGALookupType.enuWildersRisk : fValue = aChrom(nIteration).WildersRisk
                Case enuGALookupType.enuMinActiveGenes : fValue = aChrom(nIteration).NumActiveGenes
                Case enuGALookupType.enuMaxActiveGenes : fValue = aChrom(nIteration).NumActiveGenes
                Case enuGALookupType.enuMaxBIT : fValue = aChrom(nIteration).AvgBarsInTrade
                Case enuGALookupType.enuMinBIT : fValue = aChrom(nIteration).AvgBarsInTrade
            End Select
            fMinValue = Math.Min(fMinValue, fValue)
            fMaxValue = Math.Max(fMaxValue, fValue)
            nCount += aChrom(nIteration).Hits
        Next nIteration

        ' Normalizes hits to signals per 1000 training bars; for example, 150 hits over 3000 bars
        ' gives 50. When nTrainBarsCount is 0 the raw hit total is compared instead.
        If nTrainBarsCount > 0 Then nCount = CInt(nCount / nTrainBarsCount * 1000)
        ' Even the loosest threshold cannot reach the target, so the loosest one is returned: the
        ' minimum for ascending lookups, the maximum for descending ones.
        If nCount < fDesiredSignals Then
            fAdjustedValue = If(bDescending, fMaxValue, fMinValue)
            mfAdjustedFilterValue = fAdjustedValue
            goMouse.Done() : Return True
        End If

        nIteration = 0

        ' Bisection: each pass counts the signals at the midpoint and moves one bound to it.
        Do
            If nLookup = enuGALookupType.enuHits Then
                ' Hits are whole numbers, so the midpoint is converted to an integer. CInt rounds
                ' halves to even; for example, min 3 and max 8 give 5.5, which becomes 6.
                fMidValue = CInt(Math.Round((fMaxValue + fMinValue) / 2, nDecimalPlaces))
            Else
                ' For example, with PPT bounds 0.10 and 0.50, the midpoint rounded to 2 places is
                ' 0.30.
                fMidValue = Math.Round((fMaxValue + fMinValue) / 2, nDecimalPlaces)
            End If
            nCount = 0

            For nIndex As Integer = 0 To aChrom.Length - 1
                Select Case nLookup
                    Case enuGALookupType.enuPPT : fValue = aChrom(nIndex).Profit
                    Case enuGALookupType.enuHR : fValue = aChrom(nIndex).HitRate
                    Case enuGALookupType.enuAPR : fValue = aChrom(nIndex).APR
                    Case enuGALookupType.enuStDev : fValue = aChrom(nIndex).StandardDeviation
                    Case enuGALookupType.enuHits : fValue = aChrom(nIndex).Hits
                    Case enuGALookupType.enuUniqueness : fValue = aChrom(nIndex).Uniqueness
                    Case enuGALookupType.enuSNR : fValue = aChrom(nIndex).SignalToNoiseRatio
                    Case enuGALookupType.enuExcursion : fValue = aChrom(nIndex).Excursion
                    Case enuGALookupType.enuWildersRisk : fValue = aChrom(nIndex).WildersRisk
                    Case enuGALookupType.enuMinActiveGenes : fValue = aChrom(nIndex).NumActiveGenes
                    Case enuGALookupType.enuMaxActiveGenes : fValue = aChrom(nIndex).NumActiveGenes
                    Case enuGALookupType.enuMaxBIT : fValue = aChrom(nIndex).AvgBarsInTrade
                    Case enuGALookupType.enuMinBIT : fValue = aChrom(nIndex).AvgBarsInTrade
                End Select

                ' Descending lookups count rules at or below the midpoint; all others count rules
                ' at or above it.
                If bDescending Then
                    If fValue <= fMidValue Then nCount += aChrom(nIndex).Hits
                Else
                    If fValue >= fMidValue Then nCount += aChrom(nIndex).Hits
                End If
            Next nIndex

            If nTrainBarsCount > 0 Then nCount = CInt(nCount / nTrainBarsCount * 1000)

            ' An exact match on the rounded target ends the search early.
            If CInt(fDesiredSignals) = nCount Then Exit Do
            ' Too few signals means the threshold is too strict. For ascending lookups a lower
            ' threshold is needed, so fMaxValue moves down to the midpoint; for descending lookups
            ' a higher one is needed, so fMinValue moves up. Xor flips the branch for descending.
            ' nLastCount and nLastMinCount keep the signal count last seen at each bound.
            If bDescending Xor fDesiredSignals > nCount Then
                fMaxValue = fMidValue : nLastCount = nCount
            Else
                fMinValue = fMidValue : nLastMinCount = nCount
            End If

            ' The loop stops after 50 passes, or once the bound gap, rounded to nDecimalPlaces, is
            ' no longer larger than one unit of that place; for example, with 2 places it stops at
            ' a gap of 0.01 or less.
            nIteration += 1
        Loop While nIteration < 50 AndAlso Math.Round(Math.Abs(fMaxValue - fMinValue), nDecimalPlaces) > Math.Pow(10, -nDecimalPlaces)

        ' Result choice: the midpoint on an exact hit, the single value if the bounds met, and
        ' otherwise whichever bound's last count was closer to the target. A bound that never
        ' moved keeps a count of 0 in that comparison.
        If CInt(fDesiredSignals) = nCount Then
            fAdjustedValue = fMidValue
        ElseIf fMinValue = fMaxValue Then
            fAdjustedValue = fMinValue
        Else
            fAdjustedValue = If(Math.Abs(nLastCount - fDesiredSignals) < Math.Abs(nLastMinCount - fDesiredSignals), fMaxValue, fMinValue)
        End If

        ' Hits and active-gene counts are integers, so the chosen value is rounded with CInt.
        If nLookup = enuGALookupType.enuHits OrElse _
           nLookup = enuGALookupType.enuMinActiveGenes OrElse _
           nLookup = enuGALookupType.enuMaxActiveGenes Then
            fAdjustedValue = CInt(fAdjustedValue)
        End If

        ' The value is kept on the instance as well as returned through fAdjustedValue.
        mfAdjustedFilterValue = fAdjustedValue
        goMouse.Done() : Return True

    End Function

    ''' <summary>
    ''' Copies each row of the side's info table into the arrays at the index given by its Iteration
    ''' column. The arrays must already be long enough for the largest iteration, as GetFitness
    ''' ensures. The table name here passes msName through SQLFixup first.
    ''' </summary>
    Public Sub GetInfo(ByVal bLong As Boolean, ByVal dEndDate As Date, ByRef afAvgFitness() As Single, ByRef afMaxFitness() As Single, ByRef anNumRules() As Integer)

        Dim n As Int32
        Dim sSQL As String
        Dim dt As DataTable
        Dim nCount As Integer
        Dim bHasMaxFitness As Boolean
        Dim sTableName As String
        Dim dbValidateGA As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)

        sTableName = SQLFixup(msName) + If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
        sSQL = "SELECT * FROM [" + sTableName + "]"
        sSQL &= AddWhereStatement(Nothing, dEndDate, False, bLong)

        dbValidateGA.Open()

        ' Checked before the query so afMaxFitness is only written when the table has that column;
        ' otherwise its entries keep their prior values.
        bHasMaxFitness = dbValidateGA.FieldExists(sTableName, "MaxFitness")

        dt = dbValidateGA.GetDataTable(sSQL, sTableName)
        If dt IsNot Nothing Then
            For n = 0 To dt.Rows.Count - 1
                nCount = dt.Rows(n)("Iteration")
                ' Iteration is used directly as the array index; for example, a row with Iteration
                ' 7 fills element 7 of each array.
                afAvgFitness(nCount) = dt.Rows(n)("AvgFitness")
                If bHasMaxFitness Then afMaxFitness(nCount) = dt.Rows(n)("MaxFitness")
                anNumRules(nCount) = dt.Rows(n)("RulesFound")
            Next n
        End If
        dt.Dispose() : dt = Nothing

        dbValidateGA.Close() : dbValidateGA.Dispose() : dbValidateGA = Nothing

    End Sub

    ''' <summary>
    ''' Returns the largest Iteration value for the side and end date, or 0 if the table is missing
    ''' or no rows match.
    ''' </summary>
    Public Sub GetNoOfIterations(ByVal bLong As Boolean, _
                                 ByVal dEndDate As Date, _
                                 ByRef lNumRecs As Integer)

        Dim sSQL As String
        Dim bExists As Boolean
        Dim sTableName As String
        Dim dt As DataTable
        Dim dbValidateGA As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)

        lNumRecs = 0
        sTableName = msName + If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
        dbValidateGA.Open()
        bExists = dbValidateGA.TableExists(sTableName)
        ' lNumRecs is reset before the query, so every path that finds nothing reports 0.
        lNumRecs = 0

        If bExists = True Then
            sSQL = "SELECT * FROM [" + sTableName + "] "
            sSQL &= AddWhereStatement(Nothing, dEndDate, False, bLong)
            ' The ascending order makes the last row the highest iteration.
            sSQL &= " Order By Iteration ASC"

            dt = dbValidateGA.GetDataTable(sSQL, sTableName)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    lNumRecs = dt.Rows(dt.Rows.Count - 1)("Iteration")
                End If
                dt.Dispose() : dt = Nothing
            End If
        End If

        dbValidateGA.Close() : dbValidateGA.Dispose() : dbValidateGA = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds mlistSymbols and mlistGroups as name-to-ID maps from the symbol and group tables. A
    ''' missing table leaves its list empty. SortedList.Add throws on a duplicate name, so each name
    ''' must appear once per table.
    ''' </summary>
    Public Sub LoadSymbolAndGroupIDs()

        Dim sSQL As String
        Dim bExists As Boolean
        Dim sTableName As String
        Dim dt As DataTable

        Dim sSymbol As String
        Dim sGroup As String
        Dim nIndex As Integer
        Dim nID As Integer

        Dim dbValidateGA As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)

        ' Load symbols/groups
        dbValidateGA.Open()

        sTableName = msName + SYMBOLS_TABLE
        bExists = dbValidateGA.TableExists(sTableName)

        ' A new list is created even when the table is absent, so no entries from an earlier load
        ' survive.
        mlistSymbols = New SortedList(Of String, Integer)
        If bExists Then
            sSQL = "SELECT * FROM [" + sTableName + "] "
            dt = dbValidateGA.GetDataTable(sSQL, sTableName)
            If dt IsNot Nothing Then
                For nIndex = 0 To dt.Rows.Count - 1
                    nID = dt.Rows(nIndex)("ID")
                    sSymbol = dt.Rows(nIndex)("Symbol")
                    mlistSymbols.Add(sSymbol, nID)
                Next nIndex
            End If
            dt.Dispose() : dt = Nothing
        End If

        sTableName = msName + GROUPS_TABLE
        bExists = dbValidateGA.TableExists(sTableName)

        ' Same pattern as the symbols: the group name is the key and the ID is the value.
        mlistGroups = New SortedList(Of String, Integer)
        If bExists Then
            sSQL = "SELECT * FROM [" + sTableName + "] "
            dt = dbValidateGA.GetDataTable(sSQL, sTableName)
            If dt IsNot Nothing Then
                For nIndex = 0 To dt.Rows.Count - 1
                    nID = dt.Rows(nIndex)("ID")
                    sGroup = dt.Rows(nIndex)("Group")
                    mlistGroups.Add(sGroup, nID)
                Next nIndex
            End If
            dt.Dispose() : dt = Nothing
        End If

        dbValidateGA.Close() : dbValidateGA.Dispose() : dbValidateGA = Nothing

    End Sub

    ''' <summary>
    ''' Fills fitness and rule-count arrays for both sides. GetNoOfIterations gives the highest
    ''' iteration N, and each array is sized for indices 0 through N before GetInfo writes into it.
    ''' </summary>
    Public Sub GetFitness(ByVal dEndDate As Date, _
                          ByRef nNumIterLong As Integer, _
                          ByRef anNumRulesLong() As Integer, _
                          ByRef afAvgFitnessLong() As Single, _
                          ByRef afMaxFitnessLong() As Single, _
                          ByRef nNumIterShort As Integer, _
                          ByRef anNumRulesShort() As Integer, _
                          ByRef afAvgFitnessShort() As Single, _
                          ByRef afMaxFitnessShort() As Single)

        GetNoOfIterations(True, dEndDate, nNumIterLong)
        ' Get long info
        If nNumIterLong > 0 Then
            ' A ReDim bound is the upper index, so N = 20 gives 21 elements, and an Iteration
            ' value of 20 still fits in GetInfo.
            ReDim afAvgFitnessLong(nNumIterLong)
            ReDim afMaxFitnessLong(nNumIterLong)
            ReDim anNumRulesLong(nNumIterLong)
            GetInfo(True, dEndDate, afAvgFitnessLong, afMaxFitnessLong, anNumRulesLong)
        Else
            ' ReDim with upper bound -1 yields empty arrays, not Nothing, so callers can read
            ' Length safely when a side has no iterations.
            ReDim afAvgFitnessLong(-1)
            ReDim afMaxFitnessLong(-1)
            ReDim anNumRulesLong(-1)
        End If

        GetNoOfIterations(False, dEndDate, nNumIterShort)
        ' Get short info
        If nNumIterShort > 0 Then
            ReDim afAvgFitnessShort(nNumIterShort)
            ReDim afMaxFitnessShort(nNumIterShort)
            ReDim anNumRulesShort(nNumIterShort)
            GetInfo(False, dEndDate, afAvgFitnessShort, afMaxFitnessShort, anNumRulesShort)
        Else
            ReDim afAvgFitnessShort(-1)
            ReDim afMaxFitnessShort(-1)
            ReDim anNumRulesShort(-1)
        End If

    End Sub

    ''' <summary>
    ''' Builds the condition part of a WHERE clause, without the keyword, by joining the enabled
    ''' thresholds from tFilter with And. When bExcludeStats is True, the condition for the
    ''' statistic named by nLookup is left out. For example, with MinPPT and MinHits enabled,
    ''' bExcludeStats True and nLookup enuHits, only the [Profit]&gt;= condition remains.
    ''' </summary>
    Public Function GetSQLFilter(ByVal tFilter As TypeGALookup, _
                                 ByVal dDate As Date, _
                                 ByVal bExcludeStats As Boolean, _
                                 ByVal nLookup As enuGALookupType) As String

        Dim sSQLFilter As String = ""

        ' The date condition is added only in dynamic mode, and only when a date was supplied (not
        ' Date.MinValue).
        If mbDynamic AndAlso dDate <> Date.MinValue Then
            sSQLFilter &= "Date = #" + DateFormatToUS(dDate) + "# And "
        End If

        ' Each block applies one threshold, formatted with NumericToUS so the decimal separator
        ' suits Jet SQL. The Max settings use <= and the others use >=.
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuPPT) Then
            If (tFilter.EnableMinPPT) Then sSQLFilter &= "([Profit]>=" + NumericToUS(tFilter.MinPPT) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuHR) Then
            If (tFilter.EnableMinHitRate) Then sSQLFilter &= "([HitRate]>=" + NumericToUS(tFilter.MinHitRate) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuAPR) Then
            If (tFilter.EnableMinAPR) Then sSQLFilter &= "([APR]>=" + NumericToUS(tFilter.MinAPR) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuHits) Then
            If (tFilter.EnableMinHits) Then sSQLFilter &= "([Hits]>=" + NumericToUS(tFilter.MinHits) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuStDev) Then
            If (tFilter.EnableMaxDeviation) Then sSQLFilter &= "([StDeviation]<=" + NumericToUS(tFilter.MaxDeviation) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuMinActiveGenes) Then
            If (tFilter.EnableMinNumActiveGenes) Then sSQLFilter &= "([NumActiveGenes]>=" + NumericToUS(tFilter.MinNumActiveGenes) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuMaxActiveGenes) Then
            If (tFilter.EnableMaxNumActiveGenes) Then sSQLFilter &= "([NumActiveGenes]<=" + NumericToUS(tFilter.MaxNumActiveGenes) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuSNR) Then
            If (tFilter.EnableMinSNR) Then sSQLFilter &= "([SNR]>=" + NumericToUS(tFilter.MinSNR) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuWildersRisk) Then
            If (tFilter.EnableMinWildersRisk) Then sSQLFilter &= "([WildersRisk]>=" + NumericToUS(tFilter.MinWildersRisk) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuExcursion) Then
            If (tFilter.EnableMinExcursion) Then sSQLFilter &= "([Excursion]>=" + NumericToUS(tFilter.MinExcursion) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuMinBIT) Then
            If (tFilter.EnableMinBarsInTrade) Then sSQLFilter &= "([AvgBarsInTrade]>=" + NumericToUS(tFilter.MinBarsInTrade) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuMaxBIT) Then
            If (tFilter.EnableMaxBarsInTrade) Then sSQLFilter &= "([AvgBarsInTrade]<=" + NumericToUS(tFilter.MaxBarsInTrade) + ") And "
        End If
        If (bExcludeStats = False) OrElse (nLookup <> enuGALookupType.enuUniqueness) Then
            If (tFilter.EnableMinUniqueness) Then sSQLFilter &= "([Uniqueness]>=" + NumericToUS(tFilter.MinUniqueness) + ") And "
        End If

        ' Removes the trailing " And " (5 characters). When nothing is enabled, the result is an
        ' empty string.
        If sSQLFilter.EndsWith(" And ") Then sSQLFilter = sSQLFilter.Substring(0, sSQLFilter.Length - 5)
        Return sSQLFilter

    End Function

End Class
