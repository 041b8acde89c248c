Imports System.Data
Imports CallaRo.modLocalize
Imports PelviLix.modAITypes

''' <summary>
''' The inputs list of the AI blocks' forms (NN Score, its analysis, GA genes and data filters): a
''' grid of the inputs (formula, condition, symbol, timeframe, side, type, tolerance, required and,
''' with statistics, the side's disabled flag and use counts), with Add, Edit, Delete, Copy and
''' Paste (Remove in the analysis). A change raises AddNewInput; while the GA has trained rules an
''' added, edited or deleted input is also raised (AddInput, EditInput, DeleteInputs) so that its
''' rules follow, and pasting over all inputs raises DeleteKBs. GetValues hands back the inputs
''' numbered 1 to Count. In no folder of this part: written for this project from its callers.
''' </summary>
Public Class ctlAIEditor
    Inherits CallaRo.ctlBase

    Public Event SelectedInputChanged()
    Public Event RemoveListOfInputs()
    Public Event EditInput(ByVal nInput As Integer, ByVal tInput As TypeInput, ByVal nSignalNew As enuAISignalType)
    Public Event AddNewInput(ByVal bSetDirtyFlag As Boolean)
    Public Event DeleteKBs(ByVal bDeleteSamples As Boolean, ByVal bDeleteRules As Boolean)
    Public Event AddInput(ByVal anInputs() As TypeInput)
    Public Event DeleteInputs(ByVal anDeleteInput() As Integer)

    Friend WithEvents tdbAIEditor As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToDeleteRows = False}
    Friend WithEvents cmdAdd As New Button With {.AutoSize = True}
    Friend WithEvents cmdEdit As New Button With {.AutoSize = True}
    Friend WithEvents cmdDelete As New Button With {.AutoSize = True}
    Friend WithEvents cmdCopy As New Button With {.AutoSize = True}
    Friend WithEvents cmdPaste As New Button With {.AutoSize = True}
    Friend WithEvents cmdRemove As New Button With {.AutoSize = True, .Visible = False}

    ' Inputs copied, for a paste in any editor
    Private Shared mlstClipboard As New List(Of TypeInputCopy)

    Private mcolInputs As New Collection
    Private msProject As String = ""
    Private msBaseName As String = ""
    Private mnAIType As enuAIType
    Private mbFilter As Boolean
    Private mbReadOnly As Boolean
    Private mbTrained As Boolean
    Private mbShowStats As Boolean
    Private mbShowLong As Boolean = True
    Private mbAnalysis As Boolean
    Private mbDynamic As Boolean
    Private mbEnableCopyPaste As Boolean = True
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private mhsGrayed As New HashSet(Of Integer)
    Private mbLoading As Boolean

    Public Sub New()
        MyBase.New()
        Dim oButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        oButtons.Controls.AddRange(New Control() {cmdAdd, cmdEdit, cmdDelete, cmdCopy, cmdPaste, cmdRemove})
        Controls.Add(tdbAIEditor)
        Controls.Add(oButtons)
        Size = New Size(520, 240)
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdAdd.Text = TL("Add...")
        cmdEdit.Text = TL("Edit...")
        cmdDelete.Text = TL("Delete")
        cmdCopy.Text = TL("Copy")
        cmdPaste.Text = TL("Paste")
        cmdRemove.Text = TL("Remove")
    End Sub

#Region " Interface "

    Public Overloads Sub Initialize(ByVal colInputs As Collection, ByVal sProject As String, ByVal sBaseName As String, ByVal bReadOnly As Boolean,
                                    ByVal nAIType As enuAIType, ByVal bFilter As Boolean, ByVal bAnalysis As Boolean, ByVal bShowLong As Boolean,
                                    ByVal bReset As Boolean, ByVal bDynamic As Boolean, ByVal oReserved As Object,
                                    ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Initialize(colInputs, sProject, sBaseName, bReadOnly, nAIType, bFilter, False, bAnalysis, bShowLong, bReset, bDynamic, bAnalysis, oReserved, delAddParam)
    End Sub

    ''' <summary>The GA's genes: bTrained while it has rules, bShowStats for the side's use counts</summary>
    Public Overloads Sub Initialize(ByVal colInputs As Collection, ByVal sProject As String, ByVal sBaseName As String, ByVal bReadOnly As Boolean,
                                    ByVal nAIType As enuAIType, ByVal bFilter As Boolean, ByVal bTrained As Boolean, ByVal bShowStats As Boolean,
                                    ByVal bShowLong As Boolean, ByVal bReset As Boolean, ByVal bDynamic As Boolean, ByVal bAnalysis As Boolean,
                                    ByVal oReserved As Object, ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        msProject = sProject
        msBaseName = sBaseName
        mnAIType = nAIType
        mbFilter = bFilter
        mbReadOnly = bReadOnly OrElse delAddParam IsNot Nothing
        mbTrained = bTrained
        mbShowStats = bShowStats
        mbAnalysis = bAnalysis
        mbDynamic = bDynamic
        mdelAddParam = delAddParam
        cmdRemove.Visible = bAnalysis
        InitData(colInputs, bShowLong)
    End Sub

    ''' <summary>Shows the inputs (in the analysis, those of the side shown)</summary>
    Public Sub InitData(ByVal colInputs As Collection, ByVal bShowLong As Boolean)
        mbShowLong = bShowLong
        mcolInputs = New Collection
        If colInputs IsNot Nothing Then
            For Each tInput As TypeInput In colInputs
                mcolInputs.Add(tInput)
            Next
        End If
        mhsGrayed.Clear()
        LoadGrid()
    End Sub

    Public Sub GetValues(ByRef colInputs As Collection)
        colInputs = New Collection
        For nInput As Integer = 1 To mcolInputs.Count
            Dim tInput As TypeInput = CType(mcolInputs(nInput), TypeInput)
            tInput.nNumber = nInput
            colInputs.Add(tInput)
        Next
    End Sub

    ''' <summary>The numbers (1 to Count) of the inputs selected; whether a binary or a text (symbol, group) input is among them</summary>
    Public Function GetSelection(ByRef bBooleanSelected As Boolean, ByRef bTextSelected As Boolean) As Integer()
        Dim lstInputs As New List(Of Integer)
        bBooleanSelected = False
        bTextSelected = False
        For n As Integer = 0 To tdbAIEditor.SelectedRows.Count - 1
            Dim nInput As Integer = InputOfRow(tdbAIEditor.SelectedRows(n))
            If nInput < 1 Then Continue For
            lstInputs.Add(nInput)
            Dim tInput As TypeInput = CType(mcolInputs(nInput), TypeInput)
            If tInput.nType = enuAIMeasurementType.enuBinary Then bBooleanSelected = True
            If tInput.nType = enuAIMeasurementType.enuSymbol OrElse tInput.nType = enuAIMeasurementType.enuGroup Then bTextSelected = True
        Next
        lstInputs.Sort()
        Return lstInputs.ToArray
    End Function

    ''' <summary>How many inputs are frequency domains</summary>
    Public Function GetNumFDs() As Integer
        Dim nCount As Integer = 0
        For Each tInput As TypeInput In mcolInputs
            If tInput.bFrequencyDomain Then nCount += 1
        Next
        Return nCount
    End Function

    Public Property EnableCopyPaste() As Boolean
        Get
            Return mbEnableCopyPaste
        End Get
        Set(ByVal value As Boolean)
            mbEnableCopyPaste = value
            UpdateButtons()
        End Set
    End Property

    ''' <summary>Shows the inputs (numbers) a removal would take in gray</summary>
    Public Sub GrayOutInputs(ByVal anInputList() As Integer)
        mhsGrayed.Clear()
        If anInputList IsNot Nothing Then mhsGrayed.UnionWith(anInputList)
        ColorRows()
    End Sub

    ''' <summary>Takes the inputs off the side shown: an input of both sides keeps the other one</summary>
    Public Sub RemoveInputs(ByVal anInputList() As Integer, ByVal bShowLong As Boolean)
        If anInputList Is Nothing Then Return
        Dim colInputs As New Collection
        For nInput As Integer = 1 To mcolInputs.Count
            Dim tInput As TypeInput = CType(mcolInputs(nInput), TypeInput)
            If Array.IndexOf(anInputList, nInput) >= 0 Then
                If tInput.nSignal <> enuAISignalType.enuBoth Then Continue For
                tInput.nSignal = If(bShowLong, enuAISignalType.enuShort, enuAISignalType.enuLong)
            End If
            colInputs.Add(tInput)
        Next
        mcolInputs = colInputs
        LoadGrid()
    End Sub

    ''' <summary>Adds inputs given by formula (bClear first takes all inputs away)</summary>
    Public Sub AddInputs(ByVal aoInputs() As TypeInputCopy, ByVal bClear As Boolean, ByVal bSetDirtyFlag As Boolean)
        If aoInputs Is Nothing OrElse aoInputs.Length = 0 Then Return
        If bClear Then
            If mbTrained AndAlso mcolInputs.Count > 0 Then RaiseEvent DeleteKBs(True, True)
            mcolInputs = New Collection
        End If
        Dim lstNew As New List(Of TypeInput)
        For Each oCopy As TypeInputCopy In aoInputs
            Dim tInput As TypeInput = FromCopy(oCopy)
            tInput.nNumber = mcolInputs.Count + 1
            mcolInputs.Add(tInput)
            lstNew.Add(tInput)
        Next
        LoadGrid()
        If mbTrained AndAlso Not bClear Then RaiseEvent AddInput(lstNew.ToArray)
        RaiseEvent AddNewInput(bSetDirtyFlag)
    End Sub

#End Region

#Region " Grid "

    Private Sub LoadGrid()
        mbLoading = True
        Dim dtView As New DataTable
        dtView.Columns.Add("Index", GetType(Integer))
        dtView.Columns.Add("#", GetType(Integer))
        dtView.Columns.Add(TL("Input"), GetType(String))
        If mnAIType = enuAIType.enuAIConsensus Then dtView.Columns.Add(TL("Condition"), GetType(String))
        dtView.Columns.Add(TL("Symbol"), GetType(String))
        dtView.Columns.Add(TL("Timeframe"), GetType(String))
        If Not mbFilter Then dtView.Columns.Add(TL("Signals"), GetType(String))
        dtView.Columns.Add(TL("Type"), GetType(String))
        If mnAIType = enuAIType.enuGeneticAlgorithm Then
            dtView.Columns.Add(TL("Tolerance"), GetType(Integer))
            dtView.Columns.Add(TL("Required"), GetType(Boolean))
        End If
        If mbShowStats Then
            dtView.Columns.Add(TL("Disabled"), GetType(Boolean))
            dtView.Columns.Add(TL("Iterations"), GetType(Integer))
            dtView.Columns.Add(TL("Used"), GetType(Integer))
            dtView.Columns.Add(TL("Removed"), GetType(Integer))
            dtView.Columns.Add(TL("Delta Fitness"), GetType(Double))
        End If
        For nInput As Integer = 1 To mcolInputs.Count
            Dim tInput As TypeInput = CType(mcolInputs(nInput), TypeInput)
            If mbAnalysis AndAlso tInput.nSignal = If(mbShowLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then Continue For
            Dim oRow As DataRow = dtView.NewRow
            oRow("Index") = nInput
            oRow("#") = nInput
            oRow(TL("Input")) = tInput.sFormula
            If dtView.Columns.Contains(TL("Condition")) Then oRow(TL("Condition")) = tInput.sCondition
            oRow(TL("Symbol")) = tInput.sSymbol
            oRow(TL("Timeframe")) = TimeframeText(tInput.nTimeframe)
            If dtView.Columns.Contains(TL("Signals")) Then oRow(TL("Signals")) = SignalText(tInput.nSignal)
            oRow(TL("Type")) = TypeText(tInput.nType)
            If mnAIType = enuAIType.enuGeneticAlgorithm Then
                oRow(TL("Tolerance")) = tInput.nTolerance
                oRow(TL("Required")) = tInput.bRequired
            End If
            If mbShowStats Then
                oRow(TL("Disabled")) = If(mbShowLong, tInput.bDisabledLong, tInput.bDisabledShort)
                oRow(TL("Iterations")) = If(mbShowLong, tInput.nIterationsLong, tInput.nIterationsShort)
                oRow(TL("Used")) = If(mbShowLong, tInput.nUsedLong, tInput.nUsedShort)
                oRow(TL("Removed")) = If(mbShowLong, tInput.nRemovedLong, tInput.nRemovedShort)
                oRow(TL("Delta Fitness")) = If(mbShowLong, tInput.dDeltaFitnessLong, tInput.dDeltaFitnessShort)
            End If
            dtView.Rows.Add(oRow)
        Next
        tdbAIEditor.DataSource = dtView
        If tdbAIEditor.ColumnCount > 0 Then CType(tdbAIEditor, DataGridView).Columns(0).Visible = False
        mbLoading = False
        ColorRows()
        UpdateButtons()
    End Sub

    Private Function InputOfRow(ByVal nRow As Integer) As Integer
        Dim dtView As DataTable = TryCast(tdbAIEditor.DataSource, DataTable)
        If dtView Is Nothing OrElse nRow < 0 OrElse nRow >= dtView.Rows.Count Then Return -1
        Return CInt(dtView.Rows(nRow)("Index"))
    End Function

    Private Sub ColorRows()
        For nRow As Integer = 0 To tdbAIEditor.RowCount - 1
            CType(tdbAIEditor, DataGridView).Rows(nRow).DefaultCellStyle.ForeColor = If(mhsGrayed.Contains(InputOfRow(nRow)), Color.Gray, SystemColors.WindowText)
        Next
    End Sub

    Private Sub UpdateButtons()
        Dim bEdit As Boolean = Not mbReadOnly AndAlso Not mbAnalysis
        cmdAdd.Enabled = bEdit
        cmdEdit.Enabled = bEdit
        cmdDelete.Enabled = bEdit
        cmdCopy.Visible = mbEnableCopyPaste
        cmdPaste.Visible = mbEnableCopyPaste
        cmdPaste.Enabled = bEdit AndAlso mlstClipboard.Count > 0
    End Sub

    Private Function TimeframeText(ByVal nTimeframe As Integer) As String
        If nTimeframe = 0 Then Return TL("Current")
        Return TL("Current") & If(nTimeframe > 0, " + ", " - ") & Math.Abs(nTimeframe)
    End Function

    Private Shared ReadOnly masSignals() As String = {"Longs and Shorts", "Longs", "Shorts"}
    Private Shared ReadOnly manTypes() As enuAIMeasurementType = {enuAIMeasurementType.enuBinary, enuAIMeasurementType.enuTrinary, enuAIMeasurementType.enuContinuous,
        enuAIMeasurementType.enuSymbol, enuAIMeasurementType.enuGroup, enuAIMeasurementType.enuFilter, enuAIMeasurementType.AIPercent, enuAIMeasurementType.AIDollarIndex}
    Private Shared ReadOnly masTypes() As String = {"Boolean", "Signal", "Value", "Symbol", "Group", "Filter", "Percent", "Dollar Index"}

    Private Function SignalText(ByVal nSignal As enuAISignalType) As String
        Return TL(masSignals(Math.Max(0, Math.Min(2, CInt(nSignal)))))
    End Function

    Private Function TypeText(ByVal nType As enuAIMeasurementType) As String
        Dim nIndex As Integer = Array.IndexOf(manTypes, nType)
        Return If(nIndex < 0, "", TL(masTypes(nIndex)))
    End Function

    Private Sub tdbAIEditor_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tdbAIEditor.SelectionChanged
        If Not mbLoading Then RaiseEvent SelectedInputChanged()
    End Sub

    Private Sub tdbAIEditor_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles tdbAIEditor.CellDoubleClick
        If cmdEdit.Enabled AndAlso e.RowIndex >= 0 Then cmdEdit.PerformClick()
    End Sub

#End Region

#Region " Buttons "

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        Dim tInput As New TypeInput
        tInput.tBinSettings.Initialize()
        tInput.nType = If(mbFilter, enuAIMeasurementType.enuFilter, enuAIMeasurementType.enuContinuous)
        tInput.nTolerance = If(mnAIType = enuAIType.enuGeneticAlgorithm, 0, -1)
        tInput.nIndexSystemMeas = -1
        tInput.bDynamic = mbDynamic
        If Not EditDialog(tInput) Then Return
        tInput.nNumber = mcolInputs.Count + 1
        mcolInputs.Add(tInput)
        LoadGrid()
        If mbTrained Then RaiseEvent AddInput(New TypeInput() {tInput})
        RaiseEvent AddNewInput(True)
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        Dim bBoolean, bText As Boolean
        Dim anSelected() As Integer = GetSelection(bBoolean, bText)
        If anSelected.Length <> 1 Then
            MsgBox(TL("Select one input to edit!"), MsgBoxStyle.Exclamation)
            Return
        End If
        Dim nInput As Integer = anSelected(0)
        Dim tInput As TypeInput = CType(mcolInputs(nInput), TypeInput)
        If Not EditDialog(tInput) Then Return
        If mbTrained Then RaiseEvent EditInput(nInput, tInput, tInput.nSignal)
        ReplaceInput(nInput, tInput)
        LoadGrid()
        RaiseEvent AddNewInput(True)
    End Sub

    Private Sub ReplaceInput(ByVal nInput As Integer, ByVal tInput As TypeInput)
        Dim colInputs As New Collection
        For n As Integer = 1 To mcolInputs.Count
            colInputs.Add(If(n = nInput, tInput, mcolInputs(n)))
        Next
        mcolInputs = colInputs
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim bBoolean, bText As Boolean
        Dim anSelected() As Integer = GetSelection(bBoolean, bText)
        If anSelected.Length = 0 Then Return
        If MsgBox(TL("Delete the selected inputs?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return
        If mbTrained Then RaiseEvent DeleteInputs(anSelected)
        Dim colInputs As New Collection
        For n As Integer = 1 To mcolInputs.Count
            If Array.IndexOf(anSelected, n) < 0 Then colInputs.Add(mcolInputs(n))
        Next
        mcolInputs = colInputs
        LoadGrid()
        RaiseEvent AddNewInput(True)
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Dim bBoolean, bText As Boolean
        Dim anSelected() As Integer = GetSelection(bBoolean, bText)
        If anSelected.Length = 0 Then Return
        mlstClipboard = New List(Of TypeInputCopy)
        For Each nInput As Integer In anSelected
            mlstClipboard.Add(ToCopy(CType(mcolInputs(nInput), TypeInput)))
        Next
        UpdateButtons()
    End Sub

    Private Sub cmdPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPaste.Click
        AddInputs(mlstClipboard.ToArray, False, True)
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
        RaiseEvent RemoveListOfInputs()
    End Sub

    Private Shared Function ToCopy(ByVal tInput As TypeInput) As TypeInputCopy
        Dim oCopy As New TypeInputCopy
        With oCopy
            .sFormula = tInput.sFormula
            .sCondition = tInput.sCondition
            .sSymbol = tInput.sSymbol
            .nTimeframe = tInput.nTimeframe
            .bDynamic = tInput.bDynamic
            .nTolerance = tInput.nTolerance
            .nSignal = tInput.nSignal
            .nType = tInput.nType
            .bRequired = tInput.bRequired
            .nIndexSystemMeas = tInput.nIndexSystemMeas
            If tInput.oSystem IsNot Nothing Then
                If gcolAllSystems IsNot Nothing AndAlso gcolAllSystems.Contains(tInput.oSystem.ShortName) Then .sProgID = CStr(gcolAllSystems(tInput.oSystem.ShortName))
                ReDim .afParameters(tInput.oSystem.NumParameters - 1)
                For n As Integer = 0 To tInput.oSystem.NumParameters - 1
                    .afParameters(n) = tInput.oSystem.ParameterValue(CShort(n))
                Next
            End If
            .bFrequencyDomain = tInput.bFrequencyDomain
            .sFrequencyDomain = tInput.sFrequencyDomain
            .nFrequencyDomain = tInput.nFrequencyDomain
        End With
        Return oCopy
    End Function

    Private Function FromCopy(ByVal oCopy As TypeInputCopy) As TypeInput
        Dim tInput As New TypeInput
        tInput.tBinSettings.Initialize()
        With tInput
            .sFormula = oCopy.sFormula
            .sCondition = oCopy.sCondition
            .sSymbol = oCopy.sSymbol
            .nTimeframe = oCopy.nTimeframe
            .bDynamic = oCopy.bDynamic
            .nTolerance = oCopy.nTolerance
            .nSignal = oCopy.nSignal
            .nType = oCopy.nType
            .bRequired = oCopy.bRequired
            .nIndexSystemMeas = oCopy.nIndexSystemMeas
            If oCopy.sProgID IsNot Nothing AndAlso oCopy.sProgID.Length > 0 Then
                .oSystem = CVotingEngineLib.CreateSystemObject(oCopy.sProgID)
                If .oSystem IsNot Nothing AndAlso oCopy.afParameters IsNot Nothing Then
                    For n As Integer = 0 To Math.Min(oCopy.afParameters.Length, .oSystem.NumParameters) - 1
                        .oSystem.ParameterValue(CShort(n)) = oCopy.afParameters(n)
                    Next
                End If
            End If
            .bFrequencyDomain = oCopy.bFrequencyDomain
            .sFrequencyDomain = oCopy.sFrequencyDomain
            .nFrequencyDomain = oCopy.nFrequencyDomain
        End With
        Return tInput
    End Function

#End Region

#Region " Input dialog "

    ' One input's settings, edited in a small dialog
    Private Function EditDialog(ByRef tInput As TypeInput) As Boolean
        Using frm As New Form With {.Text = TL("Input"), .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                    .MinimizeBox = False, .MaximizeBox = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
            Dim oLayout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
            Dim txtFormula As New TextBox With {.Width = 320, .Text = tInput.sFormula}
            Dim txtCondition As New TextBox With {.Width = 320, .Text = tInput.sCondition}
            Dim txtSymbol As New TextBox With {.Width = 120, .Text = tInput.sSymbol}
            Dim nudTimeframe As New NumericUpDown With {.Minimum = -10, .Maximum = 10, .Value = Math.Max(-10, Math.Min(10, tInput.nTimeframe))}
            Dim cmbSignal As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            Dim cmbType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
            Dim nudTolerance As New NumericUpDown With {.Minimum = -1, .Maximum = 1000, .Value = Math.Max(-1, tInput.nTolerance)}
            Dim chkRequired As New CheckBox With {.Text = TL("Required"), .Checked = tInput.bRequired, .AutoSize = True}
            Dim chkDynamic As New CheckBox With {.Text = TL("Dynamic"), .Checked = tInput.bDynamic, .AutoSize = True}
            For Each sSignal As String In masSignals
                cmbSignal.Items.Add(TL(sSignal))
            Next
            cmbSignal.SelectedIndex = Math.Max(0, Math.Min(2, CInt(tInput.nSignal)))
            For Each sType As String In masTypes
                cmbType.Items.Add(TL(sType))
            Next
            cmbType.SelectedIndex = Math.Max(0, Array.IndexOf(manTypes, tInput.nType))
            AddRow(oLayout, TL("Formula"), txtFormula)
            If mnAIType = enuAIType.enuAIConsensus Then AddRow(oLayout, TL("Condition"), txtCondition)
            AddRow(oLayout, TL("Symbol"), txtSymbol)
            AddRow(oLayout, TL("Timeframe (from the current)"), nudTimeframe)
            If Not mbFilter Then AddRow(oLayout, TL("Signals"), cmbSignal)
            AddRow(oLayout, TL("Type"), cmbType)
            If mnAIType = enuAIType.enuGeneticAlgorithm Then
                AddRow(oLayout, TL("Tolerance"), nudTolerance)
                AddRow(oLayout, "", chkRequired)
            End If
            AddRow(oLayout, "", chkDynamic)
            Dim cmdOK As New Button With {.Text = TL("OK"), .DialogResult = DialogResult.OK}
            Dim cmdCancel As New Button With {.Text = TL("Cancel"), .DialogResult = DialogResult.Cancel}
            Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}
            oButtons.Controls.AddRange(New Control() {cmdOK, cmdCancel})
            AddRow(oLayout, "", oButtons)
            frm.Controls.Add(oLayout)
            frm.AcceptButton = cmdOK
            frm.CancelButton = cmdCancel
            Do
                If frm.ShowDialog(Me) <> DialogResult.OK Then Return False
                If txtFormula.Text.Trim.Length > 0 OrElse manTypes(cmbType.SelectedIndex) = enuAIMeasurementType.enuSymbol OrElse manTypes(cmbType.SelectedIndex) = enuAIMeasurementType.enuGroup Then Exit Do
                MsgBox(TL("Enter the input's formula!"), MsgBoxStyle.Exclamation)
            Loop
            tInput.sFormula = txtFormula.Text.Trim
            tInput.sCondition = txtCondition.Text.Trim
            tInput.sSymbol = txtSymbol.Text.Trim
            tInput.nTimeframe = CInt(nudTimeframe.Value)
            tInput.nSignal = CType(If(mbFilter, 0, cmbSignal.SelectedIndex), enuAISignalType)
            tInput.nType = manTypes(cmbType.SelectedIndex)
            If mnAIType = enuAIType.enuGeneticAlgorithm Then
                tInput.nTolerance = CInt(nudTolerance.Value)
                tInput.bRequired = chkRequired.Checked
            End If
            tInput.bDynamic = chkDynamic.Checked
            Return True
        End Using
    End Function

    Private Shared Sub AddRow(ByVal oLayout As TableLayoutPanel, ByVal sLabel As String, ByVal oControl As Control)
        oLayout.Controls.Add(New Label With {.Text = sLabel, .AutoSize = True, .Anchor = AnchorStyles.Left})
        oLayout.Controls.Add(oControl)
    End Sub

#End Region

End Class
