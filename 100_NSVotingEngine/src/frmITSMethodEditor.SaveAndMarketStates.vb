' Manages the market-state side of an ITS method editor form and saves the edited method. Picking
' a row in the market-state grid fills the option controls and rebuilds the DataTable and DataView
' behind each child grid from that CITSMarketState. Change handlers then look the state up again
' by name through moMethod and write control values back into it. The flag
' mbMarketStateSelectionChanging is held True while controls are being filled, so their change
' events do not write half-loaded values back. Save and Save As compile first, write files, and
' update CITSManager's copy of the method.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports C1.Win.C1TrueDBGrid
Imports PrilaVikStoreAPI

Partial Public Class frmITSMethodEditor
    Inherits frmBase


    ''' <summary>
    ''' Builds a table of exactly four allocation-parameter rows, indices 0 to 3, read straight from
    ''' the state's parameter arrays. ParameterName is the primary key, so two indices with the same
    ''' name make Rows.Add throw a ConstraintException.
    ''' </summary>
    Private Function LoadAllocationParameterData(ByVal oMarketState As CITSMarketState) As DataTable

        Dim Dt As DataTable = New DataTable()
        Dt.Columns.Add("ParameterName", GetType(String))
        Dt.Columns.Add("Optimize", GetType(Boolean))
        Dt.Columns.Add("Min", GetType(Single))
        Dt.Columns.Add("Max", GetType(Single))
        Dt.Columns.Add("Increment", GetType(Single))
        Dt.Columns.Add("Default", GetType(Single))
        Dt.Columns.Add("Opt", GetType(Single))

        Dt.PrimaryKey = New DataColumn() {Dt.Columns("ParameterName")}

        ' The count is fixed at four and does not come from the state, so the state's arrays must
        ' hold at least four entries.
        For nParam As Integer = 0 To 3
            Dt.Rows.Add(New Object() {oMarketState.ParameterName(nParam),
                                      oMarketState.ParameterOptimize(nParam),
                                      oMarketState.ParameterMinValue(nParam),
                                      oMarketState.ParameterMaxValue(nParam),
                                      oMarketState.ParameterIncValue(nParam),
                                      oMarketState.ParameterFixedValue(nParam),
                                      oMarketState.ParameterOptimizedValue(nParam)})
        Next nParam

        Return Dt

    End Function

    ''' <summary>
    ''' Merges the current profile's strategies with those stored on the market state into rows of
    ''' Use (Enabled), Strategy and InProfile. For example, if the profile has B and the state has B
    ''' and C, then B keeps its stored Enabled value with InProfile True, and C is forced to Enabled
    ''' False with InProfile False. A strategy found only in the profile is added with the values
    ''' its record was built with.
    ''' </summary>
    Private Function LoadStrategiesData(ByVal oMarketState As CITSMarketState) As DataTable

        Dim Dt As DataTable = New DataTable()
        Dim profileStrategies As SortedSet(Of CITSMarketState.CStrategyRecord) = New SortedSet(Of CITSMarketState.CStrategyRecord)
        Dim MethodStrategies As SortedSet(Of CITSMarketState.CStrategyRecord) = New SortedSet(Of CITSMarketState.CStrategyRecord)


        Dt.Columns.Add("Use", GetType(Boolean))
        Dt.Columns.Add("Strategy", GetType(String))
        Dt.Columns.Add("InProfile", GetType(Boolean))

        Dt.PrimaryKey = New DataColumn() {Dt.Columns("Strategy")}

        ' The profile's strategy list comes from the shared goVote object, not from the method, so
        ' it reflects whatever profile is loaded now.
        For nStr As Integer = 0 To PelviLix.modUtilityMain.goVote.NumLocalStrategies - 1

            'we make all strategies enabled becasue the user might want to add new strategies
            Dim dw As New CITSMarketState.CStrategyRecord(PelviLix.modUtilityMain.goVote.LocalStrategy(nStr), False, True)

            profileStrategies.Add(dw)

        Next

        ' Contains on a SortedSet uses the set's comparer for CStrategyRecord, so "in profile"
        ' means equal under that comparer.
        For Each dw As CITSMarketState.CStrategyRecord In oMarketState.Strategies

            dw.InProfile = profileStrategies.Contains(dw)
            If dw.InProfile = False Then dw.Enabled = False
            MethodStrategies.Add(dw)

        Next

        ' Profile strategies already present in the state are not added a second time; only the
        ' state's own record is updated.
        For Each dw As CITSMarketState.CStrategyRecord In profileStrategies

            If MethodStrategies.Contains(dw) = False Then
                MethodStrategies.Add(dw)

            Else
                ' Looks the record up by name so the flag is set on the instance held in
                ' MethodStrategies rather than on the profile's record.
                MethodStrategies.Where(Function(s) s.name = dw.name).First.InProfile = True
            End If

        Next

        ' Rows are added in the SortedSet's order, and the caller's DataView re-sorts them by
        ' Strategy.
        For Each dw As CITSMarketState.CStrategyRecord In MethodStrategies
            Dt.Rows.Add(New Object() {dw.Enabled, dw.Name, dw.InProfile})
        Next

        Return Dt

    End Function

    ''' <summary>
    ''' Lists every user symbol of the market state, and marks InProfile when that symbol appears in
    ''' the signal-watch symbol list. The match ignores case under the current culture, so a state
    ''' symbol "msft" counts as present when the list holds "MSFT". Rows follow the order of
    ''' UserSymbols.Values.
    ''' </summary>
    Private Function LoadSymbolsData(ByVal oMarketState As CITSMarketState) As DataTable

        Dim Dt As DataTable = New DataTable()
        Dim lst As CallaRo.tSymbol() = Nothing
        Dim nNumSymbols As Integer
        Dim HashSymbols As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)

        Dt.Columns.Add("Exclusive", GetType(Boolean))
        Dt.Columns.Add("Symbol", GetType(String))
        Dt.Columns.Add("InProfile", GetType(Boolean))

        ' DataTable string comparisons ignore case by default, so two user symbols that differ
        ' only in case break this key.
        Dt.PrimaryKey = New DataColumn() {Dt.Columns("Symbol")}

        ' GetListSymbols fills lst and nNumSymbols through its arguments, and the loop below
        ' trusts nNumSymbols rather than the array length.
        goGlobals.OTSignalWatch.GetListSymbols(goGlobals.OTSignalWatch.FLList, True, lst, nNumSymbols)

        For i As Integer = 0 To nNumSymbols - 1
            ' HashSet.Add returns False for a repeated symbol instead of throwing, so duplicates
            ' in the list are harmless.
            HashSymbols.Add(lst(i).sSymbol)
        Next

        For Each US As CITSMarketState.CUserSymbol In oMarketState.UserSymbols.Values
            Dt.Rows.Add(New Object() {US.Exclusive, US.Symbol, HashSymbols.Contains(US.Symbol)})
        Next

        Return Dt

    End Function

    ''' <summary>
    ''' Applies the shared grid setup to each grid, then wraps each grid in a CGrid only once. The
    ''' form handles these wrappers' SelectionChanged events, so the Is Nothing guards keep repeated
    ''' calls from replacing wrappers that already have handlers attached. Locking the name columns
    ''' stops the key values that later lookups depend on from being edited.
    ''' </summary>
    Private Sub InitGrids()

        Call PelviLix.CGrid.InitGrid(tdbMarketState)
        Call PelviLix.CGrid.InitGrid(tdbFilters)
        Call PelviLix.CGrid.InitGrid(tdbFilterParameters)
        Call PelviLix.CGrid.InitGrid(tdbRankers)
        Call PelviLix.CGrid.InitGrid(tdbRankerParameters)
        Call PelviLix.CGrid.InitGrid(tdbSimMethodParameters)
        Call PelviLix.CGrid.InitGrid(tdbAllocationParameters)
        Call PelviLix.CGrid.InitGrid(tdbStrategies)
        Call PelviLix.CGrid.InitGrid(tdbSymbols)

        If moGridMarketState Is Nothing Then

            moGridMarketState = New CGrid(tdbMarketState, CGrid.enuMultiSelect.RowSelect, False)
        End If

        tdbMarketState.Splits(0).DisplayColumns.Item("MarketState").Locked = True
        tdbMarketState.Splits(0).DisplayColumns.Item("Symbol").Locked = True

        If moGridMarketStateParameters Is Nothing Then

            moGridMarketStateParameters = New CGrid(tdbMarketStateParameters, CGrid.enuMultiSelect.RowSelect, False)
        End If

        tdbMarketStateParameters.Splits(0).DisplayColumns.Item("ParameterName").Locked = True

        If moGridFilter Is Nothing Then
            moGridFilter = New CGrid(tdbFilters, CGrid.enuMultiSelect.RowSelect, False)
        End If

        tdbFilters.Splits(0).DisplayColumns("Filter").Locked = True

        If moGridFilterParameters Is Nothing Then
            moGridFilterParameters = New CGrid(tdbFilterParameters, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbFilterParameters.Splits(0).DisplayColumns("ParameterName").Locked = True

        If moGridRanker Is Nothing Then
            moGridRanker = New CGrid(tdbRankers, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbRankers.Splits(0).DisplayColumns("Ranker").Locked = True
        ' Unlike the parameter grids, the Optimize column in the rankers grid is shown explicitly.
        tdbRankers.Splits(0).DisplayColumns("Optimize").Visible = True

        If moGridRankerParameters Is Nothing Then
            moGridRankerParameters = New CGrid(tdbRankerParameters, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbRankerParameters.Splits(0).DisplayColumns("ParameterName").Locked = True

        If moGridSimMethodParameters Is Nothing Then
            moGridSimMethodParameters = New CGrid(tdbSimMethodParameters, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbSimMethodParameters.Splits(0).DisplayColumns("ParameterName").Locked = True

        If moGridAllocationParameters Is Nothing Then
            moGridAllocationParameters = New CGrid(tdbAllocationParameters, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbAllocationParameters.Splits(0).DisplayColumns("ParameterName").Locked = True

        If moGridStrategies Is Nothing Then
            moGridStrategies = New CGrid(tdbStrategies, CGrid.enuMultiSelect.RowSelect, False)

        End If

        tdbStrategies.Splits(0).DisplayColumns("Strategy").Locked = True

        If moGridSymbols Is Nothing Then
            ' The symbols grid alone lets cell ranges be selected as well as rows.
            moGridSymbols = New CGrid(tdbSymbols, CGrid.enuMultiSelect.RowSelectandCellRange, False)

        End If

        tdbSymbols.Splits(0).DisplayColumns("Symbol").Locked = True

    End Sub

    ''' <summary>
    ''' Binds the DataTable directly, with no DataView, so an unsorted grid row index matches the
    ''' DataTable row index; SaveMarketStateSymbol relies on this.
    ''' </summary>
    Private Sub InitData()

        tdbMarketState.SetDataBinding(mdtMarketState, "")

    End Sub
    ' % STOP
    ' % START -----------------
    Private Sub frmITSMethodEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' When the global object is absent, the form skips position restore, grid setup and
        ' loading.
        If goGlobals Is Nothing Then Exit Sub
        ' Falls back to position (400, 200) and the form's current size when no saved position
        ' exists.
        Call goGlobals.goIni.RestoreFormPosition(Me, New Point(400, 200), Size)

        InitGrids()

        ' The argument is the market-state row to show; parameter add and delete call Initialize
        ' again with the selected row.
        Call Initialize(0)

    End Sub

    ''' <summary>
    ''' Stores the form position, then the layouts of seven of the grids, in the same ini store that
    ''' the load path restores from.
    ''' </summary>
    Private Sub frmITSMethodEditor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If goGlobals Is Nothing Then Exit Sub
        Call goGlobals.goIni.SaveFormPosition(Me)

        If goGlobals.goIni IsNot Nothing Then

            Call CGrid.SaveGrid(goGlobals.goIni, tdbMarketState)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbFilters)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbFilterParameters)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbRankers)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbRankerParameters)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbSimMethodParameters)
            Call CGrid.SaveGrid(goGlobals.goIni, tdbAllocationParameters)

        End If

    End Sub
    ' % STOP
    ' % START -----------------
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        ' Compiling comes first; on failure the errors are shown and DialogResult is reset to
        ' None, which keeps a modal dialog open instead of closing.
        Dim sErrors As String

        sErrors = ""
        If moMethod.Compile(True, sErrors) = False Then
            MsgBox(sErrors, MsgBoxStyle.Information, "Compile Errors")
            DialogResult = Windows.Forms.DialogResult.None
        Else


            ' For automatic methods, the edited method is cloned and its automatic-only settings
            ' are reset to the original's values. The clone and the original are then compared as
            ' serialized text. If only those settings changed, the texts match and stored auto
            ' simulation results are kept; any other change deletes both result sets.
            If moMethod.AutomaticATS Then

                ' The clone gets a separate name so the copy is not confused with the method being
                ' edited.
                Dim oTempMethod As CITSMethod = CloneMethod(moMethod, moMethod.Name + "_Temp99887766")

                'reseting automatic properties
                oTempMethod.AutomaticATS = moOriginalMethod.AutomaticATS
                oTempMethod.AutoOptimizeFor = moOriginalMethod.AutoOptimizeFor
                oTempMethod.ScalarMethod = moOriginalMethod.ScalarMethod
                oTempMethod.TopCombinationsMarketStateStrategy = moOriginalMethod.TopCombinationsMarketStateStrategy
                oTempMethod.TopCombinationsSymbolStrategy = moOriginalMethod.TopCombinationsSymbolStrategy
                oTempMethod.TopCombinationsMarketStateStrategySymbol = moOriginalMethod.TopCombinationsMarketStateStrategySymbol
                oTempMethod.AutoOnlyUseStrategyOnce = moOriginalMethod.AutoOnlyUseStrategyOnce

                Dim sTempMethodString As String
                Dim sOriginalMethodString As String

                'generating the string
                Using ms As New System.IO.MemoryStream()
                    Using sw As New System.IO.StreamWriter(ms)
                        oTempMethod.Save(sw, True, True)
                        sw.Flush()

                        ' The stream is decoded as ASCII, so any non-ASCII character becomes '?'
                        ' in the comparison text.
                        sTempMethodString = System.Text.Encoding.ASCII.GetString(ms.ToArray)

                    End Using
                End Using


                If moOriginalMethod.IsProfileCustom Then

                    Using ms As New System.IO.MemoryStream()
                        Using sw As New System.IO.StreamWriter(ms)
                            moOriginalMethod.Save(sw, True, True)
                            sw.Flush()

                            sOriginalMethodString = System.Text.Encoding.ASCII.GetString(ms.ToArray)

                        End Using
                    End Using

                Else

                    ' For a non-custom method, the baseline is the file on disk, i.e. what was
                    ' last saved, rather than a fresh serialization of the in-memory original.
                    sOriginalMethodString = System.IO.File.ReadAllText(moOriginalMethod.FileName)

                End If

                If sOriginalMethodString <> sTempMethodString Then

                    'deleting the simulations results
                    CEquity.DeleteSimulationAutoResults(moMethod.Name, False, False)
                    CEquity.DeleteSimulationAutoResults(moMethod.Name, True, False)

                End If

            End If



            ' A custom-profile method or a new method is saved directly. Otherwise the user
            ' chooses Yes to overwrite the method file, No to branch a custom copy, or Cancel to
            ' stay in the editor.
            If moMethod.IsProfileCustom Then

                moMethod.Save("", True, False, False)

            Else

                If mbNewMethod Then

                    moMethod.Save("", True, True, False)

                Else

                    Dim resp As DialogResult = MessageBox.Show("Do you want to update the method file?" + vbNewLine + vbNewLine +
                                                            "Click 'No' to create a custom method.", TL("Save Method"),
                                                            MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    If resp = Windows.Forms.DialogResult.Cancel Then

                        DialogResult = Windows.Forms.DialogResult.None
                        ' Resetting DialogResult keeps the dialog open, and returning here leaves
                        ' nothing saved.
                        Exit Sub

                    ElseIf resp = Windows.Forms.DialogResult.No Then

                        'create a new custom method
                        Dim oDuplicateMethod As CITSMethod

                        ' The copy is named "Custom " plus the name, saved as profile-custom in
                        ' the original's folder, checked for a name clash, compiled, and has its
                        ' auto results cleared. A clash or a compile error returns Nothing.
                        oDuplicateMethod = DuplicateMethod(moMethod, "Custom " + moMethod.Name, True, "", True, True, True)

                        If oDuplicateMethod IsNot Nothing Then

                            SavedAsClicked = True
                            ' These properties carry the resulting name out of the form for
                            ' whatever code reads them after it closes.
                            SavedAsMethodName = oDuplicateMethod.Name

                            oDuplicateMethod.Enabled = True
                            ' The new copy is registered, enabled and persisted in the manager.
                            ' The edited method itself is not saved on this path and the sync step
                            ' below is skipped.
                            CITSManager.Instance.AddMethod(oDuplicateMethod)

                            'Enabling the method in the manager
                            CITSManager.Instance.EnableMethod(oDuplicateMethod.Name, True)
                            CITSManager.Instance.SaveSettings()

                        End If

                        Exit Sub

                    Else
                        moMethod.Save("", True, True, False)
                    End If
                End If

            End If

            'Syncronizing the methods
            CITSManager.Instance(moMethod.Name).Load(moMethod.FileName)
            CITSManager.Instance(moMethod.Name).Compile(True, sErrors)


        End If

    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveAs.Click
        Dim sNewName As String
        Dim sErrors As String

        sErrors = ""
        ' Same compile gate as Save: errors keep the dialog open and nothing is written.
        If moMethod.Compile(True, sErrors) = False Then
            MsgBox(sErrors, MsgBoxStyle.Information, "Compile Errors")
            DialogResult = Windows.Forms.DialogResult.None
        Else

            ' InputBox returns an empty string on Cancel, so cancelling and entering a blank name
            ' both leave without closing.
            sNewName = InputBox("Enter the new name", "Save As", "")

            If sNewName.Trim.Length = 0 Then
                Exit Sub
            End If

            ' The new method goes to a non-custom file in the original's folder, with a check for
            ' an existing name, a compile, and removal of auto results.
            Dim oNewMethod As CITSMethod = DuplicateMethod(moMethod, sNewName, False, "", True, True, True)

            If oNewMethod IsNot Nothing Then

                SavedAsClicked = True
                SavedAsMethodName = oNewMethod.Name

                ' The copy is added to the manager disabled, unlike the "Custom" copy made by
                ' Save, which is enabled.
                oNewMethod.Enabled = False

                CITSManager.Instance.AddMethod(oNewMethod)

            End If

            ' The form closes whether or not duplication succeeded; the failure message has
            ' already been shown by DuplicateMethod.
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Writes oMethod to a new file under a new name, then loads a separate CITSMethod from that
    ''' file, so the result shares no state with the source. For example, a source at
    ''' Methods\Foo.its.txt duplicated as "Bar" with no sDupPath is written to Methods\Bar.its.txt.
    ''' Returns Nothing on a name clash, when checked, or on a compile failure, when requested;
    ''' after a compile failure the written file is left in place.
    ''' </summary>
    Friend Shared Function DuplicateMethod(ByVal oMethod As CITSMethod, ByVal sNewName As String, ByVal bProfileCustom As Boolean, ByVal sDupPath As String, ByVal bCheckIfExists As Boolean, ByVal bCompile As Boolean, ByVal bDeleteAutoResults As Boolean) As CITSMethod

        Dim sNewMethodFile As String
        Dim sOldName As String
        Dim sOldFileName As String
        Dim bOldIsReadOnly As Boolean
        Dim bOldIsProfileCustom As Boolean

        Dim oNewMethod As CITSMethod

        Dim sErrors As String = ""

        ' The clash check goes by method name in the manager only; an existing file at the target
        ' path is not checked.
        If bCheckIfExists AndAlso CITSManager.Instance.MethodExists(sNewName) Then

            MsgBox("Method '" + sNewName + "' already exists", MsgBoxStyle.Information, "Save As Failure")
            Return Nothing

        End If

        sNewMethodFile = If(sDupPath <> String.Empty, sDupPath, System.IO.Path.GetDirectoryName(oMethod.FileName)) + "\" + sNewName + ".its.txt"

        'temporarily changing the name and file name properties of our method object
        sOldName = oMethod.Name
        sOldFileName = oMethod.FileName
        bOldIsReadOnly = oMethod.IsReadOnly
        bOldIsProfileCustom = oMethod.IsProfileCustom
        ' Name and IsReadOnly are changed only while saving. FileName and IsProfileCustom are also
        ' saved so the Finally block can undo any change the Save call makes to them.
        oMethod.IsReadOnly = False

        oMethod.Name = sNewName


        Try

            ' Runs before Save so child parameters are written out with the method; this step is
            ' not undone afterwards.
            oMethod.SetChildsParameters()

            ' The third argument is the opposite of bProfileCustom, so a custom duplicate is saved
            ' with False there.
            oMethod.Save(sNewMethodFile, True, Not bProfileCustom, False)

        Finally

            ' Runs even if Save throws, so the source method never keeps the temporary name or
            ' flags.
            oMethod.Name = sOldName
            oMethod.FileName = sOldFileName
            oMethod.IsReadOnly = bOldIsReadOnly
            oMethod.IsProfileCustom = bOldIsProfileCustom

        End Try

        oNewMethod = New CITSMethod()
        ' Loading from the file rather than copying the object means the new method reflects
        ' exactly what was written.
        oNewMethod.Load(sNewMethodFile)
        oNewMethod.IsReadOnly = False

        If bCompile Then

            If oNewMethod.Compile(True, sErrors) = False Then

                MsgBox("Method '" + sNewName + "' failed to compile: " + sErrors, MsgBoxStyle.Information, "Save As Failure")
                Return Nothing

            End If

        End If

        ' Removes any auto simulation results already stored under the new name, for both values
        ' of the second flag.
        If bDeleteAutoResults Then
            'deleting the simulations results
            CEquity.DeleteSimulationAutoResults(oNewMethod.Name, False, False)
            CEquity.DeleteSimulationAutoResults(oNewMethod.Name, True, False)

        End If

        Return oNewMethod

    End Function

    ''' <summary>
    ''' Makes an in-memory deep copy by saving the method to a stream and loading that text into a
    ''' new ITS-type method with the given name. No file is touched, so the copy can be changed
    ''' freely, as cmdSave_Click does.
    ''' </summary>
    Private Function CloneMethod(ByVal oMethod As CITSMethod, ByVal sMethodName As String) As CITSMethod

        Dim oNewMethod As CITSMethod

        Using ms As New System.IO.MemoryStream()

            Using sw As New System.IO.StreamWriter(ms)

                'saving the method
                oMethod.Save(sw, True, True)

                sw.Flush()
                ' The writer leaves the stream positioned at its end; without rewinding, the
                ' reader would get nothing to load.
                ms.Position = 0

                'Reading the string wich created the object
                Using sr As New System.IO.StreamReader(ms)

                    oNewMethod = New CITSMethod(sMethodName, CITSMethod.enuITSMethodType.enuITS)
                    oNewMethod.Load(sr)

                End Using

            End Using

        End Using

        Return oNewMethod

    End Function

    ' % STOP
    ' % START -----------------
    Private Sub tabMethod_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabMethod.Selecting

        If tdbMarketStateParameters.EditActive Then tdbMarketStateParameters.EditActive = False
        If tdbFilterParameters.EditActive Then tdbFilterParameters.EditActive = False
        If tdbRankerParameters.EditActive Then tdbRankerParameters.EditActive = False
        If tdbRankers.EditActive Then tdbRankers.EditActive = False
        If tdbSimMethodParameters.EditActive Then tdbSimMethodParameters.EditActive = False
        If tdbAllocationParameters.EditActive Then tdbAllocationParameters.EditActive = False

    End Sub

    ' % STOP
    ' % START -----------------
    Private Sub moGridMarketState_SelectionChanged() Handles moGridMarketState.SelectionChanged
        Dim sMarketState As String
        Dim oBaseState As CITSMarketState
        Dim nRow As Integer

        ' Lets other code block this handler while it rebinds or reselects the market-state grid.
        If mbDisableMarketStateSelectionChanged Then Exit Sub

        ' With no selection or a multi-row selection, the controls keep their previous state's
        ' values.
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        nRow = tdbMarketState.SelectedRows(0)
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oBaseState = moMethod.GetMarketState(sMarketState)

        ' Set before any control is changed, so their CheckedChanged and TextChanged handlers
        ' return early instead of writing to the state being loaded.
        mbMarketStateSelectionChanging = True

        ' Any optimization method other than exhaustive or incremental is shown as bisection.
        If oBaseState.OptimizationMethod = CITSMarketState.enuITSOptimizationMethod.enuExhaustive Then

            optOptimizationExhaustive.Checked = True

        ElseIf oBaseState.OptimizationMethod = CITSMarketState.enuITSOptimizationMethod.enuIncremental Then

            optOptimizationIncremental.Checked = True

        Else

            optOptimizationBisection.Checked = True

        End If

        ' The state stores convergence as a fraction and the control shows a percentage, e.g. 0.05
        ' becomes 5.
        numConvergencePerc.Value = oBaseState.BisectionConvergencePerc * 100

        chkCloseAllTradesWhenLeavingMS.Checked = oBaseState.CloseAllTradesWhenLeaving

        chkCloseAllTradesWhenEnteringMS.Checked = oBaseState.CloseAllTradesWhenEntering

        chkCountOpenPositions.Checked = oBaseState.CountOpenPositions

        txtMarketStateSymbol.Text = oBaseState.Symbol

        txtMarketStateCondition.Text = oBaseState.Formula

        ' Anything other than the PortSim setting or all profile strategies falls to the "select
        ' strategies" option.
        If oBaseState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuPortSimSettings Then

            optUsePortSimStrategiesSetting.Checked = True

        ElseIf oBaseState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuAllStrategies Then

            optUseAllProfileStrategies.Checked = True

        Else

            optSelectMarketStateStrategies.Checked = True

        End If

        chkOptimizeStrategiesSelection.Checked = oBaseState.OptimizeStrategies

        If oBaseState.SymbolsMethod = CITSMarketState.enuITSSymbolsMethod.enuPortSimSettings Then

            optUsePortSimSymbolsSetting.Checked = True

        Else

            optSelectMarketStateSymbols.Checked = True

        End If

        mdtMarketStateParameters = LoadMarketStateParameterData(oBaseState)
        mdvMarketStateParameters = New DataView(mdtMarketStateParameters)
        mdvMarketStateParameters.Sort = "ParameterName"

        tdbMarketStateParameters.SetDataBinding(mdvMarketStateParameters, "")

        moGridMarketStateParameters.SelectRow(0)
        moGridMarketStateParameters_SelectionChanged()

        mdtFilter = LoadFilterData(oBaseState)
        mdvFilter = New DataView(mdtFilter)
        mdvFilter.Sort = "Filter"

        tdbFilters.SetDataBinding(mdvFilter, "")

        moGridFilter.SelectRow(0)

        moGridFilter_SelectionChanged()

        ' Without a ranker, the checkbox keeps whatever value the previously selected state left
        ' in it.
        If oBaseState.UsedRanker IsNot Nothing Then
            chkScaleIndicatorValues.Checked = oBaseState.UsedRanker.ScaleIndicatorValues
        End If

        mdtRanker = LoadSubRankerData(oBaseState)
        mdvRanker = New DataView(mdtRanker)
        mdvRanker.Sort = "Ranker"

        tdbRankers.SetDataBinding(mdvRanker, "")
        moGridRanker.SelectRow(0)
        moGridRanker_SelectionChanged()

        Call LoadSimMethodData(oBaseState)

        mdtAllocationParameters = LoadAllocationParameterData(oBaseState)

        ' Left unsorted so the four allocation rows stay in index order 0 to 3.
        mdvAllocationParameters = New DataView(mdtAllocationParameters)

        tdbAllocationParameters.SetDataBinding(mdvAllocationParameters, "")
        moGridAllocationParameters.SelectRow(0)

        moGridAllocationParameters_SelectionChanged()

        mdtStrategies = LoadStrategiesData(oBaseState)
        mdvStrategies = New DataView(mdtStrategies)
        mdvStrategies.Sort = "Strategy"

        tdbStrategies.SetDataBinding(mdvStrategies, "")

        mdtSymbols = LoadSymbolsData(oBaseState)
        mdvSymbols = New DataView(mdtSymbols)

        tdbSymbols.SetDataBinding(mdvSymbols, "")

        ' Cleared before selecting the strategies row, so only that step runs with write-back
        ' enabled again.
        mbMarketStateSelectionChanging = False

        moGridStrategies.SelectRow(0)

    End Sub
    ' % STOP
    ' % START -----------------
    Private Sub chkCountOpenPositions_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCountOpenPositions.CheckedChanged
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim nRow As Integer

        ' Also skips the update during form initialization, and tolerates a missing state, which
        ' the sibling handlers do not.
        If mbUIInitilization Then Exit Sub

        If mbMarketStateSelectionChanging Then Exit Sub

        ' Uses the grid's current row rather than SelectedRows.
        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        If oMarketState Is Nothing Then Exit Sub

        oMarketState.CountOpenPositions = chkCountOpenPositions.Checked

    End Sub

    ' % STOP
    ' % START -----------------
    Private Sub moGridMarketStateParameters_SelectionChanged() Handles moGridMarketStateParameters.SelectionChanged

    End Sub

    ' % STOP
    ' % START -----------------
    Private Sub tdbMarketStatesParameters_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbMarketStateParameters.AfterColUpdate
        Dim sMarketState As String
        Dim nRow As Integer
        Dim oMarketState As CITSMarketState
        Dim sParameter As String

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))
        oMarketState = moMethod.GetMarketState(sMarketState)

        nRow = tdbMarketStateParameters.Row
        sParameter = CStr(tdbMarketStateParameters.Columns("ParameterName").CellValue(nRow))

        For n As Integer = 0 To oMarketState.NumFormulaParameters - 1

            If oMarketState.FormulaParameter(n) = sParameter Then

                oMarketState.FormulaParameterOptimize(n) = CBool(tdbMarketStateParameters.Columns("Optimize").CellValue(nRow))
                oMarketState.FormulaParameterMinValue(n) = CSng(tdbMarketStateParameters.Columns("Min").CellValue(nRow))
                oMarketState.FormulaParameterMaxValue(n) = CSng(tdbMarketStateParameters.Columns("Max").CellValue(nRow))
                oMarketState.FormulaParameterIncValue(n) = CSng(tdbMarketStateParameters.Columns("Increment").CellValue(nRow))
                oMarketState.FormulaParameterFixedValue(n) = CSng(tdbMarketStateParameters.Columns("Default").CellValue(nRow))

                Exit For

            End If

        Next

        'To save values also to parameters list
        moMethod.SetMarketStateParameterValues(sMarketState, sParameter, CBool(tdbMarketStateParameters.Columns("Optimize").CellValue(nRow)), _
                      CSng(tdbMarketStateParameters.Columns("Min").CellValue(nRow)), CSng(tdbMarketStateParameters.Columns("Max").CellValue(nRow)), _
                      CSng(tdbMarketStateParameters.Columns("Increment").CellValue(nRow)), CSng(tdbMarketStateParameters.Columns("Default").CellValue(nRow)))


    End Sub

    ''' <summary>
    ''' Writes the formula on every keystroke, so the state always holds the text as typed.
    ''' </summary>
    Private Sub txtMarketStateCondition_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarketStateCondition.TextChanged
        If mbMarketStateSelectionChanging Then Exit Sub
        Call SaveMarketStateCondition()
    End Sub

    Private Sub txtMarketStateSymbol_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarketStateSymbol.TextChanged
        If mbMarketStateSelectionChanging Then Exit Sub
        Call SaveMarketStateSymbol()
    End Sub

    ' % STOP
    ' % START -----------------
    Private Sub chkCloseAllTradesWhenLeavingMS_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCloseAllTradesWhenLeavingMS.CheckedChanged
        Dim sMarketState As String
        Dim nRow As Integer
        Dim oMarketState As CITSMarketState

        If mbMarketStateSelectionChanging Then Exit Sub

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        oMarketState.CloseAllTradesWhenLeaving = chkCloseAllTradesWhenLeavingMS.Checked


    End Sub

    ' % STOP
    ' % START -----------------
    Private Sub chkCloseAllTradesWhenEnteringMS_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCloseAllTradesWhenEnteringMS.CheckedChanged
        Dim sMarketState As String
        Dim nRow As Integer
        Dim oMarketState As CITSMarketState

        If mbMarketStateSelectionChanging Then Exit Sub

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        oMarketState.CloseAllTradesWhenEntering = chkCloseAllTradesWhenEnteringMS.Checked

    End Sub

    ''' <summary>
    ''' Looks up the state from the grid's current row; it assumes the row names an existing state.
    ''' </summary>
    Private Sub SaveMarketStateCondition()
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim nRow As Integer

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        oMarketState.Formula = txtMarketStateCondition.Text

    End Sub

    Private Sub SaveMarketStateSymbol()
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim nRow As Integer

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        oMarketState.Symbol = txtMarketStateSymbol.Text

        ' Keeps the grid's Symbol column in step with the state; the row index works because
        ' tdbMarketState is bound directly to mdtMarketState.
        mdtMarketState.Rows(nRow).Item("Symbol") = oMarketState.Symbol

    End Sub

    ' % STOP

    ' % START -----------------
    Private Sub cmdMarketStateDeleteFormulaParamater_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMarketStateDeleteFormulaParamater.Click
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim nRow As Integer
        Dim sParameter As String

        ' Exactly one market state and one parameter must be selected, or the click does nothing.
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub
        If tdbMarketStateParameters.SelectedRows.Count <> 1 Then Exit Sub

        If mdtMarketStateParameters.Rows.Count = 0 Then Exit Sub

        nRow = tdbMarketState.SelectedRows(0)
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        nRow = tdbMarketStateParameters.SelectedRows(0)
        sParameter = CStr(tdbMarketStateParameters.Columns("ParameterName").CellValue(nRow))

        oMarketState.DeleteFormulaParameter(sParameter)

        ' The state's parameter list is rebuilt first, then the method's, so the method-level list
        ' no longer carries the deleted name.
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()


        ' Reloads the whole editor on the same market-state row so every grid reflects the
        ' removal.
        Call Initialize(tdbMarketState.SelectedRows(0))

    End Sub

    Private Sub cmdMarketStateAddFormulaParamater_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMarketStateAddFormulaParamater.Click
        Dim nRow As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sParameter As String
        Dim nNewRow As Integer

        sParameter = InputBox("Enter the new parameter name", "Add Parameter", "")

        If sParameter.Trim.Length = 0 Then
            Exit Sub
        End If

        ' The name must pass the .NET identifier check, since it appears inside formulas.
        If Not CIDE.IsValidNETName(sParameter) Then
            MessageBox.Show("The name you entered for this parameter is not valid. The name should start with a letter or '_',  and only letters, digits and '_' are allowed.")
            Exit Sub

        End If

        nRow = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nRow))

        oMarketState = moMethod.GetMarketState(sMarketState)

        ' FindFormulaParameter returns a negative index when the name is absent, so a non-negative
        ' result means a duplicate.
        If Not oMarketState.FindFormulaParameter(sParameter) < 0 Then

            MsgBox("Parameter '" & sParameter & "' already exists!")
            Exit Sub

        End If

        ' The new parameter starts with the fixed initial values passed here, and the user edits
        ' them in the grid afterwards.
        oMarketState.AddFormulaParameter(sParameter, False, 3, 23, 5, 11)

        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()

        Call Initialize(tdbMarketState.SelectedRows(0))

        ' Find searches the DataView by its sort key, ParameterName, and gives the view row of the
        ' new parameter so it can be selected and scrolled into view.
        nNewRow = mdvMarketStateParameters.Find(sParameter)
        moGridMarketStateParameters.ClearRowSelections()
        moGridMarketStateParameters.SelectRow(nNewRow)
        moGridMarketStateParameters.MoveSelectedRowIntoView(nNewRow)

    End Sub


End Class
