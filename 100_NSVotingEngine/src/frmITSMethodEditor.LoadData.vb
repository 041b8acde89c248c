Imports System.ComponentModel
Imports System.Data.OleDb
Imports C1.Win.C1Chart
Imports CallaRo
Imports CallaRo.CPlottableBase
Imports CallaRo.CSimulationMethodBase
Imports CallaRo.ISimulationMethod
Imports NSEditor
Imports PelviLix
Imports PelviLix.modXMLUtils


Partial Public Class frmITSMethodEditor
    Inherits CallaRo.frmBase

#Region "Properties and Variables"

    Private WithEvents moGridMarketState As CGrid
    Private WithEvents moGridMarketStateParameters As CGrid
    Private WithEvents moGridFilter As CGrid
    Private WithEvents moGridFilterParameters As CGrid
    Private WithEvents moGridRanker As CGrid
    Private WithEvents moGridRankerParameters As CGrid
    Private WithEvents moGridSimMethodParameters As CGrid
    Private WithEvents moGridAllocationParameters As CGrid
    Private WithEvents moGridStrategies As CGrid
    Private WithEvents moGridSymbols As CGrid

#End Region

#Region "Methods"

    ''' <summary>
    ''' Initialize the UI elements
    ''' </summary>
    Public Sub InitMethod(ByVal oMethod As CITSMethod, ByVal bITSEntitled As Boolean, ByVal bNewMethod As Boolean)

        mbNewMethod = bNewMethod

        ' Cleared here so a guard left set by an earlier use of the form cannot block the
        ' selection handlers.
        mbMarketStateSelectionChanging = False
        mbFilterSelectionChanging = False
        mbRankerSelectionChanging = False

        ' Raised before the checkbox states below are set and lowered at the end, so the flag
        ' marks changes made here rather than by the user.
        mbUIInitilization = True

        Me.Text = "Editing: " & oMethod.Name
        cmdSave.Enabled = True
        ' Upload needs ITS authorization plus either internal authorization or an ATMUpload.Enable
        ' file in the application folder.
        cmdUpload.Visible = goSecurity.AuthorizedITS() AndAlso _
            (goSecurity.AuthorizedDalrizaInternal() OrElse System.IO.File.Exists(AppPath & "\\ATMUpload.Enable"))

        mbITSEntitled = bITSEntitled

        'Keep the original instance to be able to reset when method is reloaded and
        'this instance to be used for the duration of the editor display
        moOriginalMethod = oMethod
        moMethod = New CITSMethod

        ' If the method has no file yet, write one first so the Load below has something to read.
        If System.IO.File.Exists(oMethod.FileName) = False Then
            oMethod.Save(oMethod.FileName, True, False, False)
        End If

        ' The grids edit this fresh instance loaded from disk, not the instance passed in, which
        ' stays in moOriginalMethod.
        moMethod.Load(oMethod.FileName)

        If bITSEntitled = False Then
            ' Integer division halves only the minimum width; a minimum of 800 by 600 becomes 400
            ' by 600.
            Me.MinimumSize = New Size(Me.MinimumSize.Width \ 2, Me.MinimumSize.Height)
            Me.Width = pnlSubRanks.Width + 20

            'Reshape the user interface for an Analyst user (no ITS access)
            tdbMarketState.Visible = False
            ' The tab control moves into the hidden grid's place and grows by that grid's width
            ' plus a 10 pixel gap.
            tabMethod.Location = tdbMarketState.Location
            tabMethod.Width += tdbMarketState.Width + 10
            fraRankParameters.Visible = False

            pnlSubRanks.Dock = DockStyle.Fill

            'Tabs not shown for the analyst have to be removed to improve performance
            If tabMethod.TabPages.ContainsKey("tabTradeFiltering") Then
                ' Each page is stored in moTabPages before it is removed, so the analyst layout
                ' can later put it back. The Add must come before RemoveByKey, because Item by key
                ' finds nothing once the page is gone.
                moTabPages.Add(tabMethod.TabPages.Item("tabTradeFiltering"))
                tabMethod.TabPages.RemoveByKey("tabTradeFiltering")
            End If
            If tabMethod.TabPages.ContainsKey("tabMarketState") Then
                moTabPages.Add(tabMethod.TabPages.Item("tabMarketState"))
                tabMethod.TabPages.RemoveByKey("tabMarketState")
            End If
            If tabMethod.TabPages.ContainsKey("tabOptimization") Then
                moTabPages.Add(tabMethod.TabPages.Item("tabOptimization"))
                tabMethod.TabPages.RemoveByKey("tabOptimization")
            End If
            If tabMethod.TabPages.ContainsKey("tabStrategies") Then
                moTabPages.Add(tabMethod.TabPages.Item("tabStrategies"))
                tabMethod.TabPages.RemoveByKey("tabStrategies")
            End If
            If tabMethod.TabPages.ContainsKey("tabSymbols") Then
                moTabPages.Add(tabMethod.TabPages.Item("tabSymbols"))
                tabMethod.TabPages.RemoveByKey("tabSymbols")
            End If

            cmdMarketStateAdd.Visible = False
            cmdMarketstateDelete.Visible = False
            cmdMarketStateMoveDown.Visible = False
            cmdMarketstateMoveUp.Visible = False

            chkConcurrentMarketStates.Visible = False
            cmdSettings.Visible = False
            ' These are forced off for analysts, whatever the method file says.
            chkConcurrentMarketStates.Checked = False
            chkAutomatic.Checked = False
            tdbMarketState.Splits(0).DisplayColumns("CMS").Visible = False
        Else
            chkConcurrentMarketStates.Checked = moMethod.UseConcurrentMarketStates
            ' Automatic is checked only when the user holds ATM3 authorization and the method has
            ' AutomaticATS set.
            chkAutomatic.Checked = goSecurity.AuthorizedATM3() AndAlso moMethod.AutomaticATS
            ' The CMS column is shown only while concurrent market states are in use.
            tdbMarketState.Splits(0).DisplayColumns("CMS").Visible = moMethod.UseConcurrentMarketStates
        End If

        ' Visibility depends on ATM3 authorization alone, for analysts too.
        chkAutomatic.Visible = goSecurity.AuthorizedATM3()

        'Disable ranking since controls are disabled if there are no rankers defined
        fraRankingConditions.Enabled = (tdbRankers.RowCount > 0)

        mbUIInitilization = False

    End Sub

    Private Sub Initialize(ByVal nMarketStateSelectedRow As Integer)
        ''Initialize data structures
        mdtMarketState = LoadMarketStateData()


        ''Call the utility function to initialize the data grids.
        InitData()

        ''Select and move to the first row of the grid.
        Me.moGridMarketState.SelectRow(nMarketStateSelectedRow)
        Me.moGridMarketState.MoveSelectedRowIntoView(nMarketStateSelectedRow)

        ''Call the event handler manually to populate Parameter table.
        moGridMarketState_SelectionChanged()

    End Sub

    ''' <summary>
    ''' Initialize the Market State data structure used to populate the markets data grid
    ''' </summary>
    Private Function LoadMarketStateData() As DataTable
        Dim oMarketState As CITSMarketState
        Dim oTable As DataTable

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("MarketState", GetType(String))
        oTable.Columns.Add("Symbol", GetType(String))
        oTable.Columns.Add("CMS", GetType(Boolean))

        ' With the name as primary key, two market states with the same name make Rows.Add throw a
        ' ConstraintException.
        oTable.PrimaryKey = New DataColumn() {oTable.Columns("MarketState")}

        'Add rows to fill data into the table.
        For Each oMarketState In moMethod.MarketStates
            ' Row order follows the MarketStates collection, so a grid row index matches the
            ' position in that collection.
            oTable.Rows.Add(New Object() {oMarketState.Name, oMarketState.Symbol, oMarketState.Concurrent})
        Next
        Return oTable
    End Function

    ''' <summary>
    ''' Initialize the Market State Parameters data structure used to populate 
    ''' the Market State formula parameters data grid
    ''' </summary>
    Private Function LoadMarketStateParameterData(ByVal oMarketState As CITSMarketState) As DataTable
        Dim nCnt As Integer
        Dim oTable As DataTable

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("ParameterName", GetType(String))
        oTable.Columns.Add("Optimize", GetType(Boolean))
        ' Min, Max, Increment, Default and Opt are Single columns, so the values are stored as
        ' Single in the grid.
        oTable.Columns.Add("Min", GetType(Single))
        oTable.Columns.Add("Max", GetType(Single))
        oTable.Columns.Add("Increment", GetType(Single))
        oTable.Columns.Add("Default", GetType(Single))
        oTable.Columns.Add("Opt", GetType(Single))

        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Parameter")}

        'Add rows to fill data into the table.
        For nCnt = 0 To oMarketState.NumFormulaParameters - 1
            oTable.Rows.Add(New Object() _
                                       {oMarketState.FormulaParameterName(nCnt), _
                                        oMarketState.FormulaParameterOptimize(nCnt), _
                                        oMarketState.FormulaParameterMinValue(nCnt), _
                                        oMarketState.FormulaParameterMaxValue(nCnt), _
                                        oMarketState.FormulaParameterIncValue(nCnt), _
                                        oMarketState.FormulaParameterFixedValue(nCnt), _
                                        oMarketState.FormulaParameterOptimizedValue(nCnt)})
        Next

        Return oTable

    End Function

    ''' <summary>
    ''' Returns the Market State trade filters data (names) used to populate
    ''' the filters data grid
    ''' </summary>
    Private Function LoadFilterData(ByVal oMarketState As CITSMarketState) As DataTable
        Dim oFilter As CITSFilter
        Dim oTable As DataTable

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("Enabled", GetType(Boolean))
        oTable.Columns.Add("Optimize", GetType(Boolean))
        oTable.Columns.Add("Filter", GetType(String))

        ' Filter names are the key, so a duplicate filter name in one market state makes Rows.Add
        ' throw.
        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Filter")}

        'Add rows to fill data into the table.
        For Each oFilter In oMarketState.Filters
            oTable.Rows.Add(New Object() {oFilter.Enabled, oFilter.Optimize, oFilter.Name})
        Next

        Return oTable

    End Function

    ''' <summary>
    ''' Returns the parameters data for a given marketstate trade filter
    ''' </summary>
    Private Function LoadFilterParameterData(ByVal oFilter As CITSFilter) As DataTable
        Dim nCnt As Integer
        Dim oTable As DataTable

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("ParameterName", GetType(String))
        oTable.Columns.Add("Optimize", GetType(Boolean))
        oTable.Columns.Add("Min", GetType(Single))
        oTable.Columns.Add("Max", GetType(Single))
        oTable.Columns.Add("Increment", GetType(Single))
        oTable.Columns.Add("Default", GetType(Single))
        oTable.Columns.Add("Opt", GetType(Single))

        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Parameter")}

        'Add rows to fill data into the table.
        If Not oFilter Is Nothing Then
            For nCnt = 0 To oFilter.NumParameters - 1
                oTable.Rows.Add(New Object() _
                                           {oFilter.ParameterName(nCnt), _
                                            oFilter.ParameterOptimize(nCnt), _
                                            oFilter.ParameterMinValue(nCnt), _
                                            oFilter.ParameterMaxValue(nCnt), _
                                            oFilter.ParameterIncValue(nCnt), _
                                            oFilter.ParameterFixedValue(nCnt), _
                                            oFilter.ParameterOptimizedValue(nCnt)})
            Next
        End If

        Return oTable

    End Function

    ''' <summary>
    ''' Returns the first ranker's sub-rankers data from each Market State as default 
    ''' (since it's only one ranker and some sub-rankers might be disabled for each Market State)
    ''' </summary>
    Private Function LoadSubRankerData(ByVal oMarketState As CITSMarketState) As DataTable
        Dim nCnt As Integer
        Dim nParamCnt As Integer
        Dim otble As DataTable
        Dim oRanker As CITSSubRanker

        nParamCnt = 0
        otble = New DataTable
        otble.Columns.Add("Enabled", GetType(Boolean))
        otble.Columns.Add("Optimize", GetType(Boolean))
        otble.Columns.Add("Ranker", GetType(String))
        otble.Columns.Add("Min", GetType(Single))
        otble.Columns.Add("Max", GetType(Single))
        otble.Columns.Add("Increment", GetType(Single))
        otble.Columns.Add("Default", GetType(Single))
        otble.Columns.Add("Opt", GetType(Single))

        ' Sub-ranker names are the key, so duplicates throw on Rows.Add.
        otble.PrimaryKey = New DataColumn() {otble.Columns("Ranker")}

        ' Only the first ranker is read, so every market state must have at least one ranker.
        For nCnt = 0 To oMarketState.Rankers(0).SubRankers.Count - 1
            oRanker = oMarketState.Rankers(0).SubRankers(nCnt)
            otble.Rows.Add(New Object() _
                                    {oRanker.Enabled, _
                                     oMarketState.Rankers(0).ParameterOptimize(nParamCnt), _
                                     oRanker.Name, _
                                     oMarketState.Rankers(0).ParameterMinValue(nParamCnt), _
                                     oMarketState.Rankers(0).ParameterMaxValue(nParamCnt), _
                                     oMarketState.Rankers(0).ParameterIncValue(nParamCnt), _
                                     oMarketState.Rankers(0).ParameterFixedValue(nParamCnt), _
                                     oMarketState.Rankers(0).ParameterOptimizedValue(nParamCnt)})
            ' The parameter index moves in step with the sub-ranker index, so ranker parameter i
            ' holds the range and values for sub-ranker i.
            nParamCnt += 1
        Next

        Return otble

    End Function

    ''' <summary>
    ''' Returns the parameters data for a given sub-rankers
    ''' </summary>
    Private Function LoadRankerParameterData(ByVal oSubRanker As CITSSubRanker) As DataTable
        Dim oTable As DataTable
        Dim nCnt As Integer

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("ParameterName", GetType(String))
        oTable.Columns.Add("Optimize", GetType(Boolean))
        oTable.Columns.Add("Min", GetType(Single))
        oTable.Columns.Add("Max", GetType(Single))
        oTable.Columns.Add("Increment", GetType(Single))
        oTable.Columns.Add("Default", GetType(Single))
        oTable.Columns.Add("Opt", GetType(Single))

        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Parameter")}

        'Add rows to fill data into the table.
        If Not oSubRanker Is Nothing Then
            For nCnt = 0 To oSubRanker.NumParameters - 1
                oTable.Rows.Add(New Object() _
                                           {oSubRanker.ParameterName(nCnt), _
                                            oSubRanker.ParameterOptimize(nCnt), _
                                            oSubRanker.ParameterMinValue(nCnt), _
                                            oSubRanker.ParameterMaxValue(nCnt), _
                                            oSubRanker.ParameterIncValue(nCnt), _
                                            oSubRanker.ParameterFixedValue(nCnt), _
                                            oSubRanker.ParameterOptimizedValue(nCnt)})
            Next
        End If

        Return oTable

    End Function

    ''' <summary>
    ''' Initialize Allocation methods data structure
    ''' </summary>
    Private Sub LoadSimMethodData(ByVal oMarketState As CITSMarketState)
        Dim oMethod As CSimulationMethodBase

        ' Cleared first because this runs for each selected market state and would otherwise add
        ' the names again.
        cmbAllocationMethods.Items.Clear()

        For Each oMethod In CITSManager.Instance.AllocationMethods
            cmbAllocationMethods.Items.Add(oMethod.Name)
            ' The match ignores case. If no name matches, SelectedIndex stays -1 after the Clear.
            ' If several match, the last one stays selected.
            If String.Compare(oMarketState.AllocationMethod.Name, oMethod.Name, True) = 0 Then
                cmbAllocationMethods.SelectedIndex = cmbAllocationMethods.Items.Count - 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the parameters list for a given Simulation method
    ''' </summary>
    Private Function LoadSimMethodParameterData(ByVal oSimulationMethod As CSimulationMethodBase) As DataTable
        Dim nCnt As Integer
        Dim oTable As DataTable

        'Format the table to hold the information.
        oTable = New DataTable
        oTable.Columns.Add("ParameterName", GetType(String))
        oTable.Columns.Add("Optimize", GetType(Boolean))
        oTable.Columns.Add("Min", GetType(Single))
        oTable.Columns.Add("Max", GetType(Single))
        oTable.Columns.Add("Increment", GetType(Single))
        oTable.Columns.Add("Default", GetType(Single))
        oTable.Columns.Add("Opt", GetType(Single))

        oTable.PrimaryKey = New DataColumn() {oTable.Columns("Parameter")}

        'Add rows to fill data into the table.
        If Not oSimulationMethod Is Nothing Then
            For nCnt = 0 To oSimulationMethod.NumParameters - 1
                oTable.Rows.Add(New Object() _
                                           {oSimulationMethod.ParameterName(nCnt), _
                                            oSimulationMethod.ParameterOptimized(nCnt), _
                                            oSimulationMethod.ParameterMinValue(nCnt), _
                                            oSimulationMethod.ParameterMaxValue(nCnt), _
                                            oSimulationMethod.ParameterIncrementValue(nCnt), _
                                            oSimulationMethod.ParameterFixedValue(nCnt), _
                                            oSimulationMethod.ParameterOptimizeValue(nCnt)})
            Next
        End If

        Return oTable

    End Function

#End Region

End Class
