' Hosts a formula editor dialog in which a formula is typed or assembled from building blocks and
' quick-insert operator buttons, with optional timeframe, trading-session and symbol settings.
' Callers run one of the Initialize overloads, which all end in the two-argument one, and then
' react to the events raised by the OK, Apply, Cancel, Save and library buttons. Each event
' carries a FormulaBuilderEventArgs snapshot of the current form state. msAppliedFormulaText is
' the last applied text. The Apply button's enabled state and the close prompt are both judged
' against it. Checkbox and toolbox settings are read from an INI file in Initialize and written
' back on closing.
Option Explicit On

Imports System.ComponentModel
Imports CallaRo.modLocalize
Imports Editor.Document
Imports PelviLix
Imports PelviLix.modAppUtils
Imports Editor
Imports DorleRix

Public Class frmFormulaBuilder

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses for DocumentChanged and Changed attach once
    ''' AddEditorControl assigns the instance.
    ''' </summary>
    Private WithEvents txtTechnicalFormulaIDE As TextEditorControl

#Region "Member variables"

    Private mnDeactiveFlag As Integer = 0

    ''' <summary>
    ''' The baseline text treated as already applied. The FormulaText setter, OK and Apply update
    ''' it, and DocumentChanged and Closing compare the editor against it.
    ''' </summary>
    Private msAppliedFormulaText As String = ""
    Private msDescription As String = ""

    ''' <summary>
    ''' Set by edits, inserts and a changed symbol, and cleared at the end of Initialize. It is
    ''' passed to every event but never cleared on Apply or OK.
    ''' </summary>
    Private mbIsDirty As Boolean
    ''' <summary>
    ''' When True, Closing skips the apply prompt. Cancel sets it, and callers can set it through
    ''' SkipMessageOnClose.
    ''' </summary>
    Private mbCloseNoMessage As Boolean

    ''' <summary>
    ''' Held for callers only; nothing in this form reads it.
    ''' </summary>
    Private mbLongCondition As Boolean

    ''' <summary>
    ''' Shared by the form's own settings and by ctlBuildingBlocks, which both load from and save to
    ''' this path.
    ''' </summary>
    Private msINI_PATH As String = UserAppPath & "\\OT.otd"

    Private msSymbol As String
    ''' <summary>
    ''' Nothing means no timeframe selection. Initialize then hides the settings frame instead of
    ''' filling cmbTimeframe.
    ''' </summary>
    Private moTimeframes As IList(Of CPeriod)
    Private moTimeframe As CPeriod

#End Region

    ''' <summary>
    ''' Builds the editor before any Initialize call, so FormulaText can be set straight after
    ''' construction.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        AddEditorControl()

        'Set up a default timeframe.
        moTimeframe = New CPeriod(CallaRo.enuPeriodicity.BarDaily, 1)

        ' Attached here by AddHandler rather than a Handles clause. It keeps moTimeframe in step
        ' with cmbTimeframe, including the selections Initialize makes.
        AddHandler cmbTimeframe.SelectedIndexChanged, AddressOf cmbTimeframe_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Each of these events is raised with a fresh FormulaBuilderEventArgs built from FormulaText,
    ''' Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly and TradingSession at the
    ''' moment of the click.
    ''' </summary>
    Public Event ApplyButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event OKButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event CancelButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event SaveToLibraryClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event SaveButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event SaveAsButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)

#Region "Public Functions"

    ''' <summary>
    ''' Get/set whether the apply button is enabled or not
    ''' </summary>
    ''' <value>True if the button is enabled, otherwise false.</value>
    ''' <returns>True if the button is enabled, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Property SetApplyButton() As Boolean
        Get
            Return cmdApply.Enabled
        End Get
        Set(ByVal value As Boolean)
            cmdApply.Enabled = value
        End Set
    End Property

    Public Property LongCondition() As Boolean
        Get
            Return mbLongCondition
        End Get
        Set(ByVal value As Boolean)
            mbLongCondition = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the live editor. The setter also moves the baseline, so text set from code
    ''' counts as applied and causes no close prompt.
    ''' </summary>
    Public Property FormulaText() As String
        Get
            Return txtTechnicalFormulaIDE.Text
        End Get
        Set(ByVal Value As String)
            msAppliedFormulaText = Value
            txtTechnicalFormulaIDE.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Writing txtDescription raises TextChanged, which assigns the same text back. The repeated
    ''' assignment changes nothing, so the round trip stops.
    ''' </summary>
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)

            txtDescription.Text = Value
            msDescription = Value

        End Set
    End Property

    Public Property ShowSaveToLibraryButton() As Boolean
        Get
            Return cmdSaveToLibrary.Visible
        End Get
        Set(ByVal Value As Boolean)
            cmdSaveToLibrary.Visible = Value
        End Set
    End Property

    Public Property ShowTimeframes() As Boolean
        Get
            Return cmbTimeframe.Visible
        End Get
        Set(ByVal Value As Boolean)
            cmbTimeframe.Visible = Value
            lblTimeframe.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Hiding moves the timeframe label into the symbol button's spot and puts the combo 10 pixels
    ''' right of the label. With cmdSymbol.Left = 200 and a 60-wide label, the combo lands at 270.
    ''' Showing it again moves nothing back.
    ''' </summary>
    Public Property ShowSymbolButton() As Boolean
        Get
            Return cmdSymbol.Visible
        End Get
        Set(ByVal value As Boolean)
            'set visibility.
            cmdSymbol.Visible = value

            'Adjust position if symbol button is not visible.
            If value = False Then
                lblTimeframe.Left = cmdSymbol.Left
                cmbTimeframe.Left = lblTimeframe.Right + 10
            End If
        End Set
    End Property

    Public Property ShowApplyButton() As Boolean
        Get
            Return cmdApply.Visible
        End Get
        Set(ByVal Value As Boolean)
            cmdApply.Visible = Value
        End Set
    End Property

    Public Property IsDirty() As Boolean
        Get
            Return mbIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mbIsDirty = Value
        End Set
    End Property

    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal value As String)
            msSymbol = value
        End Set
    End Property

    Public Property Timeframe() As CPeriod
        Get
            Return moTimeframe
        End Get
        Set(ByVal value As CPeriod)
            moTimeframe = value
        End Set
    End Property

    ''' <summary>
    ''' Reports the checkbox even while a pre- or post-market option has disabled it.
    ''' </summary>
    Public ReadOnly Property UseCurrentSessionOnly() As Boolean
        Get
            Return chkCurrentSessionOnly.Checked
        End Get
    End Property

    ''' <summary>
    ''' Falls back to RTH whenever neither the pre-market nor the post-market option is checked.
    ''' </summary>
    Public ReadOnly Property TradingSession() As CallaRo.enuTradingSession
        Get
            If optPreMarket.Checked Then
                Return CallaRo.enuTradingSession.PreMarket
            ElseIf optPostMarket.Checked Then
                Return CallaRo.enuTradingSession.PostMarket
            Else
                Return CallaRo.enuTradingSession.RTH
            End If
        End Get
    End Property

    Public Property SkipMessageOnClose() As Boolean
        Get
            Return mbCloseNoMessage
        End Get
        Set(ByVal value As Boolean)
            mbCloseNoMessage = value
        End Set
    End Property

    ''' <summary>
    ''' The timeframe list and current timeframe must be stored before Initialize runs, because
    ''' Initialize builds cmbTimeframe from them. The symbol button is disabled in this mode.
    ''' </summary>
    Public Sub InitializeWithTimeframes(ByVal sFormTitle As String, ByVal sFormulaText As String, ByVal bShowSaveToLibraryButton As Boolean,
                                        ByVal oTimeframes As IList(Of CPeriod), ByVal oCurrentTimeframe As CPeriod, ByVal bUseCurrentSessionOnly As Boolean,
                                        ByVal nMarketSession As CallaRo.enuTradingSession, enuUserType As Editor.Enums.UserType)

        moTimeframes = oTimeframes
        moTimeframe = oCurrentTimeframe

        chkCurrentSessionOnly.Visible = True
        pnlTradingSession.Visible = True

        cmdSymbol.Enabled = False

        chkCurrentSessionOnly.Checked = bUseCurrentSessionOnly
        ' Exactly one option matches a given session value, so only that one ends up checked. Its
        ' CheckedChanged handler then sets whether chkCurrentSessionOnly is enabled.
        optRTH.Checked = (nMarketSession = CallaRo.enuTradingSession.RTH)
        optPreMarket.Checked = (nMarketSession = CallaRo.enuTradingSession.PreMarket)
        optPostMarket.Checked = (nMarketSession = CallaRo.enuTradingSession.PostMarket)

        'Finish up.
        Initialize(sFormTitle, sFormulaText, bShowSaveToLibraryButton, oTimeframes IsNot Nothing, enuUserType)

    End Sub

    ''' <summary>
    ''' Convenience overload: no timeframes and the Beginner user type.
    ''' </summary>
    Public Sub Initialize(ByVal sFormTitle As String, ByVal sFormulaText As String, ByVal bShowSaveToLibraryButton As Boolean)
        Initialize(sFormTitle, sFormulaText, bShowSaveToLibraryButton, False, Editor.Enums.UserType.Beginner)
    End Sub

    ''' <summary>
    ''' Intialize the UI and form for a new formula.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal sFormTitle As String)
        ' Used for a new formula. It leaves the editor text and button visibility as they are and
        ' uses the Advanced user type.
        Initialize(sFormTitle, Editor.Enums.UserType.Advanced)
    End Sub

    Public Sub Initialize(ByVal sFormTitle As String, ByVal sFormulaText As String, ByVal bShowSaveToLibraryButton As Boolean, ByVal bShowTimeframes As Boolean, ByVal enuUserType As Editor.Enums.UserType)

        ' Assigning FormulaText also resets the baseline and can raise the editor's Changed event.
        ' The dirty flag is therefore cleared only at the end of the inner Initialize.
        FormulaText = sFormulaText
        ShowSaveToLibraryButton = bShowSaveToLibraryButton
        ShowTimeframes = bShowTimeframes

        Initialize(sFormTitle, enuUserType)

    End Sub

    ''' <summary>
    ''' All other overloads end here. It restores layout and options, fills the timeframe list or
    ''' collapses the settings area, wires the quick-insert buttons and initializes the
    ''' building-block control.
    ''' </summary>
    Public Sub Initialize(ByVal sFormTitle As String, ByVal enuUserType As Editor.Enums.UserType)

        Dim oINI As New CIni(msINI_PATH, "INI")
        Dim sCategory As String

        oINI.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)

        ' Captured before any move. It is True only while the formula group still sits below the
        ' settings frame, so a repeated call does not shift or grow the groups a second time.
        Dim bOriginalGroupPos As Boolean = grpTechnicalFormula.Top <> fraSettings.Top

        ' Checking these boxes fires their CheckedChanged handlers, which push the values into
        ' ctlBuildingBlocks before its own Initialize below.
        chkLongNames.Checked = oINI.LoadData("FormulaBuilder", "InsertLongNames", False)
        chkInsertParams.Checked = oINI.LoadData("FormulaBuilder", "InsertParams", True)

        chkCodeOnly.Checked = oINI.LoadData("FormulaBuilder", "InsertCodeOnly", False)

        sCategory = oINI.LoadData("FormulaBuilder", "ToolboxCategory", "All")

        Me.Text = sFormTitle
        Description = ""

        'Set up the timeframes if necessary.
        ShowTimeframes = (moTimeframes IsNot Nothing)

        ' Clearing drops any selection. The SelectedIndexChanged handler ignores a Nothing item,
        ' so moTimeframe keeps its value at this point.
        cmbTimeframe.Items.Clear()

        If moTimeframes IsNot Nothing Then

            'Loop through the list of available timeframes.
            For ncount = 0 To moTimeframes.Count - 1

                'Add this timeframe to the selection list.
                cmbTimeframe.Items.Add(New ListItem(moTimeframes(ncount), moTimeframes(ncount).DescriptionTL))

                'See if the passed in timeframe can be matched in the list.
                If moTimeframe IsNot Nothing AndAlso moTimeframe.Periodicity = moTimeframes(ncount).Periodicity AndAlso moTimeframe.Compression = moTimeframes(ncount).Compression Then
                    ' Selecting fires SelectedIndexChanged, which replaces moTimeframe with the
                    ' list's own CPeriod instance. With an incoming timeframe equal in periodicity
                    ' and compression to the second entry, index 1 is selected, and moTimeframe
                    ' becomes that entry.
                    cmbTimeframe.SelectedIndex = ncount
                End If

            Next

            'If no item is selected, select the first one.
            If cmbTimeframe.SelectedIndex < 0 Then cmbTimeframe.SelectedIndex = 0

        Else

            'If no timeframes are used.
            fraSettings.Visible = False

            ' The formula and building-block groups move up to the hidden frame's top and grow by
            ' its height, so the frame's space is reused.
            If bOriginalGroupPos = True Then
                grpTechnicalFormula.Top = fraSettings.Top
                grpTechnicalFormula.Height += fraSettings.Height
                grpFormulaBuildingBlocks.Top = fraSettings.Top
                grpFormulaBuildingBlocks.Height += fraSettings.Height
            End If

            'Reposition the symbol button.
            cmdSymbol.Parent = Me
            ' cmdSymbolPos marks where the symbol button goes once it is reparented to the form.
            If bOriginalGroupPos = True Then
                cmdSymbol.Left = cmdSymbolPos.Left
                cmdSymbol.Top = cmdSymbolPos.Top
            End If

        End If

        'Set up the quick insert buttons event handlers.
        AddQuickInsertEventHandlers()

        'Intialize the building blocks tool.
        ctlBuildingBlocks.Initialize(sCategory, chkLongNames.Checked, chkInsertParams.Checked, msINI_PATH, True, True, True, True, enuUserType)

        'Check for code only category combinations.
        CheckForCodeOnly()

        'Clear the dirty flag.
        mbIsDirty = False

        'Clean-up.
        oINI.Dispose()

    End Sub

    ''' <summary>
    ''' The caption given here decides the event cmdSaveAs raises. A caption that translates to
    ''' exactly the same text as TL("Save") raises SaveButtonClick; anything else raises
    ''' SaveAsButtonClick.
    ''' </summary>
    Public Sub ChangeToSaveUI(ByVal sSaveButtonText As String, ByVal sSaveToolTip As String)

        'Switch to the save UI.
        ResizeEditorControl(txtTechnicalFormulaIDE, lblEditorSizeSaveAs)
        txtDescription.Visible = True
        cmdSaveToLibrary.Visible = False
        cmdApply.Visible = False
        cmdOK.Visible = False
        cmdSaveAs.Visible = True

        cmdSaveAs.Text = TL(sSaveButtonText)
        ToolTip1.SetToolTip(cmdSaveAs, TL(sSaveToolTip))
        lblDescription.Visible = True

        'Set the accept button.
        AcceptButton = cmdSaveAs

    End Sub

    ''' <summary>
    ''' Returns the editor to the lblEditorSizePrimary guide and swaps the Save As controls for
    ''' Apply and OK.
    ''' </summary>
    Public Sub ChangeToRegularUI()

        'Switch to the regular UI.
        ResizeEditorControl(txtTechnicalFormulaIDE, lblEditorSizePrimary)
        txtDescription.Visible = False
        cmdSaveToLibrary.Visible = False
        cmdApply.Visible = True
        cmdOK.Visible = True
        cmdSaveAs.Visible = False
        lblDescription.Visible = False

        'Set the accept button.
        AcceptButton = cmdOK

    End Sub

    ''' <summary>
    ''' Creates the editor only once, so a repeated call leaves the existing control and its
    ''' handlers as they are.
    ''' </summary>
    Private Sub AddEditorControl()

        If txtTechnicalFormulaIDE Is Nothing Then

            'Intialize an instance of the editor control.
            txtTechnicalFormulaIDE = New TextEditorControl(True, modAppUtils.AppPath, modMain.msLanguageDll, True, True)

            'Add the control to the appropriate parent.
            grpTechnicalFormula.Controls.Add(txtTechnicalFormulaIDE)

            InitializeEditorControl(txtTechnicalFormulaIDE, lblEditorSizePrimary)
            txtTechnicalFormulaIDE.Show()

        End If

    End Sub

    ''' <summary>
    ''' Anchoring on all four sides lets the editor stretch with its group box after it is placed at
    ''' the guide label's bounds.
    ''' </summary>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, ByRef lblSizeGuide As Label)

        'Set the code window size and other properties.
        With txtIDEControl
            .Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            .AllowDrop = True
            .IsIconBarVisible = False

            'Size the editor
            ResizeEditorControl(txtIDEControl, lblSizeGuide)

            'Change the rulers.
            .ShowVRuler = True

            'Set some properties.
            .TabStop = False
            .TextEditorProperties.VerticalRulerRow = 599
            .ShowHRuler = False
            .ShowVRuler = True
            .Intellisense()
            .ShowLineNumbers = False
            .AutoScrollMargin = New Size(0, 0)
            ' Computed after ResizeEditorControl, so the margins follow the guide label. A 400 by
            ' 200 guide gives margins of 200 and 100.
            .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))

        End With

    End Sub

    ''' <summary>
    ''' The label serves only as a layout guide; the editor takes its exact location and size.
    ''' </summary>
    Public Sub ResizeEditorControl(ByRef txtIDEControl As TextEditorControl, ByRef lblSizeGuide As Label)

        txtIDEControl.Location = lblSizeGuide.Location
        txtIDEControl.Size = lblSizeGuide.Size

    End Sub

    ''' <summary>
    ''' Add the event handlers of the quick insert buttons.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddQuickInsertEventHandlers()
        'Add the handlers.
        AddHandler cmdAdd.Click, AddressOf QuickInsert
        AddHandler cmdSubtract.Click, AddressOf QuickInsert
        AddHandler cmdMultiply.Click, AddressOf QuickInsert
        AddHandler cmdDivide.Click, AddressOf QuickInsert
        AddHandler cmdLessThan.Click, AddressOf QuickInsert
        AddHandler cmdLessThanEqual.Click, AddressOf QuickInsert
        AddHandler cmdEquals.Click, AddressOf QuickInsert
        AddHandler cmdGreaterThanEqual.Click, AddressOf QuickInsert
        AddHandler cmdGreaterThan.Click, AddressOf QuickInsert
        AddHandler cmdAND.Click, AddressOf QuickInsert
        AddHandler cmdOR.Click, AddressOf QuickInsert
    End Sub

    ''' <summary>
    ''' Remove the event handlers of the quick insert buttons.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveQuickInsertEventHandlers()
        'Remove the handlers.
        RemoveHandler cmdAdd.Click, AddressOf QuickInsert
        RemoveHandler cmdSubtract.Click, AddressOf QuickInsert
        RemoveHandler cmdMultiply.Click, AddressOf QuickInsert
        RemoveHandler cmdDivide.Click, AddressOf QuickInsert
        RemoveHandler cmdLessThan.Click, AddressOf QuickInsert
        RemoveHandler cmdLessThanEqual.Click, AddressOf QuickInsert
        RemoveHandler cmdEquals.Click, AddressOf QuickInsert
        RemoveHandler cmdGreaterThanEqual.Click, AddressOf QuickInsert
        RemoveHandler cmdGreaterThan.Click, AddressOf QuickInsert
        RemoveHandler cmdAND.Click, AddressOf QuickInsert
        RemoveHandler cmdOR.Click, AddressOf QuickInsert
    End Sub
    ''' <summary>
    ''' Passes the collection straight to the building-block control.
    ''' </summary>
    Public Function AddBuildingBlocks(ByRef colFormulaBuildingBlocks As SortedList) As Boolean

        ctlBuildingBlocks.AddBuildingBlocks(colFormulaBuildingBlocks)

    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' The sender must be a Button, because its caption is the text inserted. For example, the
    ''' cmdAND button inserts whatever caption it shows.
    ''' </summary>
    Private Sub QuickInsert(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btnGetText As Button = sender
        InsertBuildingBlock(btnGetText.Text)
    End Sub

    ''' <summary>
    ''' Shared by quick-insert buttons, the Insert button and the toolbox's insert event. Focus
    ''' returns to the editor so typing can carry on, and the formula is marked dirty.
    ''' </summary>
    Private Sub InsertBuildingBlock(ByVal sInsertText As String)

        txtTechnicalFormulaIDE.InsertText(sInsertText)
        txtTechnicalFormulaIDE.Focus()
        IsDirty = True
    End Sub

    ''' <summary>
    ''' Writes the same keys that Initialize reads. ctlBuildingBlocks saves its own settings to the
    ''' same file after this INI object has been disposed.
    ''' </summary>
    Private Sub SaveSettings()

        Dim oINI As CIni = New CIni(msINI_PATH, "INI")

        oINI.SaveFormPosition(Me, Me.Name)

        oINI.SaveData("FormulaBuilder", "InsertLongNames", chkLongNames.Checked)
        oINI.SaveData("FormulaBuilder", "InsertParams", chkInsertParams.Checked)
        oINI.SaveData("FormulaBuilder", "InsertCodeOnly", chkCodeOnly.Checked)
        oINI.SaveData("FormulaBuilder", "ToolboxCategory", ctlBuildingBlocks.Category)

        oINI.Dispose()

        ctlBuildingBlocks.SaveSettings(msINI_PATH)

    End Sub

    Private Sub txtTechnicalFormulaIDE_DocumentChanged(ByVal sender As Object, ByVal e As DocumentEventArgs) Handles txtTechnicalFormulaIDE.DocumentChanged

        ' Apply is enabled only while the text differs from the baseline under String.CompareTo,
        ' which is culture-sensitive. With no content, it is enabled only if the baseline is
        ' non-empty.
        If e.Document.TextContent IsNot Nothing Then
            cmdApply.Enabled = (e.Document.TextContent.CompareTo(msAppliedFormulaText) <> 0)
        Else
            cmdApply.Enabled = (msAppliedFormulaText.Length > 0)
        End If

    End Sub

#End Region

#Region "Private Events"

    Private Sub frmFormulaBuilder_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        txtTechnicalFormulaIDE.Focus()
    End Sub

    Private Sub frmFormulaBuilder_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' The prompt appears only when the trimmed texts differ. A baseline of "A>B" against
        ' editor text "A>B " gives no prompt.
        If mbCloseNoMessage = False AndAlso msAppliedFormulaText.Trim() <> FormulaText.Trim() Then
            Select Case MessageBox.Show(TL("Do you want to apply changes to this formula?"), Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                Case System.Windows.Forms.DialogResult.Yes
                    'Yes, apply changes.

                    'Messy situation.  This is sending the user's new input into the form calling this one via this form.  The
                    'other form will append data to the current data and then call this form with that string.

                    RaiseEvent OKButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

                    ' The Yes branch raises OKButtonClick but leaves the baseline unchanged.
                    ' Closing then continues to remove handlers and save settings.
                    DialogResult = System.Windows.Forms.DialogResult.OK
                Case System.Windows.Forms.DialogResult.No
                    RaiseEvent CancelButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
                    DialogResult = System.Windows.Forms.DialogResult.Cancel
                Case System.Windows.Forms.DialogResult.Cancel
                    ' Cancelling the close exits before the handlers are removed or settings
                    ' saved, so the form stays fully working.
                    e.Cancel = True
                    DialogResult = System.Windows.Forms.DialogResult.None
                    txtTechnicalFormulaIDE.Focus()
                    Exit Sub
            End Select
        End If

        RemoveQuickInsertEventHandlers()

        'Save the settings
        SaveSettings()

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        'Use the tab key when not in the text area to go to the next textbox
        If e.KeyData = Keys.Tab And Me.ActiveControl IsNot txtTechnicalFormulaIDE Then
            SelectNextControl(Me.ActiveControl, True, True, False, True)
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sAppliedBefore As String = msAppliedFormulaText

        Try

            ' Disabling the whole form while handlers run blocks further clicks. Finally always
            ' re-enables it, even after an exception.
            Enabled = False

            ' The baseline is updated before the event is raised, as the callers' handlers close
            ' this form without the apply prompt; if a handler throws, it is put back.
            msAppliedFormulaText = FormulaText

            RaiseEvent OKButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

        Catch ex As Exception
            'Ignore any exceptions.
            msAppliedFormulaText = sAppliedBefore
        Finally
            Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Also handles clicks on cmdSymbolPos. The baseline moves only after the ApplyButtonClick
    ''' handlers return without throwing.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click, cmdSymbolPos.Click

        Try

            Enabled = False

            RaiseEvent ApplyButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

            msAppliedFormulaText = FormulaText

        Catch ex As Exception
            'Ignore any exceptions.
        Finally
            Enabled = True
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' Set before raising the event so that a close by the caller's handler skips the apply
        ' prompt.
        mbCloseNoMessage = True
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        RaiseEvent CancelButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

        'Note - this must be hide and not close since this form is owned.
        Me.Hide()

    End Sub

    Private Sub cmdSaveToLibrary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveToLibrary.Click

        ' A formula of only whitespace counts as empty and raises no event.
        If FormulaText.Trim.Length = 0 Then
            MessageBox.Show("The formula text must not be empty when saving.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTechnicalFormulaIDE.Focus()
            Exit Sub
        End If

        RaiseEvent SaveToLibraryClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

    End Sub

    ''' <summary>
    ''' Keeps msDescription in step with typing, so the description can only be changed through this
    ''' text box or the Description setter.
    ''' </summary>
    Private Sub txtDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        Description = txtDescription.Text
    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click

        If FormulaText.Trim.Length = 0 Then
            MessageBox.Show("The formula text must not be empty when saving.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTechnicalFormulaIDE.Focus()
            Exit Sub
        End If

        ' The choice rests on the caption after translation: only an exact, case-sensitive
        ' match of the translated "Save" raises SaveButtonClick, and any other caption raises
        ' SaveAsButtonClick with the dirty flag forced to True.
        If String.Compare(cmdSaveAs.Text, TL("Save")) <> 0 Then
            RaiseEvent SaveAsButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, True, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
        Else
            RaiseEvent SaveButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
        End If

    End Sub

    ''' <summary>
    ''' Any change raised by the editor marks the formula dirty, including text assigned through
    ''' FormulaText.
    ''' </summary>
    Private Sub txtTechnicalFormulaIDE_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTechnicalFormulaIDE.Changed
        IsDirty = True
    End Sub

    Private Sub ctlBuildingBlocks_InsertSelectedBlock(ByVal sender As Object, ByVal e As EventArgs) Handles ctlBuildingBlocks.InsertSelectedBlock
        InsertBuildingBlock(ctlBuildingBlocks.InsertText)
    End Sub

    Private Sub cmdInsertBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsertBlock.Click
        InsertBuildingBlock(ctlBuildingBlocks.InsertText)
    End Sub

    ''' <summary>
    ''' These handlers pass each option to the building-block control at once. The option then
    ''' affects the next insert, before the setting is saved.
    ''' </summary>
    Private Sub chkLongNames_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLongNames.CheckedChanged
        ctlBuildingBlocks.InsertLongNames = chkLongNames.Checked
    End Sub

    Private Sub chkInsertParams_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInsertParams.CheckedChanged
        ctlBuildingBlocks.InsertParameters = chkInsertParams.Checked
    End Sub

    Private Sub chkCodeOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCodeOnly.CheckedChanged
        ctlBuildingBlocks.InsertCodeOnly = chkCodeOnly.Checked
    End Sub

    Private Sub cmdSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSymbol.Click

        'Open the input form, pre-populated with the current symbol.
        Dim Form As New frmSymbolsInput(Symbol)

        'If the user clicks OK, set the symbol.
        If Form.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' A changed symbol sets the flag; choosing the same symbol leaves it as it was.
            ' VB treats Nothing as "" here, so Nothing and "" count as equal.
            IsDirty = IsDirty OrElse (Symbol <> Form.Symbol)
            Symbol = Form.Symbol
        End If

        'Clean-up.
        Form.Close()
        ' The dialog is closed and disposed whatever the result, once the symbol has been read.
        Form.Dispose()

    End Sub
    Private Sub ctlBuildingBlocks_CategoryChanged(ByVal sNewCategory As String) Handles ctlBuildingBlocks.CategoryChanged
        CheckForCodeOnly()
    End Sub
    Private Sub CheckForCodeOnly()
        ' The case-insensitive match shows the code-only option only for the "Criteria Library"
        ' category. The column check then runs for every category.
        chkCodeOnly.Visible = String.Compare(ctlBuildingBlocks.Category, "Criteria Library", True) = 0
        ctlBuildingBlocks.CheckColumnSettings()
    End Sub

#End Region

    ''' <summary>
    ''' Captions and tooltips go through TL so they appear in the active language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()


        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        cmdApply.Text = TL("Apply")
        cmdSaveToLibrary.Text = TL("Save To Libary")
        cmdInsertBlock.Text = TL("Insert")
        chkCodeOnly.Text = TL("Insert Code Only")
        chkInsertParams.Text = TL("Insert Parameters")
        chkLongNames.Text = TL("Insert Long Names")
        grpTechnicalFormula.Text = TL("Formula")
        grpFormulaBuildingBlocks.Text = TL("Insert Formula Building Blocks")

        ToolTip1.SetToolTip(cmdOK, TL("Apply the changes to the formula and close."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes to the formula and close."))
        ToolTip1.SetToolTip(cmdApply, TL("Apply changes to the formula."))
        ToolTip1.SetToolTip(cmdSaveToLibrary, TL("Save to the Criteria Library."))
        ToolTip1.SetToolTip(cmdInsertBlock, TL("Insert the selected Building Block into the current formula."))
        ToolTip1.SetToolTip(cmdSaveAs, TL("Save the changes to the formula."))
        ToolTip1.SetToolTip(chkCodeOnly, TL("Check to add only the formula code instead of the named function."))
        ToolTip1.SetToolTip(chkInsertParams, TL("Check to insert the default parameters for Formula Building Blocks."))
        ToolTip1.SetToolTip(chkLongNames, TL("Check to insert the long name for Formula Building Blocks."))

    End Sub

    ''' <summary>
    ''' Only the regular session can be limited to the current session. The pre- and post-market
    ''' handlers disable the box but keep its checked state.
    ''' </summary>
    Private Sub optRTH_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optRTH.CheckedChanged
        chkCurrentSessionOnly.Enabled = True
    End Sub

    Private Sub optPreMarket_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPreMarket.CheckedChanged
        chkCurrentSessionOnly.Enabled = False
    End Sub

    Private Sub optPostMarket_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPostMarket.CheckedChanged
        chkCurrentSessionOnly.Enabled = False
    End Sub

    ' The timeframe chosen in the list is the formula's (Timeframe); written for this project, the
    ' handler the constructor joins was in no file
    Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The guard skips a missing selection, such as after Items.Clear. oData holds the CPeriod
        ' placed there by Initialize.
        If cmbTimeframe.SelectedItem IsNot Nothing Then moTimeframe = CType(CType(cmbTimeframe.SelectedItem, ListItem).oData, CPeriod)
    End Sub

End Class
