' Keeps simulation methods and their tunable parameters in step with database tables, and builds
' report data from the simulation results. LoadSimulationParameters restores each method's Enabled
' flag from the methods table and builds the parameter grid table. LoadMethodSimulationParameters
' then reconciles one method's stored parameter rows with the method's own list, through
' LoadMethodParametersInternal. The table-creation routines use Access-style SQL (TEXT, BIT,
' MEMO), and the results tables go through DAO. The stats report path runs CreateStatTable, then
' FillStatsTable, which calls FormList and AddToRow. All of these walk mcolMethods in the same
' order, so column and list positions stay aligned with the enabled methods.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix
Imports PelviLix.modDBUtils
Imports CallaRo.CEquityRunDetails
Imports CallaRo.CTransactionDetails
Imports CallaRo.CMultiEntryDetails

Imports CallaRo.CEntryDetails
Imports CallaRo.CFileInfo
Imports CallaRo.CScoreDetails

Imports CallaRo.CFundBucketDetails
Imports System.Data.OleDb

Imports PelviLix.CADOConnection

Imports System.Collections.Generic

Imports VelsaNor

Partial Public Class CEquity

#Region " Public Constants "
    ''' <summary>
    ''' Table read and rewritten by LoadMethodSimulationParameters; the SELECT there spells the
    ''' table name out instead of using this constant.
    ''' </summary>
    Private Const SIMULATION_PARAMETERS_TABLE As String = "Simulation_Parameters"
    ''' <summary>
    ''' Default auto-results table name; DeleteSimulationAutoResults picks it when bRightEdge is
    ''' False.
    ''' </summary>
    Private Const SIMULATION_AUTO_RESULTS_TABLE As String = "Simulation_AutomaticResults_V3"
#End Region

#Region " Private Members "

    ' Portfolio simulation member variables
    ' Database objects
    ' DAO db for results

    ' SIMULATION!
    Private maoEquityResults() As CallaRo.CEquityRunDetails 'Of All Methods


#End Region

#Region " RemoveEntry Method "
    ''' <summary>
    ''' Removes one entry from every index that holds it: the by-symbol list, the per-date bucket
    ''' and, when supplied, the global list. The date must already have a bucket, because the date
    ''' indexer throws KeyNotFoundException for an absent key.
    ''' </summary>
    Private Sub RemoveEntry(ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                            ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                            ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                            ByVal sKey As String, _
                            ByVal sGlobalKey As String, _
                            ByVal dEntryDate As Date)

        Dim colEntriesBySpecificDate As SortedList(Of String, CEntryDetails)

        ' SortedList.Remove on a missing key does nothing, so a symbol already gone is not an
        ' error here.
        colEntriesBySymbol.Remove(sKey)

        colEntriesBySpecificDate = colEntriesByDate(dEntryDate)
        colEntriesBySpecificDate.Remove(sKey)
        ' A date bucket left empty is dropped, so colEntriesByDate never keeps dates with no
        ' entries.
        If colEntriesBySpecificDate.Count = 0 Then
            colEntriesByDate.Remove(dEntryDate)
        End If

        ' colGlobalEntries is optional; it is keyed by sGlobalKey, not sKey, so the caller must
        ' pass the matching global key.
        If colGlobalEntries IsNot Nothing Then
            colGlobalEntries.Remove(sGlobalKey)
        End If

    End Sub
#End Region

#Region " LoadSimulationParameters "
    ''' <summary>
    ''' Syncs the Enabled flags of colMethods with the methods table, creating that table first if
    ''' needed, and then returns through dtParameters one grid row per parameter of each enabled
    ''' method. The order of calls matters: flags are read before the grid is built, so disabled
    ''' methods never appear in it.
    ''' </summary>
    Public Shared Sub LoadSimulationParameters(ByVal oConn As CADOConnection, ByVal colMethods As IList(Of CITSMethod), ByRef dtParameters As DataTable)
        Dim dtMethods As DataTable
        Dim bTableCreated As Boolean
        Dim bMethodsChanged As Boolean
        Dim sSql As String
        Dim dvMethods As DataView
        Dim oMethod As CITSMethod

        Dim sbMethods As New StringBuilder


        ' Load all the ITSMethods and their intrinsic parameters
        If Not oConn.TableExists(SIMULATION_METHODS_TABLE) Then
            CreateSimulationMethodsTable(oConn)
            ' Remembers the new table, so the rows are written back below even when no method is
            ' found to be missing.
            bTableCreated = True
        End If

        sSql = "Select * From [" & SIMULATION_METHODS_TABLE & "] ORDER BY [Name] ASC"
        dtMethods = oConn.GetDataTable(sSql, SIMULATION_METHODS_TABLE)
        ' The view starts with no filter; the loop below narrows it to one method name at a time.
        dvMethods = New DataView(dtMethods, "", "[Name] ASC", DataViewRowState.CurrentRows)

        For Each oMethod In colMethods
            ' SQLFixup escapes the name before it goes into the filter string, so a name holding a
            ' quote does not break the RowFilter expression.
            dvMethods.RowFilter = "[Name] = '" & SQLFixup(oMethod.Name) & "'"
            If dvMethods.Count = 0 Then
                ' This is a new method and it is compatible with the current results. Add it.
                bMethodsChanged = True
            Else
                ' A stored row wins over the method's current Enabled state; methods with no
                ' stored row keep whatever state they already had.
                oMethod.SetEnabled(dvMethods.Item(0)("Enabled"))
            End If
        Next oMethod

        dvMethods.Dispose()

        ' When the table was just created or a method had no row, the stored rows are deleted and
        ' rewritten from dtMethods through CopyAdd.
        If bTableCreated Or bMethodsChanged Then
            oConn.ExecuteNonQuery("Delete From [" & SIMULATION_METHODS_TABLE & "]")
            oConn.Update(CopyAdd(dtMethods), sSql)
        End If

        ' Create a table of all parameters for all the methods to be used in the display grid
        dtParameters = New DataTable

        dtParameters.Columns.Add("Name", GetType(String))
        dtParameters.Columns.Add("Parameter", GetType(Integer))
        dtParameters.Columns.Add("ParameterName", GetType(String))
        dtParameters.Columns.Add("Optimize", GetType(Boolean))
        dtParameters.Columns.Add("Min", GetType(Single))
        dtParameters.Columns.Add("Max", GetType(Single))
        dtParameters.Columns.Add("Increment", GetType(Single))
        dtParameters.Columns.Add("Default", GetType(Single))
        dtParameters.Columns.Add("Optimized Value", GetType(Single))

        ' The key is Name plus Parameter index, so two enabled methods with the same name make
        ' Rows.Add throw ConstraintException.
        dtParameters.PrimaryKey = New DataColumn() {dtParameters.Columns("Name"), dtParameters.Columns("Parameter")}

        For Each oMethod In colMethods
            ' Add enabled parameters to parameter grid
            If Not oMethod.Enabled Then
                Continue For
            End If

            For nParameter As Integer = 0 To oMethod.NumParameters - 1
                ' The Min column gets Parameter(n); LoadMethodParametersInternal writes the stored
                ' Min back with SetParameter, so for these two routines Parameter(n) is the
                ' minimum of the range.
                dtParameters.Rows.Add(New Object() {oMethod.Name, _
                                                    nParameter, _
                                                    oMethod.parameterName(nParameter), _
                                                    oMethod.ParameterOptimized(nParameter), _
                                                    oMethod.Parameter(nParameter), _
                                                    oMethod.ParameterMaxValue(nParameter), _
                                                    oMethod.ParameterIncrementValue(nParameter), _
                                                    oMethod.ParameterFixedValue(nParameter), _
                                                    oMethod.ParameterOptimizedValue(nParameter)})

            Next
            sbMethods.Append("'" & SQLFixup(oMethod.Name) & "',")
        Next
    End Sub
#End Region

#Region " UpdateSimulationOptimizationParamaters "
    ''' <summary>
    ''' Copies the optimized value, Optimize flag and default of each enabled method's parameters
    ''' into matching grid rows. An empty sMethod means every enabled method; otherwise only the
    ''' method whose name matches, ignoring case. Min, Max and Increment are left as they are.
    ''' </summary>
    Public Shared Sub UpdateSimulationOptimizationParamaters(ByVal colMethods As IList(Of CITSMethod), ByVal sMethod As String, ByVal dtParameters As DataTable)
        Dim oMethod As CITSMethod
        Dim dt As DataTable
        Dim dr As DataRow

        Dim nParameter As Integer

        For Each oMethod In colMethods
            If Not oMethod.Enabled Then
                Continue For
            End If

            If sMethod <> String.Empty AndAlso String.Compare(oMethod.Name, sMethod, True) <> 0 Then
                Continue For
            End If

            For nParameter = 0 To oMethod.NumParameters - 1
                ' Rows are matched by method name and parameter name, ignoring case, not by the
                ' Parameter index column. Only the first matching row is updated, because of the
                ' Exit For below.
                For Each dr In dtParameters.Rows
                    If String.Compare(CStr(dr("Name")), oMethod.Name, True) <> 0 Then
                        Continue For
                    End If

                    If String.Compare(CStr(dr("ParameterName")), oMethod.parameterName(nParameter), True) <> 0 Then
                        Continue For
                    End If

                    dr.BeginEdit()
                    dr("Optimized Value") = oMethod.ParameterOptimizedValue(nParameter)
                    dr("Optimize") = oMethod.ParameterOptimized(nParameter)
                    dr("Default") = oMethod.ParameterFixedValue(nParameter)
                    dr.EndEdit()
                    Exit For
                Next

            Next
        Next oMethod

        ' AcceptChanges marks the edited rows as unchanged, so the table carries no pending
        ' changes after the refresh.
        dtParameters.AcceptChanges()
    End Sub
#End Region

#Region " LoadMethodSimulationParameters "
    ''' <summary>
    ''' Returns False, with bParamChanges False, when the parameters table does not exist yet;
    ''' otherwise returns True after reconciling the stored rows with the method. bParamChanges
    ''' comes back True only when a stored value differed from the method's value.
    ''' </summary>
    Public Shared Function LoadMethodSimulationParameters(ByVal oConn As CADOConnection, ByVal oMethod As CITSMethod, ByRef bParamChanges As Boolean) As Boolean
        Dim bNewParameters As Boolean

        Dim sSql As String

        bParamChanges = False
        If Not oConn.TableExists(SIMULATION_PARAMETERS_TABLE) Then
            Return False 'New parameters
        End If

        ' Load the simulation's parameters
        sSql = String.Format("SELECT [Name],[Parameter],[ParameterName],[Optimize],[MinValue] As [Min],[MaxValue] As [Max],[Increment],[DefaultValue] AS [Default] FROM [Simulation_Parameters] WHERE [Name]='{0}'", SQLFixup(oMethod.Name))
        Using dtParameters As DataTable = oConn.GetDataTable(sSql, SIMULATION_PARAMETERS_TABLE)
            Using dvParameters As New DataView(dtParameters, "", "[Parameter] ASC", DataViewRowState.CurrentRows)

                bNewParameters = LoadMethodParametersInternal(oMethod, dtParameters, dvParameters, bParamChanges)

                ' Only a changed parameter set is written back: this method's rows are deleted
                ' first and then replaced from the rebuilt table, so other methods' rows are
                ' untouched.
                If bNewParameters Then
                    oConn.ExecuteNonQuery("Delete From [" & SIMULATION_PARAMETERS_TABLE & "] WHERE [Name]='" & SQLFixup(oMethod.Name) & "'")
                    oConn.Update(CopyAdd(dtParameters), sSql)
                End If
                ' Runs whether or not anything was rewritten, so child objects always get the
                ' parameter values as they stand after the reconciliation.
                oMethod.SetChildsParameters()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the stored rows no longer match the method: a value differs, the method
    ''' has a parameter with no stored row, or a stored row names a parameter the method lacks. In
    ''' that case it rebuilds dtParameters from the method. Example: stored rows A and B, method
    ''' parameters A, B and C; C has no row, so the result is True and three rows are rewritten.
    ''' </summary>
    Private Shared Function LoadMethodParametersInternal(ByVal oSimulation As CITSMethod, ByVal dtParameters As DataTable, ByVal dvParameters As DataView, ByRef bValuesChanged As Boolean) As Boolean
        Dim nNewParameters As Integer
        Dim nOldParameters As Integer
        Dim drvNew As DataRowView
        Dim nParameter As Integer
        Dim bNewParameters As Boolean
        Dim bNewValue As Boolean
        Dim bAnyOptimize As Boolean
        Dim oParamInfo As CParameterInfo
        Dim bNewParamFound As Boolean
        Dim dNewParameters As New Dictionary(Of String, CParameterInfo)

        bValuesChanged = False

        dNewParameters.Clear()
        For nParameter = 0 To dvParameters.Count - 1
            ' The dictionary uses the default comparer, so lookups by parameter name are
            ' case-sensitive. Two stored rows with the same ParameterName make Add throw
            ' ArgumentException.
            dNewParameters.Add(dvParameters.Item(nParameter)("ParameterName"), New CParameterInfo(dvParameters.Item(nParameter)("ParameterName"), CBool(dvParameters.Item(nParameter)("Optimize")), CSng(dvParameters.Item(nParameter)("Min")), CSng(dvParameters.Item(nParameter)("Max")), CSng(dvParameters.Item(nParameter)("Increment")), CSng(dvParameters.Item(nParameter)("Default"))))
        Next

        ' Check number of parameters
        nNewParameters = -1
        nOldParameters = -1

        ' Are there new Values
        bNewParameters = False
        ' The first pass stops at the first differing or missing parameter. bValuesChanged is True
        ' only when the stop was caused by a value difference, not by a missing name.
        For nParameter = 0 To oSimulation.NumParameters - 1
            If dNewParameters.TryGetValue(oSimulation.parameterName(nParameter), oParamInfo) Then
                ' Stored Min is compared against Parameter(n), the same pairing that SetParameter
                ' uses during the rebuild below.
                bNewValue = oParamInfo.Optimize <> oSimulation.ParameterOptimized(nParameter) OrElse _
                oParamInfo.Min <> oSimulation.Parameter(nParameter) OrElse _
                oParamInfo.Max <> oSimulation.ParameterMaxValue(nParameter) OrElse _
                oParamInfo.Inc <> oSimulation.ParameterIncrementValue(nParameter) OrElse _
                oParamInfo.Fixed <> oSimulation.ParameterFixedValue(nParameter)

                bValuesChanged = bNewValue

                bNewParameters = bValuesChanged
            Else
                bNewParameters = True
            End If

            If bNewParameters Then
                Exit For
            End If
        Next

        ' The second pass catches stored rows that no longer exist on the method. Example: stored
        ' rows A and B, method has only A, so the first pass finds nothing but here B is not found
        ' and the result is True. This comparison ignores case, unlike the dictionary lookup
        ' above.
        If Not bNewParameters Then
            For Each oParamInfo In dNewParameters.Values
                bNewParamFound = False
                For nParameter = 0 To oSimulation.NumParameters - 1
                    If String.Compare(oParamInfo.Name, oSimulation.parameterName(nParameter), True) = 0 Then
                        bNewParamFound = True
                        Exit For
                    End If
                Next

                If Not bNewParamFound Then
                    'Raise flag
                    bNewParameters = True
                    Exit For
                End If

            Next
        End If

        If Not bNewParameters Then
            ' Data is current
            Return False
        End If

        bAnyOptimize = False
        ' Clear dtParameters data table
        While dvParameters.Count > 0
            dvParameters.Delete(0)
        End While

        ' Add Parameter rows based on simulation
        For nParameter = 0 To oSimulation.NumParameters - 1
            drvNew = dvParameters.AddNew
            drvNew.BeginEdit()
            drvNew.Item("Name") = oSimulation.Name
            drvNew.Item("Parameter") = nParameter
            drvNew.Item("ParameterName") = oSimulation.parameterName(nParameter)

            ' When a stored row exists, its values replace the method's values, so a difference
            ' found above is settled in favour of the database. A parameter with no stored row
            ' keeps the method's current values.
            If dNewParameters.TryGetValue(oSimulation.parameterName(nParameter), oParamInfo) Then
                oSimulation.SetParameterOptimized(nParameter, oParamInfo.Optimize)
                oSimulation.SetParameter(nParameter, oParamInfo.Min)
                oSimulation.SetParameterMaxValue(nParameter, oParamInfo.Max)
                oSimulation.SetParameterIncrementValue(nParameter, oParamInfo.Inc)
                oSimulation.SetParameterFixedValue(nParameter, oParamInfo.Fixed)
            End If

            drvNew.Item("Optimize") = oSimulation.ParameterOptimized(nParameter)
            drvNew.Item("Min") = oSimulation.Parameter(nParameter)
            drvNew.Item("Max") = oSimulation.ParameterMaxValue(nParameter)
            drvNew.Item("Increment") = oSimulation.ParameterIncrementValue(nParameter)
            drvNew.Item("Default") = oSimulation.ParameterFixedValue(nParameter)

            bAnyOptimize = bAnyOptimize Or oSimulation.ParameterOptimized(nParameter)

            drvNew.EndEdit()
        Next
        ' AcceptChanges commits both the deletions and the added rows before the caller writes
        ' them out with CopyAdd.
        dtParameters.AcceptChanges()

        Return True

    End Function
#End Region

#Region " CreateSimulationMethodsTable "
    ''' <summary>
    ''' Creates the methods table that LoadSimulationParameters reads, keyed by Name; each row holds
    ''' the Enabled flag and a MEMO definition.
    ''' </summary>
    Private Shared Sub CreateSimulationMethodsTable(ByVal oConn As CADOConnection)
        Dim sSql As String

        sSql = "CREATE TABLE [Simulation_Methods] " & _
            "([Name]             TEXT(255) NOT NULL, " & _
            "[Enabled]           BIT NOT NULL, " & _
            "[Definition]        MEMO, " & _
            "Primary Key ([Name]))"

        oConn.ExecuteNonQuery(sSql)

    End Sub
#End Region

#Region " CreateSimulationResultsTable "
    ''' <summary>
    ''' Creates the per-method results table on the DAO results database, with two IMAGE columns,
    ''' then refreshes TableDefs so the DAO collection lists the new table.
    ''' </summary>
    Private Sub CreateSimulationResultsTable()
        Dim sSql As String
        sSql = "CREATE TABLE [Simulation_Results] " & _
            "([Name]         TEXT(255) NOT NULL, " & _
            " [EquityResult] IMAGE, " & _
            " [Stats] IMAGE, " & _
            "Primary Key ([Name]))"

        moDBResults.Execute(sSql)

        sSql = "Create Index [Simulation_Results_SEEK] " & _
            "ON [Simulation_Results] ([Name]);"

        moDBResults.Execute(sSql)

        moDBResults.TableDefs.Refresh()
    End Sub
#End Region

#Region " CreateSimulationAutoResultsTable "
    ''' <summary>
    ''' Creates an auto-results table under the given name. The eight-column primary key allows
    ''' exactly one StatValue per method, pair setting, market state, strategy, symbol, date range
    ''' and StatId.
    ''' </summary>
    Private Sub CreateSimulationAutoResultsTable(ByVal sTableName As String)
        Dim sSql As String

        'PairSetting == Good Bad Neutral (-1,0,1, usually 0)
        'Possible Values 'Specific'All' etc
        'Symbol = '' Blank when Strategy != Specific
        'StatId = 0 When we save Trades 
        'StartDate = with trades was dEntryDateUTC
        'EndDate = 0 When we save Trades 
        sSql = "CREATE TABLE [" & sTableName & "] " &
            "([Method] TEXT(128) NOT NULL, " &
            " [PairSetting] INT NOT NULL, " &
            " [MarketState] TEXT(128) NOT NULL, " &
            " [Strategy] TEXT(128) NOT NULL, " &
            " [Symbol] TEXT(32) NOT NULL, " &
            " [StartDate] DATE NOT NULL, " &
            " [EndDate] DATE NOT NULL, " &
            " [StatId] INT NOT NULL, " &
            " [StatValue] SINGLE NOT NULL, " &
            "Primary Key ([Method],[PairSetting],[MarketState],[Strategy],[Symbol],[StartDate],[EndDate],[StatId]))"

        moDBResults.Execute(sSql)

        ' The refresh makes the new table visible in the DAO TableDefs collection.
        moDBResults.TableDefs.Refresh()
    End Sub
#End Region

#Region " DeleteSimulationAutoResults "
    ''' <summary>
    ''' Deletes automatic results for one method, or for all methods when sMethod is empty, from
    ''' both DAO results databases. It returns silently when the security check fails, or when the
    ''' user is asked and does not answer Yes.
    ''' </summary>
    Public Shared Sub DeleteSimulationAutoResults(ByVal sMethod As String, ByVal bRightEdge As Boolean, ByVal bAskUser As Boolean)
        Dim sSQL As String
        Dim sSimulationAutoResultsTable As String = If(bRightEdge, SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE, SIMULATION_AUTO_RESULTS_TABLE)
        Dim nRetVal As DialogResult

        If Not goSecurity.AuthorizedATM3() Then Return

        If bAskUser Then
            nRetVal = MessageBox.Show(TL("Are you sure you want to delete the Automatic ATM3 Results for %1?", If(sMethod = String.Empty, "all methods", sMethod)), TL("Delete Autoomatic Results"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If nRetVal <> DialogResult.Yes Then
                Return
            End If
        End If

        If (sMethod <> String.Empty) Then
            sSQL = String.Format("DELETE FROM {0} WHERE Method = '{1}'", sSimulationAutoResultsTable, SQLFixup(sMethod))
        Else
            ' DELETE * is the Access/Jet form for clearing every row of the table.
            sSQL = String.Format("DELETE * FROM {0}", sSimulationAutoResultsTable)
        End If

        ' Each database is touched only when it is open and already has the table, so a missing
        ' table is skipped instead of raising an error.
        If Not goDBResults Is Nothing Then
            If DAOTableExists(goDBResults, sSimulationAutoResultsTable) Then
                ' dbFailOnError makes DAO raise an error and roll back the statement's changes if
                ' any part of the delete fails.
                goDBResults.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            End If
        End If

        If Not goDBResultsDSS Is Nothing Then
            If DAOTableExists(goDBResultsDSS, sSimulationAutoResultsTable) Then
                goDBResultsDSS.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            End If
        End If

    End Sub
#End Region

#Region " LoadTradeDetails "
    ''' <summary>
    ''' Builds the combined trade data set from maoEquityResults on first use and hands it back
    ''' through the ByRef argument, so the caller can pass it in again on later calls and skip
    ''' CombineTrades. nMethod indexes mcolMethods directly, so it counts disabled methods too.
    ''' bTesting suppresses every message box.
    ''' </summary>
    Public Sub ViewTradeReport(ByVal nMethod As Integer, ByVal oParameters As CallaRo.CEquityParameters, ByVal bTesting As Boolean, ByRef dsEquityData As DataSet)
        Dim oMethod As CITSMethod

        If dsEquityData Is Nothing Then
            dsEquityData = CombineTrades(maoEquityResults, oParameters)
            If Not dsEquityData Is Nothing Then
                oMethod = mcolMethods(nMethod)
                If oMethod.Enabled Then
                    GenerateTradeReport(dsEquityData, oMethod.Name, False, bTesting, oParameters)
                Else
                    If Not bTesting Then
                        MsgBox(TL("There is equity trades report for this method because it is not enabled."), MsgBoxStyle.Exclamation, TL("Portfolio Simulation"))
                    End If
                End If
            Else
                If Not bTesting Then
                    MsgBox(TL("There is no equity data to export for reports."), MsgBoxStyle.Exclamation, TL("Portfolio Simulation"))
                End If
            End If
        Else
            oMethod = mcolMethods(nMethod)
            If oMethod.Enabled Then
                GenerateTradeReport(dsEquityData, oMethod.Name, False, bTesting, oParameters)
            Else
                If Not bTesting Then
                    MsgBox(TL("There is no equity trades report for this method because it is not enabled."), MsgBoxStyle.Exclamation, TL("Portfolio Simulation"))
                End If
            End If
        End If

    End Sub

    Public Sub GenerateTradeReport(ByVal dsEquityData As DataSet, ByVal sTableName As String, ByVal bPrint As Boolean, ByVal bTesting As Boolean, ByVal oParameters As CallaRo.CEquityParameters)
    End Sub

    Public Sub GenerateStatsReport(ByVal aoStats() As CallaRo.CEquityStatistics, ByVal bPrint As Boolean, ByVal bTesting As Boolean, ByVal oParameters As CallaRo.CEquityParameters)
    End Sub

#End Region

#Region " GenerateStatsReport "
    ''' <summary>
    ''' Adds one Double column per method in mcolMethods, named Method1, Method2 and so on, whether
    ''' or not the method is enabled. AddToRow fills only the enabled ones, so with three methods of
    ''' which two are enabled, Method3 stays DBNull.
    ''' </summary>
    Private Sub CreateStatTable(ByRef oTable As DataTable)
        Dim nMethod As Integer
        Dim oMethod As CITSMethod
        oTable.Columns.Add("Id", GetType(Integer))
        oTable.Columns.Add("StatName", GetType(String))

        nMethod = 1
        For Each oMethod In mcolMethods
            oTable.Columns.Add("Method" & nMethod, GetType(Double))
            nMethod = nMethod + 1
        Next oMethod
        oTable.Columns.Add("Sign", GetType(Short))
        oTable.Columns.Add("Type", GetType(Short))

        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Id")}
    End Sub

    ''' <summary>
    ''' One row is written for each stat id from 0 to nLast that FormList gave a CStatsInfo to. The
    ''' ids FormList skips (7, 13, 27, 31, 37 and 43) leave gaps in the Id sequence.
    ''' </summary>
    Private Sub FillStatsTable(ByVal aoStats() As CallaRo.CEquityStatistics, ByRef oTable As DataTable)


        Dim aColStats() As SortedList = Nothing
        Dim aoStatInfo() As CStatsInfo = Nothing

        Dim nStat As Integer
        Dim nLast As Integer
        Dim Oldrow As DataRow

        FormList(aoStats, aoStatInfo, aColStats, nLast)

        For nStat = 0 To nLast
            If Not aoStatInfo(nStat) Is Nothing Then
                Oldrow = oTable.NewRow
                AddToRow(Oldrow, nStat, aoStatInfo(nStat), aColStats)
                oTable.Rows.Add(Oldrow)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds one SortedList per enabled method, mapping stat id to value, plus a shared table of
    ''' stat descriptions filled from the first enabled method only. aoStats must line up with
    ''' mcolMethods, so nStat advances for every method, while nMethod counts only the enabled ones.
    ''' </summary>
    Private Sub FormList(ByVal aoStats() As CallaRo.CEquityStatistics, ByRef aoStatInfo() As CStatsInfo, ByRef aoValueList() As SortedList, ByRef nLastIndex As Integer)
        Dim nStat As Integer
        Dim oMethod As CITSMethod
        Dim nMethod As Integer

        ' Sized for every method at first; trimmed to the enabled count at the end.
        ReDim aoValueList(aoStats.Length - 1)
        ReDim aoStatInfo(48)

        nMethod = 0
        For Each oMethod In mcolMethods
            If oMethod.Enabled Then

                aoValueList(nMethod) = New SortedList

                ' Ids 0, 8, 14 and 28 hold a 0 placeholder next to a heading entry, and id 19
                ' holds 0 as well, so every list has a value for every id that has a CStatsInfo.
                aoValueList(nMethod).Add(0, 0) 'Sort Order
                ' The description table is the same for every method, so it is filled only on the
                ' first enabled method's pass. If no method is enabled it stays all Nothing, and
                ' FillStatsTable adds no rows.
                If nMethod = 0 Then aoStatInfo(0) = New CStatsInfo("Position Size", 3, 0)
                aoValueList(nMethod).Add(1, aoStats(nStat).dblMaxSizeShares)
                If nMethod = 0 Then aoStatInfo(1) = New CStatsInfo("Max_Size", 0, 0)
                aoValueList(nMethod).Add(2, aoStats(nStat).dblMaxSizeDollar)
                If nMethod = 0 Then aoStatInfo(2) = New CStatsInfo("Max_Size_Amount", 1, 1)
                aoValueList(nMethod).Add(3, aoStats(nStat).dblMinSizeShares)
                If nMethod = 0 Then aoStatInfo(3) = New CStatsInfo("Min_Size", 0, 0)
                aoValueList(nMethod).Add(4, aoStats(nStat).dblMinSizeDollar)
                If nMethod = 0 Then aoStatInfo(4) = New CStatsInfo("Min_Size_Amount", 1, 1)
                aoValueList(nMethod).Add(5, aoStats(nStat).dblAvgSizeShares)
                If nMethod = 0 Then aoStatInfo(5) = New CStatsInfo("Avg_Size", 0, 0)
                aoValueList(nMethod).Add(6, aoStats(nStat).dblAvgSizeDollar)
                If nMethod = 0 Then aoStatInfo(6) = New CStatsInfo("Avg_Size_Amount", 1, 1)

                aoValueList(nMethod).Add(8, 0) 'Space
                If nMethod = 0 Then aoStatInfo(8) = New CStatsInfo("Equity", 3, 0)
                aoValueList(nMethod).Add(9, aoStats(nStat).dblStartingEquity)
                If nMethod = 0 Then aoStatInfo(9) = New CStatsInfo("Starting_Equity", 1, 1)
                aoValueList(nMethod).Add(10, aoStats(nStat).dblEndingEquity)
                If nMethod = 0 Then aoStatInfo(10) = New CStatsInfo("Ending_Equity", 1, 1)
                aoValueList(nMethod).Add(11, aoStats(nStat).dblEquityHigh)
                If nMethod = 0 Then aoStatInfo(11) = New CStatsInfo("Equity_High", 1, 1)
                aoValueList(nMethod).Add(12, aoStats(nStat).dblEquityLow)
                If nMethod = 0 Then aoStatInfo(12) = New CStatsInfo("Equity_Low", 1, 1)

                aoValueList(nMethod).Add(14, 0) 'Space
                If nMethod = 0 Then aoStatInfo(14) = New CStatsInfo("EquityAnalysis", 3, 0)
                aoValueList(nMethod).Add(15, aoStats(nStat).dblNetProfit)
                If nMethod = 0 Then aoStatInfo(15) = New CStatsInfo("Net_Profit", 1, 1)
                aoValueList(nMethod).Add(16, aoStats(nStat).fROI)
                If nMethod = 0 Then aoStatInfo(16) = New CStatsInfo("Return_On_Starting", 2, 2)
                aoValueList(nMethod).Add(17, aoStats(nStat).dblMaxDrawDownDollar)
                If nMethod = 0 Then aoStatInfo(17) = New CStatsInfo("Max_Drawdown", 1, 1)
                aoValueList(nMethod).Add(18, aoStats(nStat).fMaxDrawDownPercent)
                If nMethod = 0 Then aoStatInfo(18) = New CStatsInfo("Max_Drawdown%", 2, 2)
                aoValueList(nMethod).Add(19, 0)
                If nMethod = 0 Then aoStatInfo(19) = New CStatsInfo("Max_Drawdown_Date", 3, 2)
                aoValueList(nMethod).Add(20, aoStats(nStat).fLargestLossOnEquity)
                If nMethod = 0 Then aoStatInfo(20) = New CStatsInfo("Largest_Loss_On_Equity", 2, 2)
                aoValueList(nMethod).Add(21, aoStats(nStat).fProfitFactor)
                If nMethod = 0 Then aoStatInfo(21) = New CStatsInfo("Profit_Factor", 4, 0)
                aoValueList(nMethod).Add(22, aoStats(nStat).fReturnDrawDownRatio)
                If nMethod = 0 Then aoStatInfo(22) = New CStatsInfo("Return_Drawdown_Ratio", 4, 0)
                aoValueList(nMethod).Add(23, aoStats(nStat).fSharpeRatioModified)
                If nMethod = 0 Then aoStatInfo(23) = New CStatsInfo("Modified_Sharpe_Ratio", 4, 0)

                aoValueList(nMethod).Add(24, aoStats(nStat).fAvgYealryROI)
                If nMethod = 0 Then aoStatInfo(24) = New CStatsInfo("Avg_Ann_ROI", 4, 0)
                aoValueList(nMethod).Add(25, aoStats(nStat).fAvgYearlyDrawdownPercent)
                If nMethod = 0 Then aoStatInfo(25) = New CStatsInfo("Avg_Ann_Max_DD%", 4, 0)
                aoValueList(nMethod).Add(26, aoStats(nStat).fCalmarRatio)
                If nMethod = 0 Then aoStatInfo(26) = New CStatsInfo("Calmar_Ratio", 4, 0)

                aoValueList(nMethod).Add(28, 0) 'Space
                If nMethod = 0 Then aoStatInfo(28) = New CStatsInfo("Trades", 3, 0)
                aoValueList(nMethod).Add(29, aoStats(nStat).nNumberOfTrades)
                If nMethod = 0 Then aoStatInfo(29) = New CStatsInfo("Number_Of_Trades", 0, 0)
                aoValueList(nMethod).Add(30, aoStats(nStat).dblHR)
                If nMethod = 0 Then aoStatInfo(30) = New CStatsInfo("Profitable_Trades%", 2, 2)
                aoValueList(nMethod).Add(32, aoStats(nStat).dblLargestWin)
                If nMethod = 0 Then aoStatInfo(32) = New CStatsInfo("Largest_Win", 1, 1)
                aoValueList(nMethod).Add(33, aoStats(nStat).fLargestWinPercent)
                If nMethod = 0 Then aoStatInfo(33) = New CStatsInfo("Largest_Win%", 2, 2)
                aoValueList(nMethod).Add(34, aoStats(nStat).dblAvgWinDollar)
                If nMethod = 0 Then aoStatInfo(34) = New CStatsInfo("Avg_Win", 1, 1)
                aoValueList(nMethod).Add(35, aoStats(nStat).dblAvgWinPercent)
                If nMethod = 0 Then aoStatInfo(35) = New CStatsInfo("Avg_Win%", 2, 2)
                aoValueList(nMethod).Add(36, aoStats(nStat).nMaxConsecutiveWins)
                If nMethod = 0 Then aoStatInfo(36) = New CStatsInfo("Max_Consec_Wins", 0, 0)

                aoValueList(nMethod).Add(38, aoStats(nStat).dblLargestLoss)
                If nMethod = 0 Then aoStatInfo(38) = New CStatsInfo("Largest_Loss", 1, 1)
                aoValueList(nMethod).Add(39, aoStats(nStat).fLargestLossPercent)
                If nMethod = 0 Then aoStatInfo(39) = New CStatsInfo("Largest_Loss%", 2, 2)
                aoValueList(nMethod).Add(40, aoStats(nStat).dblAveLossDollar)
                If nMethod = 0 Then aoStatInfo(40) = New CStatsInfo("Avg_Loss", 1, 1)
                aoValueList(nMethod).Add(41, aoStats(nStat).dblAvgLossPercent)
                If nMethod = 0 Then aoStatInfo(41) = New CStatsInfo("Avg_Loss%", 2, 2)
                aoValueList(nMethod).Add(42, aoStats(nStat).nMaxConsecutiveLosses)
                If nMethod = 0 Then aoStatInfo(42) = New CStatsInfo("Max_Consec_Losses", 0, 0)
                aoValueList(nMethod).Add(44, aoStats(nStat).fWinLossRatio)
                If nMethod = 0 Then aoStatInfo(44) = New CStatsInfo("Win_Loss_Ratio", 4, 0)

                aoValueList(nMethod).Add(45, aoStats(nStat).dblAvgGainDollar)
                If nMethod = 0 Then aoStatInfo(45) = New CStatsInfo("Avg_Profit", 1, 1)
                aoValueList(nMethod).Add(46, aoStats(nStat).fAvgGainPercent)
                If nMethod = 0 Then aoStatInfo(46) = New CStatsInfo("Avg_Profit%", 2, 2)
                aoValueList(nMethod).Add(47, aoStats(nStat).fAvgInvestedPercent)
                If nMethod = 0 Then aoStatInfo(47) = New CStatsInfo("Avg_Invested%", 2, 2)
                aoValueList(nMethod).Add(48, aoStats(nStat).fGainStandardDeviation)
                If nMethod = 0 Then aoStatInfo(48) = New CStatsInfo("Gain_Standard_Deviation%", 2, 2)

                nMethod = nMethod + 1
            End If
            ' Moves to the next aoStats entry even for a disabled method, so stats stay paired
            ' with their method's position in mcolMethods.
            nStat = nStat + 1
        Next

        ' Trims the array to the enabled methods; with none enabled, nMethod is 0 and the array
        ' becomes empty.
        ReDim Preserve aoValueList(nMethod - 1)
        ' Fixed at 48, the highest id set above, and matches the size of aoStatInfo.
        nLastIndex = 48
    End Sub

    ''' <summary>
    ''' Fills one stat row: the id, the name, then one value per enabled method, taken from colStats
    ''' by position. The first enabled method goes to Method1, the second to Method2, and so on,
    ''' which matches the order FormList built the lists in.
    ''' </summary>
    Private Sub AddToRow(ByRef oRow As DataRow, ByVal nId As Integer, ByVal tStat As CStatsInfo, ByVal colStats() As SortedList)
        Dim oMethod As CITSMethod
        Dim nMethod As Integer

        oRow("Id") = nId
        oRow("StatName") = tStat.sName

        nMethod = 1
        For Each oMethod In mcolMethods
            If oMethod.Enabled Then
                ' The SortedList is looked up by the boxed integer id, which matches the Integer
                ' keys FormList added. The string from CStr is then converted by the DataRow into
                ' the column's Double type.
                oRow("Method" & nMethod) = CStr(colStats(nMethod - 1).Item(nId))
                nMethod = nMethod + 1
            End If
        Next

        oRow("Type") = tStat.nType
        oRow("Sign") = tStat.nSign


    End Sub


#End Region

End Class
