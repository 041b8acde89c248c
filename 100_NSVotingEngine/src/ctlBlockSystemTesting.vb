' Edits a set of trading systems and their parameters, together with the symbol, relative
' timeframe, higher-timeframe method, signal direction and optimization settings. Initialize must
' run first. It stores the caller's systems and parameters DataTables, binds them through
' DataViews to two grids, restores grid layout from an ini section keyed by the unique ID, and
' fills the option controls. GetValues later reads the settings back, and Terminate saves the grid
' layout. Selecting a system filters the parameters view by the Name column and mirrors the
' system's Enabled, Optimize and Force flags into the checkboxes. Duplicate, Delete and Defaults
' change the shared DataTables directly, while a strategy-finder delegate, when supplied, turns
' grid edits and option clicks into parameter registrations.
Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports PelviLix
Imports CALMEVIA

Friend Class ctlBlockSystemTesting
    Inherits CallaRo.ctlBase

#Region "Class variables"
    ''' <summary> What timeframe changed has occurred (if any). </summary>
    Public Event TimeframeChanged(ByVal nNewTimeframs As Integer)
    ''' <summary> Advanced control to optimize settings. </summary>
    Private WithEvents ctlOptimization As New ctlOptimizationMetrics
    ''' <summary> Delegate to the strategy finder adding parameters. </summary>
    Public mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary> Files with the names and ID. </summary>
    Private mdtSystems As DataTable
    ''' <summary>
    ''' View over mdtSystems that InitData binds to tdbSystems; button handlers build their own
    ''' views so that filtering for lookups does not change what this grid shows.
    ''' </summary>
    Private mdvSystems As DataView
    ''' <summary> Files with the parameters .</summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' View bound to tdbParameters. DisplayParameters, ResetParameters and DeleteSystem all rewrite
    ''' its RowFilter, so the parameters grid shows whichever filter was set last.
    ''' </summary>
    Private mdvParameters As DataView
    ''' <summary> Path to the .ini file. </summary>
    Private msPath As String
    ''' <summary> Unique ID of the parent block or learning approach. </summary>
    Private msUniqueID As String
    ''' <summary> The displayed timeframe. </summary>
    Private mnTimeFrame As Integer
    ''' <summary> True is the higher timeframes are dynamically calculated through GetHigherTF. </summary>
    Private mbHigherTimeframesFromOutside As Boolean
#End Region

#Region "Grids"
    ''' <summary> Grid containing the systems. </summary>
    Private WithEvents moGridSystems As CGrid
    ''' <summary> Grid containing the parameters of the selected system.</summary>
    Private WithEvents moGridParameters As CGrid
#End Region

#Region "Control sizes"
    ''' <summary> True if the confirmation is shown. </summary>
    Private mbConfirmationDisplay As Boolean
#End Region

    ''' <summary>
    ''' Set in Initialize after the grids are loaded. InitTimeFrame only touches the
    ''' higher-timeframe options while this is True.
    ''' </summary>
    Private mbEnableAlignTimeframes As Boolean

#Region "Execution steps management"
    Protected Overrides Sub InitializeNSComponents()
        ' Sizes the optimization control from the placeholder label lblctlOptimization. Initialize
        ' repeats this after it moves the label upward.
        ctlOptimization.SetControlSize(lblctlOptimization)
    End Sub
#End Region

#Region "Localization"
    Protected Overrides Sub TranslateForm()
        Me.fraConfirmation.Text = TL("Symbol && Timeframe")
        Me.fraParameters.Text = TL("Parameters")
        Me.lblSymbol.Text = TL("Symbol:")
        Me.lblTimeFrame.Text = TL("Timeframe:")
        Me.cmdDuplicate.Text = TL("D&uplicate")
        Me.cmdDelete.Text = TL("D&elete")
        Me.cmdDefault.Text = TL("&Defaults")
        Me.chkEnable.Text = TL("&Enable")
        Me.chkForce.Text = TL("&Force")
        Me.chkOptimize.Text = TL("O&ptimize")

        ' The caption depends on mbConfirmationDisplay, so this must run after Initialize has
        ' stored that flag.
        If mbConfirmationDisplay Then
            Me.fraEnterTrades.Text = TL("Type of signals to generate to confirm with")
        Else
            Me.fraEnterTrades.Text = TL("Type of signals to generate")
        End If
        Me.optEnterBoth.Text = TL("&Both")
        Me.optEnterLongs.Text = TL("L&ongs")
        Me.optEnterShorts.Text = TL("S&horts")

        ToolTip1.SetToolTip(Me.cmdDuplicate, TL("Duplicate the selected system."))
        ToolTip1.SetToolTip(Me.cmdDelete, TL("Delete the selected system."))
        ToolTip1.SetToolTip(Me.cmdDefault, TL("Reset the parameters to the default values."))
        ToolTip1.SetToolTip(Me.chkEnable, TL("Enable the selected systems."))
        ToolTip1.SetToolTip(Me.chkForce, TL("Force the selected systems."))
        ToolTip1.SetToolTip(Me.chkOptimize, TL("Optimize the selected systems."))
        ToolTip1.SetToolTip(Me.txtSymbol, TL("Specific symbol to analyze, or blank to analyze the current symbol."))
        ToolTip1.SetToolTip(Me.txtTimeFrame, TL("Relative timeframe to analyze."))
        ToolTip1.SetToolTip(Me.cmdAdvanced, TL("Edit advanced settings."))

        If mbConfirmationDisplay Then
            ToolTip1.SetToolTip(Me.optEnterBoth, TL("Generate both long and short signals to confirm with."))
            ToolTip1.SetToolTip(Me.optEnterLongs, TL("Generate only long signals to confirm with."))
            ToolTip1.SetToolTip(Me.optEnterShorts, TL("Generate only short signals to confirm with."))
        Else
            ' In strategy-finder mode each tooltip also shows the matching enumAcceptableSignals
            ' value converted with CStr.
            If mdelAddParam IsNot Nothing Then
                ToolTip1.SetToolTip(Me.optEnterBoth, TL("Generate both long and short signals (" & CStr(CSignalsBase.enumAcceptableSignals.DoubleSide) & ")."))
                ToolTip1.SetToolTip(Me.optEnterLongs, TL("Generate long signals only (" & CStr(CSignalsBase.enumAcceptableSignals.LongsOnly) & ")."))
                ToolTip1.SetToolTip(Me.optEnterShorts, TL("Generate short signals only (" & CStr(CSignalsBase.enumAcceptableSignals.ShortsOnly) & ")."))
            Else
                ToolTip1.SetToolTip(Me.optEnterBoth, TL("Generate both long and short signals."))
                ToolTip1.SetToolTip(Me.optEnterLongs, TL("Generate long signals only."))
                ToolTip1.SetToolTip(Me.optEnterShorts, TL("Generate short signals only."))
            End If

        End If
    End Sub
#End Region

#Region "Events"
    Private Sub chkEnable_Click(sender As Object, e As EventArgs) Handles chkEnable.Click
        ' Hands the checkbox state to CGrid.SetFields with tdbSystems, the Name key column and the
        ' Enabled field of mdtSystems, so the current grid selection decides which system rows
        ' receive it.
        CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Enabled", chkEnable.Checked)
    End Sub

    'sets variables for grid, so parameters window can mirror selected system's state(checked or unchecked)
    Private Sub chkForce_Click(sender As Object, e As EventArgs) Handles chkForce.Click
        ' Same pattern as chkEnable_Click, applied to the Force field.
        CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Force", chkForce.Checked)
    End Sub


    Private Sub chkOptimize_Click(sender As Object, e As EventArgs) Handles chkOptimize.Click
        ' Same pattern, applied to the Optimize field.
        CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Optimize", chkOptimize.Checked)
    End Sub

    Private Sub cmdAdvanced_Click(sender As Object, e As EventArgs) Handles cmdAdvanced.Click
        ' The dialog starts from the current symbol text and timeframe. On OK, GetValues
        ' overwrites mnTimeFrame ByRef before the label and options are refreshed.
        Dim frmST As New frmSymbolTimeframe
        Dim sSymbol As String
        frmST.Initialize(Me.txtSymbol.Text, mnTimeFrame)
        If frmST.ShowDialog = DialogResult.OK Then
            frmST.GetValues(sSymbol, mnTimeFrame)
            Me.txtSymbol.Text = sSymbol
            ' Passing True enforces the checks, so choosing a positive relative timeframe here
            ' switches the method to Align higher timeframes. Listeners are told about the change
            ' only after the UI is updated.
            InitTimeFrame(mnTimeFrame, True)
            RaiseEvent TimeframeChanged(mnTimeFrame)
        End If
        ' The dialog is disposed whether it returned OK or not.
        frmST.Dispose()
    End Sub

    Private Sub cmdDefault_Click(sender As Object, e As EventArgs) Handles cmdDefault.Click
        Dim nRow As Integer
        Dim sSystemBaseName As String
        Dim bDoReset As MsgBoxResult
        Dim sName As String

        ' Defaults, Delete and Duplicate all require exactly one selected system row; zero or
        ' several rows only produce a message.
        If (Me.tdbSystems.SelectedRows.Count > 1) Then
            MsgBox(TL("Select only 1 system, which you want to reset to default values."), MsgBoxStyle.OkOnly, TL("Too many systems selected"))
        ElseIf (Me.tdbSystems.SelectedRows.Count = 0) Then
            MsgBox(TL("Select a system, which you want to reset to default values."), MsgBoxStyle.OkOnly, TL("No system selected"))
        Else

            ' SelectedRows holds grid row indexes. With one row selected, index 0 is that row.
            nRow = tdbSystems.SelectedRows.Item(0)
            sSystemBaseName = Me.tdbSystems.Columns("SystemBaseName").CellValue(nRow)
            sName = Me.tdbSystems.Columns("Name").CellValue(nRow)
            ' Only Yes resets the parameters; No and Cancel leave them as they are.
            bDoReset = MsgBox(TL("Do you want to reset the parameters for system '%1' to its default values?", sName), MsgBoxStyle.YesNoCancel, TL("Reset to default?"))

            If bDoReset = MsgBoxResult.Yes Then
                ResetParameters(sName, sSystemBaseName)
            End If
        End If
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Dim nRow As Integer
        Dim sSystemBaseName As String
        Dim nUsage As DataView
        Dim bDoDelete As MsgBoxResult
        Dim sName As String

        If (Me.tdbSystems.SelectedRows.Count > 1) Then
            MsgBox(TL("Select only 1 system, which you want to delete."), MsgBoxStyle.OkOnly, TL("Too many systems selected"))
        ElseIf (Me.tdbSystems.SelectedRows.Count = 0) Then
            MsgBox(TL("Select a system, which you want to delete."), MsgBoxStyle.OkOnly, TL("No system selected"))
        Else
            nRow = tdbSystems.SelectedRows.Item(0)
            sSystemBaseName = tdbSystems.Columns("SystemBaseName").CellValue(nRow)
            sName = tdbSystems.Columns("Name").CellValue(nRow)

            ' A separate view is used so that this filter leaves mdvSystems, and therefore the
            ' grid, unchanged.
            nUsage = New DataView(mdtSystems)
            ' Counts the system rows whose System column equals the selected base name. For
            ' example, with copies "RSI" and "RSI:1" the count is 2 and deletion may go ahead;
            ' with only one copy it is refused.
            nUsage.RowFilter = "System = '" & SQLFixup(sSystemBaseName) & "'"

            If nUsage.Count <= 1 Then
                MsgBox(TL("The system cannot be deleted. At least one copy of each system needs to exist." & _
                          "\n\nYou can disable the system though."), MsgBoxStyle.OkOnly, _
                       TL("Can't delete system"))
            Else
                bDoDelete = MsgBox(TL("Do you want to delete system '%1'?", sName), _
                                   MsgBoxStyle.YesNoCancel, TL("Delete system?"))
                If bDoDelete = MsgBoxResult.Yes Then
                    DeleteSystem(sName, sSystemBaseName)
                    ' After the row is removed, the first row is selected and the parameters
                    ' filter is rebuilt for it.
                    Me.moGridSystems.SelectRow(0)
                    DisplayParameters()
                End If
            End If
        End If
    End Sub

    Private Sub cmdDuplicate_Click(sender As Object, e As EventArgs) Handles cmdDuplicate.Click
        Dim nRow As Integer
        Dim sSystemBaseName As String
        Dim sSystem As String
        Dim sDescription As String
        Dim nDescription As Integer
        Dim sQuestion As String
        Dim sNewName As String
        Dim nUsage As DataView
        Dim bEnabled As Boolean

        If (Me.tdbSystems.SelectedRows.Count > 1) Then
            MsgBox(TL("Select only 1 system, which you would to duplicate."), MsgBoxStyle.OkOnly, TL("Too many systems selected"))
        ElseIf (Me.tdbSystems.SelectedRows.Count = 0) Then
            MsgBox(TL("Select a system, which you would to delete."), MsgBoxStyle.OkOnly, TL("No system selected"))
        Else
            nRow = tdbSystems.SelectedRows.Item(0)

            sSystemBaseName = tdbSystems.Columns("SystemBaseName").CellValue(nRow)
            bEnabled = tdbSystems.Columns("Enabled").CellValue(nRow)
            sSystem = tdbSystems.Columns("Name").CellValue(nRow)
            sDescription = tdbSystems.Columns("Description").CellValue(nRow)
            ' nDescription starts at 0, so the first name tried is the base name itself with no
            ' suffix.
            nUsage = New DataView(mdtSystems)

            ' Tries names until one is unused. With base name "RSI", the loop tests "RSI", then
            ' "RSI:1", then "RSI:2"; if the first two already exist, sNewName ends as "RSI:2". The
            ' counter is incremented after each test, so the suffix used is the value before the
            ' increment.
            Do
                sNewName = sSystemBaseName & CStr(IIf(nDescription > 0, ":" & nDescription, ""))
                nUsage.RowFilter = "Name = '" & SQLFixup(sNewName) & "'"
                nDescription = nDescription + 1
            Loop While nUsage.Count > 0

            ' Offers the source system's description as the default text. An empty or all-blank
            ' answer, including Cancel, aborts the duplication.
            sQuestion = InputBox(TL("Enter a description for the new system %1.", sNewName), TL("Description for %1", sNewName), sDescription)
            If Len(Trim(sQuestion)) = 0 Then
                Exit Sub
            Else
                DuplicateSystem(sSystem, sNewName, sQuestion)
                ' Selects the grid's last row and then refreshes the parameters filter for
                ' whatever row that selection produced.
                Me.moGridSystems.SelectRow(Me.tdbSystems.RowCount - 1)
                DisplayParameters()
            End If
        End If
    End Sub

    ''' <summary>
    ''' True while Initialize sets the option controls, so that the forming-bar warning is not shown
    ''' for values set by code.
    ''' </summary>
    Private mbUISetProgrammatic As Boolean
    Private Sub optUseFormingBar_CheckedChanged(sender As Object, e As EventArgs) Handles optFormingBar.CheckedChanged
        If mbUISetProgrammatic Then Return
        If Not optFormingBar.Checked Then Return
        ' Warns only when the user picks the forming bar while the relative timeframe is positive.
        ' At timeframe 0 or below the choice is silent.
        If mnTimeFrame > 0 Then
            MsgBox(TL("Forming bar option with a higher timeframe should not be used for strategy testing."), MsgBoxStyle.Exclamation, msUniqueID & " " & TL("Block"))
        End If
    End Sub

    Private Sub moGridSystems_SelectionChanged() Handles moGridSystems.SelectionChanged
        DisplayParameters()
    End Sub

    ''' <summary>
    ''' Any change in the systems grid refreshes the three checkboxes from the selected row.
    ''' </summary>
    Private Sub tdbSystems_Change(sender As Object, e As EventArgs) Handles tdbSystems.Change
        GetFlags()
    End Sub

    Private Sub tdbSystems_HeadClick(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSystems.HeadClick
        Me.moGridSystems.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' Without a delegate, the typed text is validated against the DataTable column type and
    ''' reverted to the old value when invalid. With a delegate, every edit is cancelled. A click on
    ''' the Enabled column instead registers that system's Enabled flag as a PlotOption parameter,
    ''' using the array Nothing, Nothing, system name, "Enabled".
    ''' </summary>
    Private Sub tdbSystems_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbSystems.BeforeColUpdate
        Dim sKey As String
        sKey = e.Column.DataColumn.DataField

        If mdelAddParam Is Nothing Then
            If Not CGrid.ValidateGridData(e, mdtSystems.Columns(sKey).DataType, tdbSystems.Columns(e.ColIndex).Text) Then
                tdbSystems.Columns(e.ColIndex).Text = e.OldValue
            End If
        Else
            e.Cancel = True
            Dim sSystem As String
            If StrComp(e.Column.Name, "Enabled", vbTextCompare) = 0 Then
                sSystem = Me.tdbSystems.Columns("Name").Text
                mdelAddParam(New String() {Nothing, Nothing, sSystem, "Enabled"}, enuFieldType.PlotOption, True, -1, 0, 1)
            End If
        End If
    End Sub

    Private Sub tdbParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Dim sKey As String
        sKey = e.Column.DataColumn.DataField

        If mdelAddParam Is Nothing Then
            If Not CGrid.ValidateGridData(e, mdtParameters.Columns(sKey).DataType, tdbParameters.Columns(e.ColIndex).Text) Then
                tdbParameters.Columns(e.ColIndex).Text = e.OldValue
            End If
        Else
            ' In strategy-finder mode parameter cells can never be edited directly; parameters are
            ' registered through MouseUp instead.
            e.Cancel = True
        End If
    End Sub


#Region "Strategy finder"
    ''' <summary>
    ''' Acts only in strategy-finder mode with exactly one system selected. A click on a parameter
    ''' row registers that parameter's DefaultValue as a ParameterValue entry for the selected
    ''' system.
    ''' </summary>
    Private Sub tdbParameters_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tdbParameters.MouseUp
        If mdelAddParam Is Nothing Then Return
        If Not (tdbSystems.SelectedRows.Count = 1) Then Return

        Dim nx As Integer
        Dim nRow As Integer
        Dim sSystem As String
        Dim sParameter As String

        nRow = tdbSystems.SelectedRows.Item(0)
        sSystem = Me.tdbSystems.Columns("Name").CellValue(nRow)
        ' RowContaining gives a negative value when the click is not over a data row, and such
        ' clicks are ignored.
        nx = tdbParameters.RowContaining(e.Y)
        If nx < 0 Then Return
        ' The Parameter value is read from the grid's current Row; nx only decides whether the
        ' click landed on a row.
        sParameter = Me.tdbParameters.Columns("Parameter").CellValue(tdbParameters.Row)
        mdelAddParam(New String() {Nothing, Nothing, sSystem, sParameter, "DefaultValue"}, enuFieldType.ParameterValue, False, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' One handler serves all three direction options. Without a delegate, a clicked option that is
    ''' still unchecked is checked, and the other two are cleared. For example, clicking an
    ''' unchecked Longs gives Longs = Not False AndAlso True = True, and Shorts = x AndAlso False =
    ''' False. With a delegate, the click instead registers SignalDirection with the three enum
    ''' values.
    ''' </summary>
    Private Sub optEnterBoth_Click(sender As Object, e As EventArgs) Handles optEnterLongs.Click, optEnterBoth.Click, optEnterShorts.Click
        If mdelAddParam Is Nothing Then
            If Not CType(sender, RadioButton).Checked Then
                optEnterLongs.Checked = Not optEnterLongs.Checked AndAlso sender Is optEnterLongs
                optEnterShorts.Checked = Not optEnterShorts.Checked AndAlso sender Is optEnterShorts
                optEnterBoth.Checked = Not optEnterBoth.Checked AndAlso sender Is optEnterBoth
            End If
        Else
            mdelAddParam(New String() {Nothing, Nothing, "SignalDirection"}, enuFieldType.FixedParameterValue, True, CSignalsBase.enumAcceptableSignals.LongsOnly, CSignalsBase.enumAcceptableSignals.DoubleSide, CSignalsBase.enumAcceptableSignals.ShortsOnly)
        End If
    End Sub

#End Region

#End Region

#Region "Initialization"
    Public Sub Terminate()
        ' Layout is saved only when both the ini path and the unique ID are non-empty, so a
        ' control that was never initialized writes nothing.
        If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
            Dim nIni As New CIni(msPath, msUniqueID)
            CGrid.SaveGrid(nIni, Me.tdbSystems)
            CGrid.SaveGrid(nIni, Me.tdbParameters)
            nIni.Dispose()
        End If
        ' Drops the delegate so the control no longer calls back into the strategy finder.
        mdelAddParam = Nothing
    End Sub

    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, _
                          ByVal bConfirmationDisplay As Boolean, ByVal dtSystems As DataTable, _
                          ByVal dtParameters As DataTable, ByVal sSymbol As String, _
                          ByVal nTimeFrame As Integer, ByVal bEnableAlignTimeframes As Boolean, ByVal bHigherTimeframesFromOutside As Boolean, _
                          ByVal nHigherTimeframesMethod As enuHigherTimeframesMethod, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, _
                          ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As enuCalculationType, _
                          ByVal nAcceptableSignals As CSignalsBase.enumAcceptableSignals, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' The fields are stored before any grid or translation work, because InitData,
        ' TranslateForm and DisplayParameters read mdelAddParam, mbConfirmationDisplay and
        ' msUniqueID.
        mdelAddParam = delAddParam
        msPath = sPath
        mbConfirmationDisplay = bConfirmationDisplay
        msUniqueID = sUniqueID
        mdtSystems = dtSystems
        mdtParameters = dtParameters
        txtSymbol.Text = sSymbol
        mnTimeFrame = nTimeFrame
        mbHigherTimeframesFromOutside = bHigherTimeframesFromOutside

        ' The hand cursor marks the controls whose clicks register strategy-finder parameters.
        If mdelAddParam IsNot Nothing Then
            tdbSystems.Cursor = Cursors.Hand
            tdbParameters.Cursor = Cursors.Hand
            optEnterLongs.Cursor = Cursors.Hand
            optEnterShorts.Cursor = Cursors.Hand
            optEnterBoth.Cursor = Cursors.Hand
        End If

        mbUISetProgrammatic = True

        ' InitGrids must run first, because it creates moGridSystems, which InitData then uses to
        ' select row 0.
        Call InitGrids(sPath, bConfirmationDisplay)
        Call InitData(bConfirmationDisplay)
        Call ctlOptimization.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, mdelAddParam)
        ' Translation runs only after mbConfirmationDisplay and mdelAddParam are set, because both
        ' choose captions and tooltips.
        Call TranslateForm()

        mbEnableAlignTimeframes = bEnableAlignTimeframes
        If bEnableAlignTimeframes Then
            ' Each option is checked only when the stored method matches it.
            optAlignHigherTimeframes.Checked = nHigherTimeframesMethod = enuHigherTimeframesMethod.AlignHigherTimeframes
            optUsePreviousFullBar.Checked = nHigherTimeframesMethod = enuHigherTimeframesMethod.UsePreviousFullBar
            optFormingBar.Checked = nHigherTimeframesMethod = enuHigherTimeframesMethod.UseFormingBar
        Else
            ' When alignment is not offered, the Symbol & Timeframe frame is shortened to end just
            ' above the higher-timeframes frame. The optimization placeholder and the signals
            ' frame are moved up 5 pixels apart, and all three method options end unchecked, so
            ' GetValues reports UseFormingBar.
            optFormingBar.Checked = True
            Me.fraConfirmation.Height = fraHigherTimeframes.Top + 5
            lblctlOptimization.Top = Me.fraConfirmation.Top + Me.fraConfirmation.Height + 5
            ctlOptimization.SetControlSize(lblctlOptimization)
            Me.fraEnterTrades.Top = lblctlOptimization.Top + lblctlOptimization.Height + 5
            optAlignHigherTimeframes.Checked = False
            optUsePreviousFullBar.Checked = False
            optFormingBar.Checked = False
        End If
        Me.fraHigherTimeframes.Visible = bEnableAlignTimeframes

        ' Checks are not enforced here, so the stored method survives unless its option has to be
        ' disabled for the timeframe.
        InitTimeFrame(nTimeFrame, False)

        ' Force is hidden in confirmation display, and Optimize moves into its place.
        chkForce.Visible = (Not bConfirmationDisplay)

        If bConfirmationDisplay Then
            chkOptimize.Left = chkForce.Left
        End If

        If Not goSecurity.AuthorizedRunAdvancedStrategies() Then
            cmdAdvanced.Enabled = False
        End If

        ' Any other value leaves the direction options as they were.
        Select Case nAcceptableSignals
            Case CSignalsBase.enumAcceptableSignals.DoubleSide
                optEnterBoth.Checked = True
            Case CSignalsBase.enumAcceptableSignals.LongsOnly
                optEnterLongs.Checked = True
            Case CSignalsBase.enumAcceptableSignals.ShortsOnly
                optEnterShorts.Checked = True
        End Select

        ' In strategy-finder mode every control that would change the data directly is disabled;
        ' changes go through the delegate instead.
        If Not mdelAddParam Is Nothing Then
            chkEnable.Enabled = False
            chkForce.Enabled = False
            chkOptimize.Enabled = False
            cmdDelete.Enabled = False
            cmdDuplicate.Enabled = False
            cmdDefault.Enabled = False
            fraConfirmation.Enabled = False
            ctlOptimization.Enabled = False
        End If

        ' From here on, option changes count as user actions again.
        mbUISetProgrammatic = False
    End Sub

    ''' <summary>
    ''' Builds the timeframe label from a relative value: 0 gives "Current", 2 gives "Current +2",
    ''' and -1 gives "Current -1", because the number carries its own minus sign.
    ''' </summary>
    Private Sub InitTimeFrame(ByVal nTimeFrame As Integer, ByVal bEnforceChecks As Boolean)
        If nTimeFrame = 0 Then
            txtTimeFrame.Text = TL("Current")
        ElseIf nTimeFrame > 0 Then
            txtTimeFrame.Text = TL("Current +%1", nTimeFrame)
        Else
            txtTimeFrame.Text = TL("Current %1", nTimeFrame)
        End If
        If mbEnableAlignTimeframes Then UpdateTimeframesMethodUI(bEnforceChecks)
    End Sub

    Private Sub UpdateTimeframesMethodUI(ByVal bEnforceChecks As Boolean)
        ' The align and previous-full-bar methods are offered only for a positive relative
        ' timeframe, or when higher timeframes are computed from outside.
        Dim bEnabled As Boolean = mnTimeFrame > 0 OrElse mbHigherTimeframesFromOutside
        optAlignHigherTimeframes.Enabled = bEnabled
        optUsePreviousFullBar.Enabled = bEnabled
        ' When those methods become unavailable, the forming bar is selected. For example, moving
        ' from timeframe 2 to 0 with Align checked switches to Forming bar, and no warning appears
        ' because mnTimeFrame is not positive. With enforcement and a positive timeframe, Align is
        ' chosen instead.
        If Not bEnabled AndAlso (optAlignHigherTimeframes.Checked OrElse optUsePreviousFullBar.Checked) Then
            optFormingBar.Checked = True
        ElseIf bEnforceChecks AndAlso mnTimeFrame > 0 Then
            optAlignHigherTimeframes.Checked = True ' Enforce usage of higher timeframe.
        End If
    End Sub

    ''' <summary>
    ''' Restores saved grid layout from the ini section for msUniqueID. The two arrays are the
    ''' column widths passed to LoadGrid, one array per grid.
    ''' </summary>
    Private Sub InitGrids(ByVal sPath As String, ByVal bConfirmationDisplay As Boolean)
        Dim nIni As New CIni(sPath, msUniqueID)
        Dim nColsNormal() As Integer = {42, 42, 42, 55, 1, 40}
        Dim nColsTesting() As Integer = {130, 32, 32, 32, 32, 40}
        CGrid.InitGrid(tdbSystems)
        CGrid.InitGrid(tdbParameters)
        CGrid.LoadGrid(nIni, tdbSystems, nColsNormal)
        CGrid.LoadGrid(nIni, tdbParameters, nColsTesting)
        nIni.Dispose()

        ' The systems grid allows extended multi-selection, so the checkboxes can act on several
        ' systems; the parameters grid uses simple selection.
        moGridSystems = New CGrid(tdbSystems, CGrid.enuMultiSelect.Extended, True)
        moGridParameters = New CGrid(tdbParameters, CGrid.enuMultiSelect.Simple, False)

        ' Name and Description are locked. SystemBaseName is hidden, yet the button handlers still
        ' read it through Columns.
        Me.tdbSystems.Splits(0).DisplayColumns("Name").Locked = True
        Me.tdbSystems.Splits(0).DisplayColumns("Description").Locked = True
        Me.tdbSystems.Splits(0).DisplayColumns("SystemBaseName").Visible = False
        Me.tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True
        Me.tdbSystems.Splits(0).DisplayColumns("Force").Visible = (Not bConfirmationDisplay)

    End Sub

    Private Sub InitData(ByVal bConfirmationDisplay As Boolean)

        mdvSystems = New DataView(mdtSystems)
        Me.tdbSystems.SetDataBinding(mdvSystems, "", True)
        ' In confirmation display the Enabled column is given a descending sort direction as well
        ' as the ascending one on Name.
        If bConfirmationDisplay Then Me.tdbSystems.Splits(0).DisplayColumns("Enabled").DataColumn.SortDirection = SortDirEnum.Descending
        Me.tdbSystems.Splits(0).DisplayColumns("Name").DataColumn.SortDirection = SortDirEnum.Ascending

        mdvParameters = New DataView(mdtParameters)
        Me.tdbParameters.SetDataBinding(mdvParameters, "", True)

        ' Selecting the first row makes a system current as soon as the grids are bound.
        Call moGridSystems.SelectRow(0)

    End Sub

    ''' <summary>
    ''' oStopNBar and oStopNPP are passed ByVal as objects, and ctlOptimization.GetValues receives
    ''' them along with the ByRef values.
    ''' </summary>
    Public Sub GetValues(ByRef sSymbol As String, ByRef nTimeFrame As Integer, _
                         ByRef nHigherTimeframesMethod As enuHigherTimeframesMethod, _
                         ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, _
                         ByRef bReversingSignals As Boolean, _
                         ByRef nOptimizeBy As enuCalculationType, ByRef nAcceptableSignals As CSignalsBase.enumAcceptableSignals)
        ' A blank symbol is returned as an empty string after trimming.
        sSymbol = Trim(txtSymbol.Text)
        nTimeFrame = mnTimeFrame
        ' Align takes precedence over previous full bar. When neither is checked, including when
        ' alignment is disabled and all options are clear, UseFormingBar is returned.
        If optAlignHigherTimeframes.Checked Then
            nHigherTimeframesMethod = enuHigherTimeframesMethod.AlignHigherTimeframes
        ElseIf optUsePreviousFullBar.Checked Then
            nHigherTimeframesMethod = enuHigherTimeframesMethod.UsePreviousFullBar
        Else
            nHigherTimeframesMethod = enuHigherTimeframesMethod.UseFormingBar
        End If
        ctlOptimization.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)

        ' The first checked option wins; with none checked the result defaults to DoubleSide.
        Select Case True
            Case optEnterBoth.Checked : nAcceptableSignals = CSignalsBase.enumAcceptableSignals.DoubleSide
            Case optEnterLongs.Checked : nAcceptableSignals = CSignalsBase.enumAcceptableSignals.LongsOnly
            Case optEnterShorts.Checked : nAcceptableSignals = CSignalsBase.enumAcceptableSignals.ShortsOnly
            Case Else
                nAcceptableSignals = CSignalsBase.enumAcceptableSignals.DoubleSide
        End Select

    End Sub

    ''' <summary>
    ''' Validation is delegated entirely to the optimization control.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        Return ctlOptimization.ValidateInput
    End Function

#End Region

#Region "Helper functions"

    ''' <summary>
    ''' Exits until Initialize has stored the unique ID. With exactly one system selected, the
    ''' parameters view shows that system's rows. Otherwise the filter Name='' applies, which only
    ''' matches rows with an empty name. Defaults is enabled only for a single selection outside
    ''' strategy-finder mode.
    ''' </summary>
    Private Sub DisplayParameters()
        Dim nRow As Integer

        If Len(msUniqueID) = 0 Then Exit Sub

        If (Me.tdbSystems.SelectedRows.Count = 1) Then
            nRow = tdbSystems.SelectedRows.Item(0)
            mdvParameters.RowFilter = "Name='" & SQLFixup(tdbSystems.Columns("Name").CellText(nRow)) & "'"
            GetFlags()
        Else
            mdvParameters.RowFilter = "Name=''"
        End If
        Me.cmdDefault.Enabled = Me.tdbSystems.SelectedRows.Count = 1 AndAlso mdelAddParam Is Nothing

    End Sub

    ''' <summary>
    ''' Copies the flags of the first selected row into the checkboxes. It does so only when that
    ''' index is inside the grid's row range and the row is visible; otherwise the checkboxes keep
    ''' their last state. Cell text is converted with CBool.
    ''' </summary>
    Private Sub GetFlags()
        Dim nRow As Integer

        If Me.tdbSystems.SelectedRows.Count > 0 Then
            nRow = tdbSystems.SelectedRows.Item(0)
            If (nRow >= 0 And nRow < Me.tdbSystems.Splits(0).Rows.Count) Then
                If (Me.tdbSystems.Splits(0).Rows(nRow).Visible) Then
                    chkEnable.Checked = CBool(tdbSystems.Columns("Enabled").CellText(nRow))
                    chkOptimize.Checked = CBool(tdbSystems.Columns("Optimize").CellText(nRow))
                    chkForce.Checked = CBool(tdbSystems.Columns("Force").CellText(nRow))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a system's parameter rows from a fresh system object. The object is found through
    ''' the base name in gcolAllSystems. Parameters of type FixedPricePercentage or NSBContext are
    ''' skipped, and Parameter stores the original index nP, so the stored indexes can have gaps.
    ''' The parameters view is left filtered on sName.
    ''' </summary>
    Private Sub ResetParameters(ByVal sName As String, ByVal sSystemBaseName As String)
        Dim sSystem As String
        Dim nNewRow As DataRowView
        Dim nPlottableSystem As CSystemBase
        Dim nP As Integer

        sSystem = modSDK.gcolAllSystems.Item(sSystemBaseName)
        nPlottableSystem = CVotingEngineLib.CreateSystemObject(sSystem)

        mdvParameters.RowFilter = "Name='" & SQLFixup(sName) & "'"
        ' Deleting index 0 repeatedly works because each deleted row drops out of the filtered
        ' view and the count shrinks.
        While (mdvParameters.Count > 0)
            mdvParameters(0).Delete()
        End While
        For nP = 0 To nPlottableSystem.NumParameters - 1
            If Not nPlottableSystem.ParameterType(nP) = enuParamType.FixedPricePercentage And _
                Not nPlottableSystem.ParameterType(nP) = enuParamType.NSBContext Then
                nNewRow = mdvParameters.AddNew()
                nNewRow.Item("Name") = sName
                nNewRow.Item("Parameter") = nP
                nNewRow.Item("ParameterName") = nPlottableSystem.ParameterName(nP)
                nNewRow.Item("Optimize") = nPlottableSystem.ParameterOptimized(nP)
                nNewRow.Item("MinValue") = nPlottableSystem.ParameterMinValue(nP)
                nNewRow.Item("MaxValue") = nPlottableSystem.ParameterMaxValue(nP)
                nNewRow.Item("Increment") = nPlottableSystem.ParameterIncrementValue(nP)
                nNewRow.Item("DefaultValue") = nPlottableSystem.ParameterFixedValue(nP)
                nNewRow.EndEdit()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The system row and its parameters are removed only when exactly one system row has this
    ''' Name; a missing or duplicated name changes nothing.
    ''' </summary>
    Private Sub DeleteSystem(ByVal sName As String, ByVal sSystemBaseName As String)
        Dim nToRemove As DataView

        nToRemove = New DataView(mdtSystems)

        nToRemove.RowFilter = "Name = '" & SQLFixup(sName) & "'"
        If nToRemove.Count = 1 Then
            nToRemove.Item(0).Delete()

            ' Also leaves the parameters view filtered on the deleted name, which then shows no
            ' rows until DisplayParameters resets it.
            mdvParameters.RowFilter = "Name = '" & SQLFixup(sName) & "'"
            While mdvParameters.Count > 0
                mdvParameters.Delete(0)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Copies the header row and every parameter row of system sName under sNewName. Values are
    ''' read from Item(0) of the filtered header view, the source row, while the new row is still
    ''' being edited.
    ''' </summary>
    Private Sub DuplicateSystem(ByVal sName As String, ByVal sNewName As String, ByVal sNewDescription As String)
        Dim nToDuplicateHeader As DataView
        Dim nToDuplicateParameters As DataView
        Dim nNewHeader As DataRowView
        Dim nNewParameter As DataRowView
        Dim nP As Integer

        nToDuplicateHeader = New DataView(mdtSystems)
        nToDuplicateParameters = New DataView(mdtParameters)

        nToDuplicateHeader.RowFilter = "[Name] = '" & SQLFixup(sName) & "'"
        nNewHeader = nToDuplicateHeader.AddNew()
        nNewHeader.Item("Name") = sNewName
        nNewHeader.Item("System") = nToDuplicateHeader.Item(0).Item("System")
        nNewHeader.Item("Description") = sNewDescription
        nNewHeader.Item("Enabled") = nToDuplicateHeader.Item(0).Item("Enabled")
        nNewHeader.Item("Optimize") = nToDuplicateHeader.Item(0).Item("Optimize")
        nNewHeader.Item("Force") = nToDuplicateHeader.Item(0).Item("Force")
        nNewHeader.EndEdit()

        nToDuplicateParameters.RowFilter = "[Name] = '" & SQLFixup(sName) & "'"
        ' The loop bound is fixed at the start, and each new row is appended after the originals,
        ' so only the original parameter rows are copied, each exactly once.
        For nP = 0 To nToDuplicateParameters.Count - 1
            nNewParameter = nToDuplicateParameters.AddNew()
            nNewParameter.Item("Name") = sNewName
            nNewParameter.Item("Parameter") = nToDuplicateParameters.Item(nP).Item("Parameter")
            nNewParameter.Item("ParameterName") = nToDuplicateParameters.Item(nP).Item("ParameterName")
            nNewParameter.Item("Optimize") = nToDuplicateParameters.Item(nP).Item("Optimize")
            nNewParameter.Item("MinValue") = nToDuplicateParameters.Item(nP).Item("MinValue")
            nNewParameter.Item("MaxValue") = nToDuplicateParameters.Item(nP).Item("MaxValue")
            nNewParameter.Item("Increment") = nToDuplicateParameters.Item(nP).Item("Increment")
            nNewParameter.Item("DefaultValue") = nToDuplicateParameters.Item(nP).Item("DefaultValue")
            nNewParameter.EndEdit()
        Next
    End Sub

#End Region

End Class
