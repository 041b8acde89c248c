' Loads and saves the settings for an equity simulation. Scalar, filter, allocation, sort-order
' and commission settings are read from and written to one section of a CIni. Per-method data
' lives in the Simulation_Methods table of a Jet OLE DB database, keyed by method name: each row
' holds an Enabled flag and an optional Definition. LoadEquityParameters reads the ini section,
' hands the method list and parameter table to LoadSimulationParameters, and then derives trade
' periods from the loaded periodicity. The save path writes the same keys back, then copies edited
' grid values into each enabled method. The Shared routines create the table when writing, and
' return empty results when reading without it.
Imports CallaRo
Imports CallaRo.CEquityParameters
Imports PrilaVikStoreAPI
Imports BraveLor
Imports NorriVo
Imports PelviLix
Imports EvmeRen
Imports dao

Imports C1.Win.C1Chart

Partial Public Class CEquity
    Implements IDisposable
    Implements IDPCache

#Region " Define "
    ''' <summary>
    ''' Table name used by the existing-table checks and the INSERT format string; several queries
    ''' spell the name out literally, so renaming it means editing those SQL strings too.
    ''' </summary>
    Private Const SIMULATION_METHODS_TABLE As String = "Simulation_Methods"
#End Region

#Region " Classwide Member Declarations "
    ''' <summary>
    ''' Method list shared by the instance routines: LoadEquityParameters passes it to
    ''' LoadSimulationParameters, and SaveSimulationParameters walks it to copy grid values back
    ''' into each method.
    ''' </summary>
    Dim mcolMethods As IList(Of CITSMethod)
#End Region

#Region " Equity Parameters "
    ''' <summary>
    ''' Builds a CEquityParameters from the ini section, then fills dtSimulationParameters (ByRef,
    ''' so the callee may replace the caller's table) through LoadSimulationParameters. Each ini key
    ''' name here must match the one used in SaveEquityParameters. Some keys differ from the field
    ''' names: fLeverage is stored as "nLeverage" and nLeverageMode as "LeverageMode".
    ''' </summary>
    Public Function LoadEquityParameters(ByVal oIni As CIni, _
                                         ByVal sSection As String, _
                                         ByRef dtSimulationParameters As DataTable) As CEquityParameters

        ' The connection points at the database file named by oIni.DatabasePath and is opened only
        ' after all ini values are read.
        Dim oADOConnection As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oIni.DatabasePath)
        Dim oEquityParameters As New CEquityParameters
        Dim nSortField As enuPortSimCompareField
        Dim bSortAscending As Boolean
        Dim bDefault As Boolean
        With oEquityParameters
            ' Each setting is read with a typed third argument that matches the field; for
            ' example, a fresh section gets a starting balance of 10000 and leverage 2.
            .dblStartingBalance = oIni.LoadData(sSection, "dblStartingBalance", 10000.0#)
            .fLeverage = oIni.LoadData(sSection, "nLeverage", 2.0#)
            .nLeverageMode = oIni.LoadData(sSection, "LeverageMode", CType(1, enuLeverageMode))
            .bAdvisorFilter = oIni.LoadData(sSection, "bAdvisorFilter", False)
            .fAdvisorFilter = oIni.LoadData(sSection, "fAdvisorFilter", 60.0#)
            .nTestPeriod = oIni.LoadData(sSection, "nTestPeriod", enuSimulationPeriod.All)
            ' Date settings use a rolling window computed at call time; a load today with no
            ' stored dates gives one year back to today's date, with time parts dropped by .Date.
            .dStartDate = oIni.LoadData(sSection, "dStartDate", Now.AddYears(-1).Date)
            .dEndDate = oIni.LoadData(sSection, "dEndDate", Now.Date)
            ' Set to 0 on every load without reading the "nWarmupNumBars" key that
            ' SaveEquityParameters writes.
            .nWarmupNumBars = 0
            .nTradeSource = oIni.LoadData(sSection, "nTradeSource", CType(1, enuSymbolSource))
            .sList = oIni.LoadData(sSection, "sList", "All Analyzed Symbols")
            .sStrategy = oIni.LoadData(sSection, "sStrategy", "All Strategies")
            .sAccount = oIni.LoadData(sSection, "sAccount", "Default")
            .sSymbol = oIni.LoadData(sSection, "sSymbol", "")
            .nPeriodicity = oIni.LoadData(sSection, "nPeriodicity", enuPeriodicity.Daily)
            .nCompression = oIni.LoadData(sSection, "nCompression", CShort(1))
            .bWorstDrawdown = oIni.LoadData(sSection, "bWorstDrawdown", False)
            .fWorstDrawdown = oIni.LoadData(sSection, "fWorstDrawdown", 20.0#)
            .bWorstTrade = oIni.LoadData(sSection, "bWorstTrade", False)
            .fWorstTrade = oIni.LoadData(sSection, "fWorstTrade", 20.0#)
            .bProfitFactor = oIni.LoadData(sSection, "bProfitFactor", False)
            .fProfitFactor = oIni.LoadData(sSection, "fProfitFactor", 1.5#)
            .bReturnDrawdownRatio = oIni.LoadData(sSection, "bReturnDrawdownRatio", False)
            .fReturnDrawdownRatio = oIni.LoadData(sSection, "fReturnDrawdownRatio", 2.0#)
            .nOptimizationGoal = oIni.LoadData(sSection, "nOptimizationGoal", enuOptimizationGoal.NetGainLoss)
            .bSetOptimizedValuesAsDefaults = oIni.LoadData(sSection, "bSetOptimizedValuesAsDefaults", False)
            .nAllocationMode = oIni.LoadData(sSection, "nAllocationMode", enuAllocationMode.TotalEquity)
            .bMinPercent = oIni.LoadData(sSection, "bMinPercent", False)
            .bMaxPercent = oIni.LoadData(sSection, "bMaxPercent", False)
            .fMinPercent = oIni.LoadData(sSection, "fMinPercent", 0)
            .fMaxPercent = oIni.LoadData(sSection, "fMaxPercent", 10.0#)
            .bMinShares = oIni.LoadData(sSection, "bMinShares", False)
            .nMinShares = oIni.LoadData(sSection, "nMinShares", 100)
            .bMaxShares = oIni.LoadData(sSection, "bMaxShares", False)
            .nMaxShares = oIni.LoadData(sSection, "nMaxShares", 1000)
            .bMinAmount = oIni.LoadData(sSection, "bMinAmount", False)
            .dblMinAmount = oIni.LoadData(sSection, "dblMinAmount", 0.0#)
            .bMaxAmount = oIni.LoadData(sSection, "bMaxAmount", False)
            .dblMaxAmount = oIni.LoadData(sSection, "dblMaxAmount", 10000.0#)
            .bTradeinIncrementsOf = oIni.LoadData(sSection, "bTradeinIncrementsOf", False)
            .nTradeinIncrementsOf = oIni.LoadData(sSection, "nTradeinIncrementsOf", 100)
            .bReuseIntradayMoney = oIni.LoadData(sSection, "bReuseIntradayMoney", False)

            ' ReDim with upper bound 4 gives five slots, indices 0 to 4, matching the loop below
            ' and the save loop.
            ReDim .atSortOrder(4)
            ' Each slot first gets a per-index choice from the Select Case, then that choice is
            ' passed to LoadData with the keys "nTradeSortField_n" and "bTradeSortFieldASC_n". For
            ' example, slot 2 starts as AvgGainLossPercent ascending; slot 4 falls to Case Else
            ' and starts as GainLoss, the same as slot 1.
            For nLoop As Integer = 0 To 4
                Select Case nLoop
                    Case 0
                        nSortField = enuPortSimCompareField.MovingAverageDollarGain : bSortAscending = True : bDefault = True
                    Case 1
                        nSortField = enuPortSimCompareField.GainLoss : bSortAscending = True : bDefault = True
                    Case 2
                        nSortField = enuPortSimCompareField.AvgGainLossPercent : bSortAscending = True : bDefault = True
                    Case 3
                        nSortField = enuPortSimCompareField.ProfitPercent : bSortAscending = True : bDefault = True
                    Case Else
                        nSortField = enuPortSimCompareField.GainLoss : bSortAscending = True : bDefault = True
                End Select
                nSortField = oIni.LoadData(sSection, "nTradeSortField_" & nLoop, nSortField)
                bSortAscending = oIni.LoadData(sSection, "bTradeSortFieldASC_" & nLoop, bSortAscending)
                .atSortOrder(nLoop) = New typePortSimCompareField(nSortField, bSortAscending)
            Next

            ' A new CCommissions is created on each load and filled from the same section; its
            ' keys mirror the block in SaveEquityParameters.
            .oCommissions = New CCommissions
            With .oCommissions
                .CommissionStocks = oIni.LoadData(sSection, "dCommissionStocks", 0.01)
                .CommissionTypeStocks = oIni.LoadData(sSection, "nCommissionTypeStocks", enuCalculationMethod.Percentage)
                .CommissionReferenceStocks = oIni.LoadData(sSection, "nCommissionReferenceStocks", enuCommissionReference.Share)
                .MaxCommissionEnabled = oIni.LoadData(sSection, "bMaxCommissionEnabled", False)
                .MaxCommission = oIni.LoadData(sSection, "dMaxCommission", 0.0#)
                .MaxCommissionType = oIni.LoadData(sSection, "nMaxCommissionType", enuCalculationMethod.Percentage)
                .MinCommissionEnabled = oIni.LoadData(sSection, "bMinCommissionEnabled", False)
                .MinCommission = oIni.LoadData(sSection, "dMinCommission", 0.0#)
                .IncrementalCommissionEnabled = oIni.LoadData(sSection, "bIncrementalCommissionEnabled", False)
                .IncrementalCommission = oIni.LoadData(sSection, "dIncrementalCommission", 0.01)
                .IncrementalCommissionType = oIni.LoadData(sSection, "nIncrementalCommissionType", enuCalculationMethod.Percentage)
                .IncrementalCommissionLimit = oIni.LoadData(sSection, "nIncrementalCommissionLimit", 0)
                .CommissionFunds = oIni.LoadData(sSection, "dCommissionFunds", 0.0#)
                .CommissionTypeFunds = oIni.LoadData(sSection, "nCommissionTypeFunds", enuCalculationMethod.Percentage)
                .CommissionOptionsPerContract = oIni.LoadData(sSection, "dCommissionOptionsPerContract", 0.05)
                .CommissionOptionsPerTrade = oIni.LoadData(sSection, "nCommissionOptionsPerTrade", 0)
                .CommissionFutures = oIni.LoadData(sSection, "dCommissionFutures", 2.0#)
                .CommissionTypeFutures = oIni.LoadData(sSection, "nCommissionTypeFutures", enuCalculationMethod.Percentage)
                .CommissionReferenceFutures = oIni.LoadData(sSection, "nCommissionReferenceFutures", enuCommissionReference.Share)
            End With
        End With

        ' The database is opened only for LoadSimulationParameters and is closed and disposed
        ' straight after that call returns.
        oADOConnection.Open()

        Call Me.LoadSimulationParameters(oADOConnection, Me.mcolMethods, dtSimulationParameters)

        oADOConnection.Close()
        oADOConnection.Dispose()

        ' Must run after nPeriodicity and nCompression are loaded, because the default trade
        ' period and the profile analyze settings are looked up from those two values.
        oEquityParameters.oDefaultTP = goTradePeriodMgr.DefaultTP(oEquityParameters.nPeriodicity, oEquityParameters.nCompression)
        goProfile.GetAnalyzeSettings(oEquityParameters.oDefaultTP, oEquityParameters.nPeriodicity, oEquityParameters.nCompression, oEquityParameters.tProfileAnalyzeSettings)
        ' oTestBoundaryTP is assigned only for a floating backtest, using the update periodicity
        ' and compression from the profile settings; otherwise it keeps whatever value the new
        ' CEquityParameters object holds.
        If (oEquityParameters.tProfileAnalyzeSettings.bFloatingBacktest = True) Then
            oEquityParameters.oTestBoundaryTP = goTradePeriodMgr.DefaultTP(oEquityParameters.tProfileAnalyzeSettings.nUpdatePeriodicity, oEquityParameters.tProfileAnalyzeSettings.nUpdateCompression)
        End If
        Return oEquityParameters

    End Function

    ''' <summary>
    ''' Writes every setting back under the same keys that LoadEquityParameters reads, then passes
    ''' the parameter table and bForceParams on to SaveSimulationParameters. The ini writes happen
    ''' before any method is saved.
    ''' </summary>
    Public Sub SaveEquityParameters(ByVal oIni As CIni, _
                                    ByVal sSection As String, _
                                    ByVal oEquityParameters As CEquityParameters, _
                                    ByVal dtSimulationParameters As DataTable, _
                                    ByVal bForceParams As Boolean)

        Dim oADOConnection As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oIni.DatabasePath)
        With oEquityParameters
            oIni.SaveData(sSection, "dblStartingBalance", .dblStartingBalance)
            oIni.SaveData(sSection, "nLeverage", .fLeverage)
            oIni.SaveData(sSection, "LeverageMode", .nLeverageMode)
            oIni.SaveData(sSection, "bAdvisorFilter", .bAdvisorFilter)
            oIni.SaveData(sSection, "fAdvisorFilter", .fAdvisorFilter)
            oIni.SaveData(sSection, "nTestPeriod", .nTestPeriod)
            oIni.SaveData(sSection, "dStartDate", .dStartDate)
            oIni.SaveData(sSection, "dEndDate", .dEndDate)
            oIni.SaveData(sSection, "nWarmupNumBars", .nWarmupNumBars)
            oIni.SaveData(sSection, "nTradeSource", .nTradeSource)
            oIni.SaveData(sSection, "sList", .sList)
            oIni.SaveData(sSection, "sStrategy", .sStrategy)
            oIni.SaveData(sSection, "sAccount", .sAccount)
            oIni.SaveData(sSection, "sSymbol", .sSymbol)

            oIni.SaveData(sSection, "nPeriodicity", .nPeriodicity)
            oIni.SaveData(sSection, "nCompression", .nCompression)

            oIni.SaveData(sSection, "bWorstDrawdown", .bWorstDrawdown)
            oIni.SaveData(sSection, "fWorstDrawdown", .fWorstDrawdown)
            oIni.SaveData(sSection, "bWorstTrade", .bWorstTrade)
            oIni.SaveData(sSection, "fWorstTrade", .fWorstTrade)
            oIni.SaveData(sSection, "bProfitFactor", .bProfitFactor)
            oIni.SaveData(sSection, "fProfitFactor", .fProfitFactor)
            oIni.SaveData(sSection, "bReturnDrawdownRatio", .bReturnDrawdownRatio)
            oIni.SaveData(sSection, "fReturnDrawdownRatio", .fReturnDrawdownRatio)
            oIni.SaveData(sSection, "nOptimizationGoal", .nOptimizationGoal)
            oIni.SaveData(sSection, "bSetOptimizedValuesAsDefaults", .bSetOptimizedValuesAsDefaults)
            oIni.SaveData(sSection, "nAllocationMode", .nAllocationMode)
            oIni.SaveData(sSection, "bMinPercent", .bMinPercent)
            oIni.SaveData(sSection, "bMaxPercent", .bMaxPercent)
            oIni.SaveData(sSection, "fMinPercent", .fMinPercent)
            oIni.SaveData(sSection, "fMaxPercent", .fMaxPercent)
            oIni.SaveData(sSection, "bMinShares", .bMinShares)
            oIni.SaveData(sSection, "nMinShares", .nMinShares)
            oIni.SaveData(sSection, "bMaxShares", .bMaxShares)
            oIni.SaveData(sSection, "nMaxShares", .nMaxShares)
            oIni.SaveData(sSection, "bMinAmount", .bMinAmount)
            oIni.SaveData(sSection, "dblMinAmount", .dblMinAmount)
            oIni.SaveData(sSection, "bMaxAmount", .bMaxAmount)
            oIni.SaveData(sSection, "dblMaxAmount", .dblMaxAmount)
            oIni.SaveData(sSection, "bTradeinIncrementsOf", .bTradeinIncrementsOf)
            oIni.SaveData(sSection, "nTradeinIncrementsOf", .nTradeinIncrementsOf)
            oIni.SaveData(sSection, "bReuseIntradayMoney", .bReuseIntradayMoney)

            ' Reads atSortOrder(0) to atSortOrder(4), so the array must hold at least five
            ' entries; LoadEquityParameters sizes it that way.
            For nIndex As Integer = 0 To 4
                Call oIni.SaveData(sSection, "nTradeSortField_" & nIndex, .atSortOrder(nIndex).nField)
                Call oIni.SaveData(sSection, "bTradeSortFieldASC_" & nIndex, .atSortOrder(nIndex).bAscending)
            Next

            With .oCommissions
                Call oIni.SaveData(sSection, "dCommissionStocks", .CommissionStocks)
                Call oIni.SaveData(sSection, "nCommissionTypeStocks", .CommissionTypeStocks)
                Call oIni.SaveData(sSection, "nCommissionReferenceStocks", .CommissionReferenceStocks)
                Call oIni.SaveData(sSection, "bMaxCommissionEnabled", .MaxCommissionEnabled)
                Call oIni.SaveData(sSection, "dMaxCommission", .MaxCommission)
                Call oIni.SaveData(sSection, "nMaxCommissionType", .MaxCommissionType)
                Call oIni.SaveData(sSection, "bMinCommissionEnabled", .MinCommissionEnabled)
                Call oIni.SaveData(sSection, "dMinCommission", .MinCommission)
                Call oIni.SaveData(sSection, "bIncrementalCommissionEnabled", .IncrementalCommissionEnabled)
                Call oIni.SaveData(sSection, "dIncrementalCommission", .IncrementalCommission)
                Call oIni.SaveData(sSection, "nIncrementalCommissionType", .IncrementalCommissionType)
                Call oIni.SaveData(sSection, "nIncrementalCommissionLimit", .IncrementalCommissionLimit)
                Call oIni.SaveData(sSection, "dCommissionFunds", .CommissionFunds)
                Call oIni.SaveData(sSection, "nCommissionTypeFunds", .CommissionTypeFunds)
                Call oIni.SaveData(sSection, "dCommissionOptionsPerContract", .CommissionOptionsPerContract)
                Call oIni.SaveData(sSection, "nCommissionOptionsPerTrade", .CommissionOptionsPerTrade)
                Call oIni.SaveData(sSection, "dCommissionFutures", .CommissionFutures)
                Call oIni.SaveData(sSection, "nCommissionTypeFutures", .CommissionTypeFutures)
                Call oIni.SaveData(sSection, "nCommissionReferenceFutures", .CommissionReferenceFutures)
            End With
        End With

        ' Runs after the ini writes; the method saves depend only on dtSimulationParameters and
        ' mcolMethods, not on oIni.
        Call SaveSimulationParameters(dtSimulationParameters, bForceParams)

    End Sub

    ''' <summary>
    ''' Copies edited grid values back into each enabled method in mcolMethods and calls Save only
    ''' on methods whose values differ or when bForce is set. Disabled methods are skipped even when
    ''' bForce is True.
    ''' </summary>
    Public Sub SaveSimulationParameters(ByVal dtSimulationParameters As DataTable, _
                                        ByVal bForce As Boolean)

        Dim dvView As DataView
        Dim bHasChanged As Boolean
        Dim bSave As Boolean

        'Make sure we have a datatable
        If (dtSimulationParameters Is Nothing = True) Then Exit Sub

        ' A Nothing table ends the routine before any method is touched.
        For Each oBaseMethod As CITSMethod In Me.mcolMethods
            'Save only Selected methods
            If (oBaseMethod.Enabled = False) Then Continue For

            bHasChanged = False

            'Gather expression data
            dvView = New DataView(dtSimulationParameters, "Name='" & modDBUtils.SQLFixup(oBaseMethod.Name) & "'", "[Parameter] ASC", DataViewRowState.CurrentRows)

            ' An empty view runs no iterations, leaves bHasChanged False, and saves only under
            ' bForce. A null cell in any compared column makes CBool or CSng throw an
            ' InvalidCastException.
            For nIndex As Integer = 0 To dvView.Count - 1
                ' Each of the six fields is compared before it is set, so only real differences
                ' mark the method as changed. Min, Max, Increment, Default and Optimized Value are
                ' compared as Single. For example, a grid Min of 5 against a stored 5.0 is not a
                ' change.
                If (oBaseMethod.ParameterOptimized(nIndex) <> CBool(dvView(nIndex).Item("Optimize"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterOptimized(nIndex, CBool(dvView(nIndex).Item("Optimize")))
                End If
                If (oBaseMethod.ParameterMinValue(nIndex) <> CSng(dvView(nIndex).Item("Min"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterMinValue(nIndex, CSng(dvView(nIndex).Item("Min")))
                End If
                If (oBaseMethod.ParameterMaxValue(nIndex) <> CSng(dvView(nIndex).Item("Max"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterMaxValue(nIndex, CSng(dvView(nIndex).Item("Max")))
                End If
                If (oBaseMethod.ParameterIncrementValue(nIndex) <> CSng(dvView(nIndex).Item("Increment"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterIncrementValue(nIndex, CSng(dvView(nIndex).Item("Increment")))
                End If
                If (oBaseMethod.ParameterFixedValue(nIndex) <> CSng(dvView(nIndex).Item("Default"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterFixedValue(nIndex, CSng(dvView(nIndex).Item("Default")))
                End If
                If (oBaseMethod.ParameterOptimizedValue(nIndex) <> CSng(dvView(nIndex).Item("Optimized Value"))) Then
                    bHasChanged = True
                    oBaseMethod.SetParameterOptimizedValue(nIndex, CSng(dvView(nIndex).Item("Optimized Value")))
                End If
            Next

            'Force the update
            bSave = bHasChanged Or bForce

            If (bSave = True) Then
                'Save the Method
                oBaseMethod.Save()
            End If
        Next

    End Sub
#End Region

#Region " Methods Enabled Flags "
    ''' <summary>
    ''' Resets every method to disabled, then turns on only those with a matching Simulation_Methods
    ''' row whose Enabled is true. A missing table, or a method with no row, leaves that method
    ''' disabled.
    ''' </summary>
    Public Shared Sub LoadMethodsEnabledFlags(ByVal oIni As CIni, _
                                              ByVal colMethods As IList(Of CITSMethod))

        Dim dtMethods As DataTable
        Dim dvMethods As DataView
        Dim sSQL As String
        Dim bMethodSelected As Boolean = False

        'Disable all methods
        For Each oMethod As CITSMethod In colMethods
            ' Runs before the database is opened, so a missing table still leaves all methods
            ' disabled rather than keeping old flags.
            oMethod.Enabled = False
        Next

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = True) Then
                sSQL = "Select * From [Simulation_Methods] ORDER BY [Name] ASC"
                dtMethods = oADO.GetDataTable(sSQL, SIMULATION_METHODS_TABLE)

                ' One view is reused for all methods by changing RowFilter, so the table is
                ' queried once. For duplicate names, the first row in name order decides.
                dvMethods = New DataView(dtMethods, "", "[Name] ASC", DataViewRowState.CurrentRows)

                For Each oMethod As CITSMethod In colMethods
                    dvMethods.RowFilter = "[Name] = '" & modDBUtils.SQLFixup(oMethod.Name) & "'"
                    If (dvMethods.Count = 0) Then
                        'Disable the Method.
                        oMethod.Enabled = False
                    Else
                        ' CBool is applied to the stored field; a null Enabled value would throw
                        ' here.
                        oMethod.Enabled = CBool(dvMethods(0).Item("Enabled"))
                        bMethodSelected = bMethodSelected Or oMethod.Enabled
                    End If
                Next
                dvMethods.Dispose()
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Upserts one row per method with its current Enabled flag, and creates the table first when
    ''' it is absent. Rows for names not in colMethods are left untouched.
    ''' </summary>
    Public Shared Sub SaveMethodsEnabledFlags(ByVal oIni As CIni, _
                                              ByVal colMethods As IList(Of CITSMethod))
        Dim vResults As Object

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = False) Then
                Call CreateSimulationMethodsTable(oADO)
            End If
            For Each oMethod As CITSMethod In colMethods
                ' A missing row comes back as Nothing or DBNull, and either one leads to the
                ' INSERT branch. Any other result means a row exists and only its Enabled value is
                ' updated.
                vResults = oADO.ExecuteScalar("SELECT [Name] FROM [Simulation_Methods] WHERE [Name]='" & modDBUtils.SQLFixup(oMethod.Name) & "'")

                If (vResults Is Nothing = True) OrElse (Convert.IsDBNull(vResults) = True) Then
                    ' New rows are inserted with Enabled written as 1 or 0 and no Definition
                    ' value.
                    Call oADO.ExecuteNonQuery(String.Format("INSERT INTO [{0}] ([Name],[Enabled]) VALUES('{1}',{2})", SIMULATION_METHODS_TABLE, modDBUtils.SQLFixup(oMethod.Name), If(oMethod.Enabled, 1, 0)))
                Else
                    ' Here the Boolean is concatenated directly, so it enters the SQL as its
                    ' string form (True or False) rather than 1 or 0.
                    Call oADO.ExecuteNonQuery("Update [Simulation_Methods] Set [Enabled] = " & oMethod.Enabled & " Where [Name] = '" & modDBUtils.SQLFixup(oMethod.Name) & "'")
                End If
            Next
        End Using

    End Sub
#End Region

#Region " Profile Methods "
    ''' <summary>
    ''' Lists method names that have a stored definition, in name order, from the database at
    ''' oIni.DatabasePath. A missing table yields an empty list instead of an error.
    ''' </summary>
    Public Shared Function GetProfileMethodsNames(ByVal oIni As CIni) As List(Of String)

        Dim oRow As DataRow
        Dim colNames As New List(Of String)
        Dim sSQL As String
        Dim dt As DataTable

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = False) Then
                Return colNames
            End If

            ' Rows without a Definition (for example, those created only by
            ' SaveMethodsEnabledFlags) are left out.
            sSQL = "Select [Name] From [Simulation_Methods] WHERE [Definition] IS NOT NULL ORDER BY [Name] ASC"
            dt = oADO.GetDataTable(sSQL, SIMULATION_METHODS_TABLE)
            For Each oRow In dt.Rows
                colNames.Add(CStr(oRow("Name")))
            Next
        End Using

        Return colNames

    End Function

    ''' <summary>
    ''' Stores sDefintion for sMethod in the database at goProfileIni.DatabasePath by deleting any
    ''' existing row and writing a fresh one. The existing Enabled value is carried over; a method
    ''' with no row is saved disabled.
    ''' </summary>
    Public Shared Sub SaveMethodDefinitionToProfile(ByVal sMethod As String, _
                                                    ByVal sDefintion As String)

        Dim oRow As DataRow
        Dim sSQL As String
        Dim bValue As Boolean = False

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & goProfileIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = False) Then
                Call CreateSimulationMethodsTable(oADO)
            End If

            sSQL = "SELECT * FROM [Simulation_Methods] WHERE [Name]='" & modDBUtils.SQLFixup(sMethod) & "'"
            Using dt As DataTable = oADO.GetDataTable(sSQL, SIMULATION_METHODS_TABLE)
                If (dt.Rows.Count <> 0) Then
                    ' The Enabled flag is read before the DELETE so the replacement row keeps it.
                    bValue = CBool(dt.Rows(0)("Enabled"))
                    ' Clearing the rows reuses dt's schema for the new row. The database row
                    ' itself is removed by the explicit DELETE that follows, not by this change to
                    ' the DataTable.
                    dt.Rows.Clear()
                    Call oADO.ExecuteNonQuery("DELETE FROM [Simulation_Methods] WHERE [Name]='" & modDBUtils.SQLFixup(sMethod) & "'")
                End If

                oRow = dt.NewRow()
                oRow("Name") = sMethod
                oRow("Enabled") = bValue
                oRow("Definition") = sDefintion
                dt.Rows.Add(oRow)
                ' AcceptChanges leaves the new row in the Unchanged state. The write goes through
                ' the table returned by CADOConnection.CopyAdd, together with the same SELECT
                ' text.
                dt.AcceptChanges()

                oADO.Update(CADOConnection.CopyAdd(dt), sSQL)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Reads a stored definition from the database at goProfileIni.DatabasePath. A missing table, a
    ''' missing row and a null Definition all return String.Empty, so callers cannot tell these
    ''' cases apart.
    ''' </summary>
    Public Shared Function LoadMethodDefinitionFromProfile(ByVal sMethod As String) As String

        Dim vResults As Object

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & goProfileIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = False) Then
                Return String.Empty
            End If
            vResults = oADO.ExecuteScalar("SELECT [Definition] FROM [Simulation_Methods] WHERE [Name]='" & modDBUtils.SQLFixup(sMethod) & "'")
            If (vResults Is Nothing = True) OrElse (Convert.IsDBNull(vResults) = True) Then
                Return String.Empty
            Else
                Return CStr(vResults)
            End If
        End Using

    End Function

    ''' <summary>
    ''' Removes the whole row for sMethod, including its Enabled flag, not just the Definition. A
    ''' missing table makes this a no-op, and a name with no row deletes nothing.
    ''' </summary>
    Public Shared Sub DeleteMethodDefinitionFromProfile(ByVal sMethod As String)

        Using oADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & goProfileIni.DatabasePath)
            oADO.Open()
            If (oADO.TableExists(SIMULATION_METHODS_TABLE) = False) Then
                Exit Sub
            End If
            Call oADO.ExecuteNonQuery("DELETE FROM [Simulation_Methods] WHERE [Name]='" & modDBUtils.SQLFixup(sMethod) & "'")
        End Using

    End Sub
#End Region

End Class
