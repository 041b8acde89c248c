' Loads a profile's strategies into the manager, checks that the symbols they use are in the
' profile, and keeps per-strategy enabled timeframes and backtest settings in the profile INI
' store (goProfileIni) and in each strategy's .ots file. LoadStrategies drives the load: it raises
' mbLoadingStrategies, drops strategies whose files are gone, hands the rest to
' LoadVerifyCompileStrategy, initializes the manager through InitStrategy, then gathers block
' symbols into matSymbols. InitStrategy gives a block the full list of profile periods from
' mcolPeriods before LoadStrategyTimeFrames and GetAllTimeFrames read which of them are enabled
' under the TimeFrameEnabled_<strategy> section. SaveStrategyTimeFrames writes those keys back and
' checks mbLoadingStrategies to decide whether the .ots file is written as well. The remaining
' members persist test settings, open and close the results databases, and combine answers over
' every strategy in mcolStrategies.
Option Explicit On

Imports System.Data.OleDb
Imports CallaRo
Imports PelviLix
Imports PrilaVikStoreAPI
Imports CALMEVIA
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel
Imports System.Configuration

Partial Public Class CStrategyManager
    Inherits CallaRo.CStrategyBlockBase
    Implements PelviLix.IStrategyManager


    Public Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As LandeBex, ByVal bValidateStrategySymbols As Boolean) As String Implements IStrategyManager.LoadStrategies
        Dim colSystems As New SortedList
        Dim sKey As String = Nothing
        Dim oStrategy As CStrategyMain
        Dim oSymb As CallaRo.LandeBex
        Dim sBestStrategySaved As String = Nothing
        Dim sCurrBestStrategy As String
        Dim sMissingSymbols As String = Nothing
        Dim asSymbols() As String
        Dim bAtLeastOneFound As Boolean = True
        ' Progress marker set before each stage; the catch block logs it so a failure can be
        ' traced to the stage that was running.
        Dim mStep As Integer
        Dim tCnfrmSymb As CallaRo.tSymbol
        Dim nC As Integer
        Dim oList As ArrayList
        Dim bCanBacktest As Boolean
        Dim tStratInfo As TypeStrategyRecord
        Dim sStrategy As String
        Try
            gbCacheExits = False

            '--------------------------------------------------------
            'UI threads might ask for havedynamic etc before we are done loading all strategies
            'by setting this flag, we are telling them to wait until we are done loading them.
            '---------------------------------------------------------
            mStep = 1
            mbLoadingStrategies = True ' this tells the other thread to wait
            ' The keys of mcolStrategies, which the loops below treat as strategy file paths, are
            ' copied before Reset runs, and the reload works only from this copy.
            oList = New ArrayList
            For nC = 0 To mcolStrategies.Count - 1
                oList.Add(mcolStrategies.GetKey(nC))
            Next
            Reset()
            'we are going to reload from scratch the strategies
            'so let's clean the results for all strategies

            mStep = 2
            msProfilePath = sProfilePath
            msProfileName = System.IO.Path.GetFileNameWithoutExtension(sProfilePath)

            mStep = 3
            sBestStrategySaved = ""
            sCurrBestStrategy = ""
            ' Seeds the backtest-change date from the test-period date stored in the profile; the
            ' ChangedBackTest getter later clamps it so it is never later than Now.
            mdChangedBackTest = DateTestPeriod

            mStep = 4
            ' Walks backwards so that RemoveAt does not shift the entries still to be visited.
            For nC = oList.Count - 1 To 0 Step -1
                sStrategy = CStr(oList(nC))
                ' Dir returns an empty string when no file matches the path, so strategies whose
                ' file no longer exists are dropped from the reload.
                If Dir(sStrategy).Length = 0 Then
                    oList.RemoveAt(nC)
                End If
            Next

            mStep = 5
            For nC = 0 To oList.Count - 1
                sStrategy = CStr(oList(nC))
                Call GetStrategyInfo(sStrategy, tStratInfo)

                ' VB's Or does not short-circuit, so LoadVerifyCompileStrategy still runs for
                ' every remaining strategy after one has returned True; colSystems is filled
                ' through this call.
                bCanBacktest = bCanBacktest Or LoadVerifyCompileStrategy(sStrategy, sBestStrategySaved, oList, colSystems)
            Next

            ' Subscribers are notified only when no strategy returned True, which includes the
            ' case of an empty list.
            If Not bCanBacktest Then goIDE.NotifySubscribers(enuVBACompileProject.enuVBAStrategies)

            oList.Clear()

            mStep = 6
            ' With an empty path the manager's UniqueID is left unchanged and no timeframes are
            ' read from the profile, but it still receives the full list of periods through
            ' SetTimeFrames.
            InitStrategy(Me, "")

            mbLoadingStrategies = False


            mStep = 7
            ' sCurrBestStrategy is only ever assigned "", so this always resets BestStrategy to
            ' the empty string.
            BestStrategy = sCurrBestStrategy

            mStep = 8
            If (bValidateStrategySymbols) Then

                ' Each entry of colSystems is a loaded CStrategyMain, and its key is the strategy
                ' name quoted in the missing-symbol messages.
                For nC = 0 To colSystems.Count - 1
                    mStep = 9
                    oStrategy = CType(colSystems.GetByIndex(nC), CStrategyMain)

                    mStep = 10
                    sKey = CStr(colSystems.GetKey(nC))

                    asSymbols = oStrategy.GetBlockSymbols()
                    mStep = 11
                    For Each sSymb As String In asSymbols
                        If Len(sSymb) > 0 Then
                            ' The pipes delimit the placeholder names, and the symbol is wrapped
                            ' in pipes so only a whole placeholder name matches, case-insensitively.
                            If InStr("|$INDEX|$SECTOR|$GROUP|$SUBGROUP|", "|" & sSymb & "|", CompareMethod.Text) > 0 Then
                                Continue For
                            End If

                            mStep = 12
                            ' Adds one slot at index mnNumSymbols and keeps the earlier entries;
                            ' the slot is counted only when mnNumSymbols is incremented below.
                            ReDim Preserve matSymbols(mnNumSymbols)
                            tCnfrmSymb.sSymbol = ""
                            tCnfrmSymb.nSymbolType = -1
                            ' Inside this branch bValidateStrategySymbols is True, so the flag
                            ' passed here is always False; the second lookup below passes True.
                            oSymb = oSymbol.GetConfirmSymbol(sSymb, "", "", -1, tCnfrmSymb, Not bValidateStrategySymbols, "CStrategyManager.LoadStrategies")

                            ' A symbol that is not found, or is found but not in the focus list,
                            ' is recorded with type -1 and empty country and exchange, and a
                            ' message is added naming the strategy (%1) and the symbol (%2).
                            If oSymb Is Nothing OrElse Not oSymb.InFocusList Then
                                sMissingSymbols &= modLocalize.TL("The strategy '%1' uses symbol '%2' which is not in your profile!\n", New Object() {sKey, sSymb})
                                matSymbols(mnNumSymbols).sSymbol = sSymb
                                matSymbols(mnNumSymbols).sCountry = ""
                                matSymbols(mnNumSymbols).sExchange = ""
                                matSymbols(mnNumSymbols).nSymbolType = -1
                            Else
                                matSymbols(mnNumSymbols).sSymbol = oSymb.Symbol
                                matSymbols(mnNumSymbols).sCountry = oSymb.Country
                                matSymbols(mnNumSymbols).sExchange = oSymb.Exchange
                                matSymbols(mnNumSymbols).nSymbolType = oSymb.SymbolType
                            End If

                            ' A type of -1 marks a failed first lookup; the symbol is then tried
                            ' again with the flag set to True, and only the country, exchange and
                            ' type are overwritten.
                            If bValidateStrategySymbols AndAlso matSymbols(mnNumSymbols).nSymbolType = -1 Then 'It might contain an index name, lets go to the index symbols
                                oSymb = oSymbol.GetConfirmSymbol(sSymb, "", "", -1, tCnfrmSymb, True, "CStrategyManager.LoadStrategies")
                                If oSymb Is Nothing Then
                                    ' Skips the increment, so this symbol is not counted and its
                                    ' slot is overwritten by the next symbol; the missing-symbol
                                    ' message added above stays in place.
                                    Continue For
                                End If
                                matSymbols(mnNumSymbols).sCountry = oSymb.Country
                                matSymbols(mnNumSymbols).sExchange = oSymb.Exchange
                                matSymbols(mnNumSymbols).nSymbolType = oSymb.SymbolType
                            End If

                            mnNumSymbols += 1
                        End If
                    Next

                    mStep = 13

                Next

                mStep = 14
                ' The advice text is appended once, after all strategies are checked, and only
                ' when at least one symbol was reported missing.
                If Len(sMissingSymbols) > 0 Then
                    sMissingSymbols &= modLocalize.TL("Unless your data feed is OmniData EOD, you must add this symbol to your profile. \nMake also sure this (index) symbol is supported by your data vendor. \nIf you use a different index symbol, you will need to modify the symbol inside the strategy.")
                End If

            End If

            ' When goGlobals reports OmniDataFeedSelected, the missing-symbol text is discarded
            ' and an empty string is returned.
            If goGlobals IsNot Nothing AndAlso goGlobals.OmniDataFeedSelected Then Return String.Empty
            ' Returns Nothing rather than "" when validation was off or nothing was missing,
            ' because sMissingSymbols starts as Nothing.
            Return sMissingSymbols
        Catch e As Exception

            ' The log records the failing stage, the strategy being checked and both best-strategy
            ' values, and the exception is then passed on to the caller.
            modOTError.Log("LoadStrategies failure. Step=" & mStep & vbNewLine &
                      vbTab & "Strategy=" & sKey & ", BestStrategy Saved=" & sBestStrategySaved & ", BestStrategy Current=" & BestStrategy _
                      & "Error: " & e.Message)
            Throw e
        End Try
    End Function

    Public Function CleanStrategyScripts(sStrategy As String) As Boolean

        ' Removes the scripts for this strategy from the strategies project; the result is always
        ' True whatever the delete did.
        CIDE.DeleteProjectScripts(enuVBACompileProject.enuVBAStrategies, sStrategy, Nothing)

        Return True

    End Function

    Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String)
        ' Passes no database or connection, so the strategy path alone supplies the UniqueID.
        InitStrategy(oStrategy, sStrategyPath, Nothing, Nothing)
    End Sub

    Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
        Dim oPrd As CPeriod
        Dim anPeriodicity() As enuPeriodicity = Nothing
        Dim anCompression() As Short = Nothing
        Dim nNum, nNumTimeframes As Integer
        Dim bAll As Boolean = False
        Dim anPeriodicityT() As enuPeriodicity = Nothing
        Dim anCompressionT() As Short = Nothing
        Dim sFilename As String

        ' The UniqueID comes from the database name when a database is given, otherwise from the
        ' strategy path; for example "C:\Strategies\Trend.ots" gives "Trend".
        If oDB Is Nothing Then
            sFilename = sStrategyPath
        Else
            sFilename = oDB.Name
        End If

        If sFilename.Length > 0 Then oStrategy.UniqueID = System.IO.Path.GetFileNameWithoutExtension(sFilename)


        ' Results go to <UserAppPath>\Results\<profile name>.otr, the profile name having been
        ' stored by LoadStrategies.
        oStrategy.LoadSettings(sStrategyPath, msProfilePath, PelviLix.modAppUtils.UserAppPath() & "\Results\" & msProfileName & ".otr", "", oDB, oADOConn)
        CVotingEngineLib.ForceGCShared()
        ' When the profile has no periods, both arrays stay Nothing and SetTimeFrames is called
        ' with a count of zero.
        If mcolPeriods.Count > 0 Then

            'We need to fill these arrays because they are used as reference in the call to EnableStrategyTimeframes
            ReDim anPeriodicity(mcolPeriods.Count - 1)
            ReDim anCompression(mcolPeriods.Count - 1)
            ' The arrays follow the enumeration order of mcolPeriods, which LoadStrategyTimeFrames
            ' also uses, so index n in both refers to the same period.
            For Each oPrd In mcolPeriods.Values
                With oPrd
                    anPeriodicity(nNum) = .Periodicity
                    anCompression(nNum) = CShort(.Compression)
                    nNum += 1
                End With
            Next
        End If

        'Enable the timeframes that have been set for the strategy in NeuroShell Trader's profile
        oStrategy.SetTimeFrames(CShort(mcolPeriods.Count), anPeriodicity, anCompression) 'We need to set the timeframes before setting any timeframe enabled and/or disabled

        'Load the Periodicites and compressions enabled for the strategy
        If sStrategyPath <> "" Then
            ' Requires a CStrategyMain whenever the path is non-empty, since the CType cast throws
            ' otherwise; a block given only a database and an empty path is not loaded here.
            nNumTimeframes = LoadStrategyTimeFrames(oStrategy.UniqueID, bAll, anPeriodicityT, anCompressionT)
            EnableStrategyTimeframes(CType(oStrategy, CStrategyMain), bAll, nNumTimeframes, anPeriodicityT, anCompressionT)
        End If

    End Sub

    ''' <summary>
    ''' Sizes the ByRef arrays to the number of profile periods and returns how many of them are
    ''' enabled; only the first N entries are meaningful. With 5 periods and two enabled, both
    ''' arrays have length 5 and 2 is returned.
    ''' </summary>
    Public Function LoadStrategyTimeFrames(ByVal sStrategy As String, ByRef bAll As Boolean, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer

        Dim oPrd As CPeriod
        Dim nNumTimeframes As Integer

        ' With no profile periods the arrays are left exactly as passed and the count is 0.
        If mcolPeriods.Count > 0 Then
            oPrd = New CPeriod
            ReDim anPeriodicity(mcolPeriods.Count - 1)
            ReDim anCompression(mcolPeriods.Count - 1)
        End If

        nNumTimeframes = GetAllTimeFrames(sStrategy, bAll, anPeriodicity, anCompression)

        Return nNumTimeframes
    End Function

    ''' <summary>
    ''' The arrays must have at least mcolPeriods.Count slots, or the writes below go out of range.
    ''' Enabled periods are packed from index 0 in mcolPeriods order, and the return value is the
    ''' count. The ALL flag is read separately and does not change which periods are listed.
    ''' </summary>
    Private Function GetAllTimeFrames(ByVal sStrategy As String, ByRef bALL As Boolean, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer
        Dim nC As Integer
        Dim oPrd As CPeriod
        Dim bDefault As Boolean
        Dim bEnabled As Boolean

        ' ALL is treated as enabled when the profile has no key for it.
        bALL = GetTimeFrameEnabled(sStrategy, "ALL", True)
        For Each oPrd In mcolPeriods.Values
            With oPrd
                ' With no stored key, only daily periods count as enabled.
                bDefault = (.Periodicity = enuPeriodicity.Day) 'Daily is default in the CPeriod enabled

                bEnabled = GetTimeFrameEnabled(sStrategy, .Description, bDefault)

                If bEnabled Then
                    'There might be a gap in the enabled strategies because of invalid combinations periodicity-compression
                    'so, we first load it into the local parametes and then save it to the final array removing the gaps
                    'anCompression and anPeriodicity will contain all periodicity compressions even if they were not set due to invalid combinations
                    'This is important so we have all periodicity-compressions that NST uses. For example, an index might have a periodicity compression
                    'not supported in other symbol. If the user wants to analyze just such an index, we cannot prevent it.
                    anPeriodicity(nC) = .Periodicity
                    anCompression(nC) = .Compression

                    nC += 1
                End If
            End With
        Next

        Return nC
    End Function

    ''' <summary>
    ''' Profile keys are always written. The .ots strategy file is written only when not loading. A
    ''' key is written only when the new value differs from what the profile reads with the defaults
    ''' the loaders use. So a non-daily timeframe that is disabled and has no stored key is left
    ''' unwritten.
    ''' </summary>
    Public Sub SaveStrategyTimeFrames(ByVal oStrategy As CStrategyMain)
        Dim oPrdF, oPrd As CPeriod
        Dim bFound As Boolean
        Dim nI As Integer
        Dim sStrategy As String
        Dim sFilename As String
        Dim bDefaultAll As Boolean

        sStrategy = oStrategy.UniqueID
        sFilename = PelviLix.modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"

        Dim oIni As CIni = Nothing
        ' While strategies are loading, oIni stays Nothing and only the profile is written; the
        ' SetTimeFrameEnabledStrategy calls are guarded by the same flag.
        If Not mbLoadingStrategies Then oIni = New PelviLix.CIni(sFilename, "INI", "")

        'We need to save all timeframes, so we do not lose the ones filtered in the UI
        bDefaultAll = GetTimeFrameEnabled(sStrategy, "ALL", False)
        ' Reading with both defaults makes an absent key compare unequal to any value. If the key
        ' is absent and AllTimeframes is False, the False read matches but the True read does not,
        ' so the key is written. A stored key is written only when it differs.
        If oStrategy.AllTimeframes <> bDefaultAll OrElse oStrategy.AllTimeframes <> GetTimeFrameEnabled(sStrategy, "ALL", True) Then
            SetTimeFrameEnabledProfile(sStrategy, "ALL", oStrategy.AllTimeframes)
            If Not mbLoadingStrategies Then
                SetTimeFrameEnabledStrategy(oIni, sStrategy, "ALL", oStrategy.AllTimeframes)
            End If

        End If

        'Save enabled timeframes
        For Each oPrd In mcolPeriods.Values
            bFound = False
            ' A linear search of the strategy's enabled timeframes for an entry with the same
            ' periodicity and compression; VB's And evaluates both comparisons.
            For nI = 0 To oStrategy.NumEnabledTimeframes - 1
                oPrdF = oStrategy.GetEnabledTimeframe(nI)

                If oPrd.Periodicity = oPrdF.Periodicity And oPrd.Compression = oPrdF.Compression Then
                    ' Read with a default of False, so an enabled period with no stored key is
                    ' written explicitly as True, even a daily one.
                    bDefaultAll = GetTimeFrameEnabled(sStrategy, oPrd.Description, False)
                    If Not bDefaultAll Then
                        SetTimeFrameEnabledProfile(sStrategy, oPrd.Description, True)

                        If Not mbLoadingStrategies Then
                            SetTimeFrameEnabledStrategy(oIni, sStrategy, oPrd.Description, True)
                        End If

                    End If
                    bFound = True
                    Exit For
                End If
            Next

            If Not bFound Then
                ' Uses the loaders' default, True only for daily. A disabled daily period with no
                ' key reads True and is written False; a disabled 60-minute period with no key
                ' reads False and nothing is written.
                bDefaultAll = GetTimeFrameEnabled(sStrategy, oPrd.Description, oPrd.Periodicity = enuPeriodicity.Day)
                If bDefaultAll Then
                    SetTimeFrameEnabledProfile(sStrategy, oPrd.Description, False)
                    If Not mbLoadingStrategies Then
                        SetTimeFrameEnabledStrategy(oIni, sStrategy, oPrd.Description, False)
                    End If
                End If
            End If
        Next

        ' Closes the .ots file only when it was opened above, which is the same not-loading
        ' condition.
        If Not mbLoadingStrategies Then
            oIni.Dispose()
            oIni = Nothing
        End If
    End Sub

    Public Sub SetTimeFrameEnabledProfile(ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
        ' Profile and .ots file share the section name "TimeFrameEnabled_<strategy>" with one key
        ' per period description plus "ALL", which is what GetTimeFrameEnabled reads back.
        goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)
    End Sub

    Public Sub SetTimeFrameEnabledStrategy(ByVal oIni As PelviLix.CIni, ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
        ' oIni must be an open CIni; SaveStrategyTimeFrames passes one only when strategies are
        ' not loading.
        oIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)
    End Sub


    Private Function IsExistTimeFrameItem(ByVal sStrategy As String, ByVal sItem As String) As Boolean
        Dim bFound As Boolean
        Dim sFilename As String

        ' Opens <UserAppPath>\Strategies\<strategy>.ots, checks for the item in the strategy's
        ' timeframe section, and disposes the file before returning.
        sFilename = PelviLix.modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"
        Dim oIni As New PelviLix.CIni(sFilename, "INI", "")

        bFound = oIni.IsExistData("TimeFrameEnabled_" & sStrategy, sItem)

        oIni.Dispose()

        Return bFound
    End Function

    Private Function IsExistTimeFrameSectionStrategy(ByVal oIni As PelviLix.CIni, ByVal sStrategy As String) As Boolean
        Return oIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
    End Function

    Private Function IsExistTimeFrameSectionProfile(ByVal sStrategy As String) As Boolean
        Return goProfileIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
    End Function

    Public Function GetTimeFrameEnabled(ByVal sStrategy As String, ByVal sDescription As String, ByVal bDefault As Boolean) As Boolean
        ' Reads only the profile, never the .ots file; bDefault is passed to LoadData as the
        ' fallback for a missing key.
        Return goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, sDescription, bDefault)
    End Function

    ''' <summary>
    ''' gets a nicely formatted string showing the trading timeframes enabled for a strategy
    ''' </summary>
    ''' <param name="sStrategy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTimeFrameDescription(ByVal sStrategy As String) As String
        Dim oPrd As CPeriod
        Dim anPeriodicity() As enuPeriodicity = Nothing
        Dim anCompression() As Short = Nothing
        Dim bAll As Boolean = False
        Dim nC As Integer
        Dim nNum As Integer
        Dim sDesc As String = Nothing

        ' ALL takes precedence over the list; otherwise the short descriptions of the enabled
        ' periods are joined with ", " in mcolPeriods order, and "NONE" is returned when none is
        ' enabled.
        nNum = LoadStrategyTimeFrames(sStrategy, bAll, anPeriodicity, anCompression)
        If bAll Then
            sDesc = "ALL"
        Else
            If nNum > 0 Then
                For nC = 0 To nNum - 1
                    oPrd = CProfile.GetPeriod(anPeriodicity(nC), anCompression(nC))
                    sDesc = CStr(IIf(nC > 0, sDesc & ", ", "")) & oPrd.XShortDescriptionTL

                Next
            Else
                sDesc = "NONE"
            End If
        End If

        Return sDesc
    End Function

    ''' <summary>
    ''' tells you if a strategy can trade a given timeframe. You would use this only if you already filtered trades on that timeframe higher up in the analysis
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IStrategyManager.IsTimeFrameEnabledForStrategy
        Dim oPrd As CPeriod
        Dim bIncludesIntraday As Boolean
        Dim bDefault As Boolean
        Dim oPrdT As CPeriod
        Dim bRet As Boolean

        ' If any profile period has an intraday base periodicity, bDefault stays False for every
        ' timeframe; otherwise only daily is enabled by default.
        For Each oPrd In mcolPeriods.Values
            If CPeriod.IsIntradayPeriodicity(oPrd.BasePeriodicity) Then
                bIncludesIntraday = True
                Exit For
            End If
        Next

        oPrdT = CProfile.GetPeriod(nPeriodicity, nCompression)

        If Not bIncludesIntraday Then bDefault = (oPrdT.Periodicity = enuPeriodicity.Day)

        ' Here ALL counts only when stored as True, unlike GetAllTimeFrames, which treats a
        ' missing ALL key as True. With only daily and weekly periods and no keys, daily gives
        ' True and weekly gives False.
        bRet = GetTimeFrameEnabled(sStrategy, oPrdT.Description, bDefault) OrElse GetTimeFrameEnabled(sStrategy, "ALL", False)
        Return bRet
    End Function

    Public Sub SetSWMarketState(ByVal bEnable As Boolean, ByVal sSymbol As String, ByVal sMarketState As String) Implements IStrategyManager.SetSWMarketState
        Dim sError As String = Nothing

        mbMarketState = bEnable
        msMarketStateSymbol = sSymbol

        ' The profile project is compiled before the "MarketState" wrapper is built, and any
        ' earlier wrapper is disposed first so only one is held.
        If mbMarketState Then
            CIDE.GetInstance.Compile(enuVBACompileProject.enuVBAProfile, goProfile.Name, False, False, False, False, Date.MinValue, sError) 'Make sure the class has the SW market state function
            If moSWMarketState IsNot Nothing Then moSWMarketState.Dispose()
            moSWMarketState = New CVBAFuncBool("MarketState")
        Else
            If moSWMarketState IsNot Nothing Then moSWMarketState.Dispose()
        End If

    End Sub


    Public Sub KillSignalQueries()

    End Sub

    Public Function TrainingDate() As Date
        ' Date.MinValue is returned when the profile holds no training date.
        Return goProfileIni.LoadData(INI_SECT_TODO, INI_ITEM_DATE_TRAINING, Date.MinValue)
    End Function

    Public Sub LoadTestSettings(ByRef bFloatingTestPeriod As Boolean, ByRef nBackTestPeriod As Integer, ByRef nForwardTestPeriod As Integer, _
                                ByRef oFixedPeriod As CPeriod, ByRef dFixedStartDate As Date, ByRef dFixedEndDate As Date, ByRef nProfitPerShare As enuCalculationMethod, _
                                ByRef fSlippage As Single, ByRef fEntryCommission As Single, ByRef fExitCommission As Single, ByRef bDontOptimize As Boolean, _
                                ByRef bOptimizedBackTest As Boolean)
        Dim ePeriodicity As enuPeriodicity
        Dim nCompression As Short

        ' Defaults when keys are missing: floating backtest True, backtest length 250, forward
        ' length 0, compression 1, fixed dates the current time at the call, calculation method 0,
        ' and zero slippage and commissions.
        bFloatingTestPeriod = goProfileIni.LoadData("Time Periods", "FloatingBacktest", True)

        nBackTestPeriod = goProfileIni.LoadData("Time Periods", "LenBT", 250)
        nForwardTestPeriod = goProfileIni.LoadData("Time Periods", "LenFT", 0)

        ' The periodicity is stored as an integer and cast back to enuPeriodicity, matching the
        ' CInt written by SaveTestSettings.
        ePeriodicity = CType(goProfileIni.LoadData("Time Periods", "UpdatePeriodicity", 4), enuPeriodicity)
        nCompression = CShort(goProfileIni.LoadData("Time Periods", "UpdateCompression", 1))
        oFixedPeriod = New CPeriod(ePeriodicity, nCompression)

        dFixedStartDate = CDate(goProfileIni.LoadData("Time Periods", "FixedStartDate", Now))
        dFixedEndDate = CDate(goProfileIni.LoadData("Time Periods", "FixedEndDate", Now))

        nProfitPerShare = CType(goProfileIni.LoadData("Profit Calculation", "CalculationMethod", 0), enuCalculationMethod)
        fSlippage = CSng(goProfileIni.LoadData("Profit Calculation", "Slippage", 0.0!))
        fEntryCommission = CSng(goProfileIni.LoadData("Profit Calculation", "EntryCommission", 0.0!))
        fExitCommission = CSng(goProfileIni.LoadData("Profit Calculation", "ExitCommission", 0.0!))


        ' bDontOptimize is stored under DontTestOpenPositions and bOptimizedBackTest under
        ' DynamicBacktest; SaveTestSettings uses the same keys, so the two methods must change
        ' together.
        bDontOptimize = goProfileIni.LoadData("Time Periods", "DontTestOpenPositions", False)
        bOptimizedBackTest = goProfileIni.LoadData("Time Periods", "DynamicBacktest", False)

    End Sub


    Public Sub SaveTestSettings(ByVal bFloatingTestPeriod As Boolean, ByVal nBackTestPeriod As Integer, ByVal nForwardTestPeriod As Integer, _
                           ByVal oFixedPeriod As CPeriod, ByVal dFixedStartDate As Date, ByVal dFixedEndDate As Date, ByVal nProfitPerShare As enuCalculationMethod, _
                           ByVal fSlippage As Single, ByVal fEntryCommission As Single, ByVal fExitCommission As Single, ByVal bDontOptimize As Boolean, _
                            ByVal bOptimizedBackTest As Boolean)

        goProfileIni.SaveData("Time Periods", "FloatingBacktest", bFloatingTestPeriod)

        goProfileIni.SaveData("Time Periods", "LenBT", nBackTestPeriod)
        goProfileIni.SaveData("Time Periods", "LenFT", nForwardTestPeriod)

        ' Enums are saved as integers so that the CType casts in LoadTestSettings restore them.
        goProfileIni.SaveData("Time Periods", "UpdatePeriodicity", CInt(oFixedPeriod.Periodicity))
        goProfileIni.SaveData("Time Periods", "UpdateCompression", CInt(oFixedPeriod.Compression))

        goProfileIni.SaveData("Time Periods", "FixedStartDate", dFixedStartDate)
        goProfileIni.SaveData("Time Periods", "FixedEndDate", dFixedEndDate)

        goProfileIni.SaveData("Profit Calculation", "CalculationMethod", CInt(nProfitPerShare))
        goProfileIni.SaveData("Profit Calculation", "Slippage", fSlippage)
        goProfileIni.SaveData("Profit Calculation", "EntryCommission", fEntryCommission)
        goProfileIni.SaveData("Profit Calculation", "ExitCommission", fExitCommission)

        goProfileIni.SaveData("Time Periods", "DontTestOpenPositions", bDontOptimize)
        goProfileIni.SaveData("Time Periods", "DynamicBacktest", bOptimizedBackTest)


    End Sub


    Public Property ChangedBackTest() As Date
        Get
            ' A date later than now is clamped and the field is overwritten: if it is set to
            ' tomorrow, the first read returns the current time and keeps it.
            If mdChangedBackTest > Now Then mdChangedBackTest = Now
            Return mdChangedBackTest
        End Get

        Set(ByVal dValue As Date)
            mdChangedBackTest = dValue
        End Set
    End Property

    Public Property DateTestPeriod() As Date
        Get
            ' Not cached: each read goes to the profile and returns Date.MinValue when no key
            ' exists; LoadStrategies copies it into mdChangedBackTest.
            Return goProfileIni.LoadData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, Date.MinValue)
        End Get

        Set(ByVal dValue As Date)
            goProfileIni.SaveData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, dValue)

        End Set
    End Property

    Public Sub RefreshProfile()

        ' Does nothing when no profile INI is loaded.
        If goProfileIni IsNot Nothing Then goProfileIni.Reload()
    End Sub

    Public Function HasDynamicOptimizationSetings(ByVal nForwardTest As Integer) As Boolean

        Dim oAnalyzeSettings As TypeAnalyzeSettings

        ' A negative argument means the value is taken from the profile's analyze settings, and
        ' True requires a floating backtest with a forward length above 0. Zero gives False, and
        ' any positive value gives True.
        If nForwardTest < 0 Then
            goProfile.GetAnalyzeSettings(Nothing, CType(-100, enuPeriodicity), 0, oAnalyzeSettings)
            If Not oAnalyzeSettings.bFloatingBacktest OrElse Not oAnalyzeSettings.nLenFT > 0 Then
                Return False
            End If
        Else
            If nForwardTest = 0 Then Return False
        End If

        Return True

    End Function

    Public Sub InitializeResultsDB(ByVal sResultsPath As String)
        ' Both managers are disposed and cleared, but only the main one is recreated, and only
        ' when goDBResults() returns an object; moResultsMgrDSS stays Nothing after this call.
        If moResultsMgr IsNot Nothing Then moResultsMgr.Dispose()
        moResultsMgr = Nothing
        If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.Dispose()
        moResultsMgrDSS = Nothing

        If goDBResults() IsNot Nothing Then
            moResultsMgr = New PrilaVikStoreAPI.CResultsMgr(sResultsPath, msUniqueID, goDBResults())
            moResultsMgr.ResetCache()
        End If

        ' Each strategy opens its own results store from the same path, whether or not the
        ' manager's own store was created.
        For Each oStrat As CStrategyMain In mcolStrategies.Values
            oStrat.InitializeResultsDB(sResultsPath)
        Next

    End Sub


    Public Sub DisposeResultsDB()

        ' Each manager is disposed only if present and then cleared, so calling this again skips
        ' them and only repeats the per-strategy calls.
        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
            moResultsMgr = Nothing
        End If

        If moResultsMgrDSS IsNot Nothing Then
            moResultsMgrDSS.Dispose()
            moResultsMgrDSS = Nothing
        End If

        For Each oStrat As CStrategyMain In mcolStrategies.Values
            oStrat.DisposeResultsDB()
        Next

    End Sub

    Public Function GetBlockSymbols() As String()
        Dim astrSym() As String
        Dim i As Integer = 0
        Dim astrNewSym() As String
        Dim strat As CStrategyMain

        ' Holds Count*15+1 entries, since ReDim takes an upper bound; Array.CopyTo throws if the
        ' combined symbols of all strategies exceed that.
        ReDim astrSym(((mcolStrategies.Count * 15)))

        For Each strat In mcolStrategies.Values
            astrNewSym = strat.GetBlockSymbols
            If Not astrNewSym Is Nothing Then
                astrNewSym.CopyTo(astrSym, i)

                i += astrNewSym.Length
            End If
        Next

        ' Trims to the symbols actually copied, with duplicates kept. Two strategies giving 3 and
        ' 4 symbols leave 7 of 31 slots; with none, the upper bound -1 yields an empty array.
        ReDim Preserve astrSym(i - 1)

        Return astrSym
    End Function

    Public Function HasAnalysisAcrossMultipleTimeframes() As Boolean
        Dim oStrat As CStrategyMain

        ' Returns True at the first strategy that reports it, and False when there are no
        ' strategies.
        For Each oStrat In mcolStrategies.Values
            If oStrat.HasAnalysisAcrossMultipleTimeframes Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Overrides Function Name() As String
        ' Returns the full runtime type name, so a derived class reports its own name.
        Name = Me.GetType.ToString

    End Function
    Public Overrides Function Description() As String
        Description = "Manages multiple strategies."

    End Function

    Public Overrides Function LongDescription() As String
        LongDescription = "Manages multiple strategies, able to determine the best strategy."

    End Function

    ''' <summary>
    ''' The manager reports constant values here: an empty symbol, timeframe 0, no multiple
    ''' connections, and no tracks, vote or filters.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Symbol = ""

        End Get
    End Property


    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Timeframe = 0

        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            AcceptsMultipleConnections = False

        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            HasTracks = False

        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            HasVote = False

        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            HasFilters = False

        End Get
    End Property

    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim oStrat As CStrategyMain
            Trainable = enuAITrain.None

            ' Unsupported from any strategy returns at once; otherwise Supported if at least one
            ' strategy is Supported, and None when all are None or the collection is empty.
            For Each oStrat In mcolStrategies.Values

                ' If any one contains unsupported AI, then cut r
                If oStrat.Trainable = enuAITrain.Unsupported Then
                    Return enuAITrain.Unsupported
                ElseIf oStrat.Trainable = enuAITrain.Supported Then
                    Trainable = enuAITrain.Supported
                End If
            Next
        End Get
    End Property

    Public Overrides Function NoOptimization() As Boolean
        Dim oStrat As CStrategyMain

        ' True only when every strategy skips optimization, and also when there are no strategies.
        For Each oStrat In mcolStrategies.Values
            If Not oStrat.NoOptimization Then Return False
        Next

        Return True
    End Function

    Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
        Get
            Dim oStrat As CStrategyMain

            GloballyOptimizable = enuAITrain.None


            ' Tests each strategy's Trainable, not its GloballyOptimizable, so this always returns
            ' the same value as the Trainable property.
            For Each oStrat In mcolStrategies.Values

                ' If any one contains unsupported AI, then cut r
                If oStrat.Trainable = enuAITrain.Unsupported Then
                    Return enuAITrain.Unsupported
                ElseIf oStrat.Trainable = enuAITrain.Supported Then
                    GloballyOptimizable = enuAITrain.Supported
                End If
            Next
        End Get
    End Property


    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            ' VB's Or reads both flags, so moVote and moRanking must both exist whenever Dirty is
            ' read.
            Dirty = moVote.Dirty Or moRanking.Dirty
        End Get
    End Property


End Class
