' Runs a modal dialog for editing a fulcrum block: which trade plan template it uses, its long and
' short position formulas, and the settings shown in an embedded settings control. Initialize
' works on clones of the fulcrum and template, and GetValues later copies the control values onto
' that cloned fulcrum and hands it back with the template. Pressing OK runs ValidateInput, which
' compiles each formula as a script, checks the settings control and may offer to save a missing
' template. Template editing goes through a nested template editor, and its events are answered
' from the compiled stops. When a parameter delegate is supplied, the dialog becomes close-only.
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports CALMEVIA

Friend Class frmBlockFulcrum
    Inherits CallaRo.frmBase

    Friend Enum enuFulcrumValidationError
        enuNoError = 0
        enuFireOnSubmit = 1
        enuTradingCushionInvalid = 2
        enuFulcrumCushionInvalid = 3
    End Enum

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Long

    Friend Event OnLoadTemplate(ByVal sTemplate As String, ByVal sStrategyName As String)

    Private WithEvents ctlFulcrumSettings As New ctlFulcrumSettings
    Private WithEvents moTemplateEditor As New frmTemplateEditor
    ''' <summary>
    ''' Used to look up and save templates by name during validation and when the editor loads a
    ''' template.
    ''' </summary>
    Private moTradePlanManager As ITradePlanManager
    Private moFulcrum As IFulcrum
    Private moTemplate As ITradePlanTemplate
    Private mlistTemplates As List(Of String)
    Private moOTUtility As IOTUtility
    ''' <summary>
    ''' Can be changed by the template editor, and decides which position formula ValidateInput
    ''' requires.
    ''' </summary>
    Private mnEntryType As ITradePlan.enuEntryType

    ''' <summary>
    ''' Only the file name without extension is used, as the strategy name that scopes the compiled
    ''' formula scripts.
    ''' </summary>
    Private msPath As String    'format: strategy#
    ''' <summary>
    ''' Joined with the strategy name and "Long" or "Short" to form each formula's script name, so
    ''' each block gets its own scripts.
    ''' </summary>
    Private msUniqueID As String
    ''' <summary>
    ''' When this is non-Nothing, the dialog runs in add-strategy mode.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Friend Sub Initialize(ByVal oTradePlanManager As ITradePlanManager, _
                          ByVal listTemplates As List(Of String), _
                          ByVal oFulcrum As IFulcrum, _
                          ByVal oTemplate As ITradePlanTemplate, _
                          ByVal sPositionLong As String, _
                          ByVal sPositionShort As String, _
                          ByVal nEntryType As ITradePlan.enuEntryType, _
                          ByVal oOTUtility As IOTUtility, _
                          ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim bLongAvailable As Boolean
        Dim bShortAvailable As Boolean

        ' moOTUtility has to be assigned before the template is cloned, because GetCompiledStops
        ' reads it.
        moTradePlanManager = oTradePlanManager
        moFulcrum = oFulcrum.Clone
        moOTUtility = oOTUtility
        mnEntryType = nEntryType
        msPath = sPath
        msUniqueID = sUniqueID
        moTemplate = oTemplate.Clone(GetCompiledStops, moOTUtility)
        mlistTemplates = listTemplates
        mdelAddParam = delAddParam

        txtLongPosition.Text = TL(sPositionLong)
        txtShortPosition.Text = TL(sPositionShort)
        bLongAvailable = moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuFulcrumTradeConditionLong
        bShortAvailable = moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuFulcrumTradeConditionShort

        ' In add-strategy mode the only way out is the OK button, which then closes without
        ' validating, and the template source and position frames are locked.
        If mdelAddParam IsNot Nothing Then 'Add Strategy
            cmdCancel.Visible = False
            fraTPSource.Enabled = False
            fraFulcrumPosition.Enabled = False
        End If

        lblTradePlan.Text = TL(moFulcrum.TradePlan)
        chkRespectDirection.Checked = moFulcrum.RespectSignalDirection

        ' The settings control gets the local fulcrum clone and the same delegate, so it shows and
        ' edits the dialog's copy.
        ctlFulcrumSettings.Initialize(moFulcrum, True, delAddParam)
    End Sub

    Friend Sub GetValues(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef sPositionLong As String, ByRef sPositionShort As String, ByRef nEntryType As ITradePlan.enuEntryType)

        ' oFulcrum receives the dialog's own clone, so the assignments below update that object
        ' and the caller gets it, not the fulcrum passed to Initialize.
        oFulcrum = moFulcrum

        oFulcrum.TradePlan = moTemplate.TemplateName
        oFulcrum.RespectSignalDirection = chkRespectDirection.Checked

        ' Casts list positions straight to enum values, so the list item order must match the enum
        ' order; index 0 becomes value 0.
        oFulcrum.ArmedRule = CType(ctlFulcrumSettings.lstArmWhen.SelectedIndex, IFulcrum.enuFulcrumArmedRule)
        oFulcrum.TradeRule = CType(ctlFulcrumSettings.lstTradeWhen.SelectedIndex, IFulcrum.enuFulcrumTradeRule)
        oFulcrum.AlwaysActive = ctlFulcrumSettings.optActiveIndefinite.Checked
        ' CInt and CSng raise an exception on non-numeric text, and on OK the settings control's
        ' ValidateInput runs before the dialog is accepted.
        oFulcrum.PeriodsActive = CInt(ctlFulcrumSettings.txtPeriodsActive.Text)
        oFulcrum.ReActivateCount = CInt(ctlFulcrumSettings.txtReActivateCount.Text)

        oFulcrum.AdjustPosition = ctlFulcrumSettings.chkAdjust.Checked
        oFulcrum.TradingCushionActive = ctlFulcrumSettings.chkTradingCushion.Checked
        oFulcrum.TradingCushion = CSng(ctlFulcrumSettings.txtTradingCushion.Text)
        ' The combo index is shifted by one because the unit enum values start one above the list
        ' positions; index 0 becomes unit value 1.
        oFulcrum.TradingCushionUnit = CType(ctlFulcrumSettings.cmbTradingCushionUnits.SelectedIndex + 1, IOrder.enuOffsetUnit)
        oFulcrum.FulcrumCushionActive = ctlFulcrumSettings.chkFulcrumCushion.Checked
        oFulcrum.FulcrumCushion = CSng(ctlFulcrumSettings.txtFulcrumCushion.Text)
        oFulcrum.FulcrumCushionUnit = CType(ctlFulcrumSettings.cmbFulcrumCushionUnits.SelectedIndex + 1, IOrder.enuOffsetUnit)
        oFulcrum.ATRPeriods = CInt(ctlFulcrumSettings.txtATRPeriods.Text)
        oFulcrum.ArmWithinZone = ctlFulcrumSettings.chkArmWithinZone.Checked

        oTemplate = moTemplate
        sPositionLong = txtLongPosition.Text
        sPositionShort = txtShortPosition.Text
        nEntryType = mnEntryType
    End Sub

    Friend Sub RefreshValues()
        ' Pushes the current state of the local fulcrum back into the settings control.
        ctlFulcrumSettings.RefreshValues(moFulcrum)
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' Sizes the embedded settings control to match the placeholder label's bounds.
        ctlFulcrumSettings.SetControlSize(lblctlFulcrumSettings)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Fulcrum")
        ' In add-strategy mode the caption reads "Close", matching cmdOK_Click, which then just
        ' dismisses the dialog.
        cmdOK.Text = TIIf(mdelAddParam Is Nothing, TL("OK"), TL("Close"))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' In read-only or add-strategy mode, OK returns Cancel without any validation.
        If mbBlockReadOnly Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        ElseIf mdelAddParam IsNot Nothing Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If

        ' ValidateInput has already shown its own message, so a failure only keeps the dialog
        ' open.
        If ValidateInput() = False Then Exit Sub

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' DialogResult is left unset, and WinForms reports Cancel when a dialog shown with
        ' ShowDialog is closed this way.
        Me.Close()
    End Sub

    Private Sub frmBlockFulcrum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' In read-only mode one button remains, labelled Cancel, and it also returns Cancel.
        If Me.mbBlockReadOnly Then
            Me.cmdOK.Text = TL("Cancel")
            Me.cmdCancel.Visible = False
        End If
    End Sub

    Private Sub cmdLongFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLongFormula.Click
        EditFormula(True)
    End Sub

    Private Sub cmdShortFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShortFormula.Click
        EditFormula(False)
    End Sub

    Private Sub cmdEditTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditTemplate.Click
        Dim sTemplateName As String = lblTradePlan.Text, nResult As DialogResult
        Me.moFulcrum.TradePlan = sTemplateName
        ' For example, a path ending in "Trend3.xyz" gives the strategy name "Trend3".
        Dim sStrategyName As String = System.IO.Path.GetFileNameWithoutExtension(Me.msPath)
        Dim oStops As SortedList = Me.GetCompiledStops
        Dim oWindow As IWindowInfo = Nothing
        ' The main window handle is fetched so the editor can be initialized with it.
        Me.moOTUtility.MainWindowDetails(oWindow)
        Me.moTemplateEditor.StartPosition = FormStartPosition.CenterScreen
        Me.moTemplateEditor.Initialize(COrderUtils.GetBaseOrderSupport, Me.moOTUtility, oStops, Me.mlistTemplates, True, True, sStrategyName, oWindow.Handle, Nothing)
        With Me.moTemplateEditor
            ' The editor works on a clone, so cancelling leaves moTemplate untouched; only OK
            ' replaces it below.
            .EditTemplate(Me.moTemplate.Clone(oStops, Me.moOTUtility), 0, 0, False, Me.mnEntryType, True, True)
            nResult = Me.moTemplateEditor.ShowDialog
        End With

        If nResult = System.Windows.Forms.DialogResult.OK Then
            ' GetValues is ByRef, so it replaces moTemplate and may change mnEntryType, which
            ' changes the formula rules ValidateInput applies afterward.
            Me.moTemplateEditor.GetValues(Me.moTemplate, mnEntryType)

            moFulcrum.TradePlan = moTemplate.TemplateName
            lblTradePlan.Text = TL(moFulcrum.TradePlan)
        End If
    End Sub

    Private Sub moTemplateEditor_OnCreateStop(ByRef oStop As CStopBase, ByVal sName As String) Handles moTemplateEditor.OnCreateStop
        Dim oStops As SortedList = Me.GetCompiledStops
        ' The stop is created from the value stored under its name in the compiled-stops list, so
        ' only compiled stops can be resolved.
        oStop = Me.moOTUtility.CreateStop(CStr(oStops.Item(sName)))
    End Sub

    Private Sub moTemplateEditor_OnLoadTemplate(ByVal sTemplate As String) Handles moTemplateEditor.OnLoadTemplate
        Dim oTemplate As ITradePlanTemplate
        ' The manager is given the utility before the template is fetched by name.
        Me.moTradePlanManager.SetOTUtility(Me.moOTUtility)
        oTemplate = Me.moTradePlanManager.TradePlanTemplate(sTemplate)
        ' Only the fulcrum's plan name changes here. moTemplate keeps its current name and
        ' content, while the editor is given the loaded template.
        Me.moFulcrum.TradePlan = sTemplate
        Dim oStops As SortedList = Me.GetCompiledStops
        Me.moTemplateEditor.EditTemplate(oTemplate, 0, 0, False, Me.mnEntryType, True, True)
    End Sub

    Private Sub moTemplateEditor_OnCloneTradePlan(ByVal oSourcePlan As ITradePlan, ByRef oClone As ITradePlan) Handles moTemplateEditor.OnCloneTradePlan
        ' The clone is built with the stops that are compiled at this moment.
        oClone = oSourcePlan.Clone(GetCompiledStops, moOTUtility)
    End Sub

    Private Function ValidateInput() As Boolean
        Dim sErrMsg As String = Nothing
        Dim oTemplate As ITradePlanTemplate

        ' Checks run in order, and the first one that fails shows a message and returns False.
        If Me.moFulcrum.TradePlan Is Nothing OrElse Me.moFulcrum.TradePlan.Length = 0 Then
            MsgBox(TL("You must specify a Trade Plan."), MsgBoxStyle.Exclamation, TL("Fulcrum"))
            Return False
        End If

        ' At least one formula is required. A filled long formula is compiled; an empty one is an
        ' error only when the entry type is Long.
        If txtLongPosition.Text.Trim.Length = 0 AndAlso txtShortPosition.Text.Trim.Length = 0 Then
            MsgBox(TL("You must specify a long or a short fulcrum position."), MsgBoxStyle.Exclamation, TL("Fulcrum"))
            Return False
        ElseIf txtLongPosition.Text.Trim.Length > 0 Then
            If ValidateVBAFormula(True) = False Then
                Return False
            End If
        ElseIf Me.mnEntryType = ITradePlan.enuEntryType.enuEntryTypeLong Then
            MsgBox(TL("You must specify a long fulcrum position when the trade plan is set to Longs."), MsgBoxStyle.Exclamation, TL("Fulcrum"))
            Return False
        End If

        ' The short formula is checked on its own. For example, with entry type Short, long "X"
        ' and short empty, the long formula compiles and then this branch reports the missing
        ' short one.
        If txtShortPosition.Text.Trim.Length > 0 Then
            If ValidateVBAFormula(False) = False Then
                Return False
            End If
        ElseIf Me.mnEntryType = ITradePlan.enuEntryType.enuEntryTypeShort Then
            MsgBox(TL("You must specify a short fulcrum position when the trade plan is set to Shorts."), MsgBoxStyle.Exclamation, TL("Fulcrum"))
            Return False
        End If

        If Me.ctlFulcrumSettings.ValidateInput(sErrMsg) = False Then
            MsgBox(TL(sErrMsg), MsgBoxStyle.Exclamation, TL("Fulcrum"))
            Return False
        End If

        ' The fulcrum stores only the plan name, so the template is looked up by that name.
        ' Answering No still returns True, and the dialog is accepted without saving.
        oTemplate = Me.moTradePlanManager.TradePlanTemplate(Me.moFulcrum.TradePlan)
        If oTemplate Is Nothing Then
            If MsgBox(TL("The trade plan template could not be found.  Would you like to save a copy?"), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, TL("Fulcrum")) = MsgBoxResult.No Then
                Return True
            End If

            ' What gets saved is the dialog's local template copy, under whatever name it holds.
            If Me.moTradePlanManager.SaveTemplate(Me.moTemplate, sErrMsg) = False Then
                MsgBox(TL(sErrMsg), MsgBoxStyle.Exclamation, TL("Fulcrum"))
                Return False
            End If
        End If

        Return True 'valid
    End Function

    Private Function ValidateVBAFormula(ByVal bLong As Boolean) As Boolean
        Dim sPosition As String
        Dim sOutputSource As String = Nothing
        Dim sStatement As String = CStr(IIf(bLong, "Long", "Short"))
        Dim sStrategyName As String = System.IO.Path.GetFileNameWithoutExtension(Me.msPath)
        ' For example, strategy "Trend3", id "7" and a long formula give the name
        ' ScriptNameFix("Trend3_7_Long").
        Dim sScriptName As String = CIDE.ScriptNameFix(sStrategyName & "_" & Me.msUniqueID & "_" & sStatement)
        Dim sFile As String
        Dim sFailure As String
        Dim nErrors() As CIDE.VBAErrorMsg

        If bLong Then sPosition = txtLongPosition.Text Else sPosition = txtShortPosition.Text
        ' The formula is wrapped as a function body "Return <formula>" and saved, overwriting the
        ' earlier script of the same name.
        sFile = CIDE.SaveScript(enumVBAScriptType.eFunction, sStrategyName, sScriptName, "Return " & sPosition, True)
        ' This compiles the whole fulcrum project for the strategy, and any non-blank compiler
        ' output counts as failure.
        CIDE.GetInstance.Compile(enuVBACompileProject.eFulcrum, sStrategyName, False, False, False, True, Date.MinValue, sOutputSource)

        If sOutputSource Is Nothing = False AndAlso sOutputSource.Trim.Length > 0 Then
            nErrors = CIDE.GetFailedFileVBAErrorMsg(sOutputSource)
            ' The scripts named in the errors are deleted before the combined error text is
            ' reported.
            CIDE.DeleteFailedScripts(nErrors, enumVBAScriptType.eFunction, sStrategyName)
            sFailure = CIDE.ConvertErrorMsgIntoString(nErrors, False, True, "Fulcrum")
            MsgBox(TL("The " & sStatement & " target has compiling errors: %1", vbCrLf & sFailure & vbCrLf), vbExclamation, TL("Compile error"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a sorted name-to-value list of the SDK stops whose created instance reports Compiled;
    ''' this list is passed to template clones and used to resolve stops by name.
    ''' </summary>
    Private Function GetCompiledStops() As SortedList
        Dim oStops As New SortedList
        Dim nIndex As Integer
        Dim oStop As CStopBase
        Dim listAllStops As SortedList

        listAllStops = moOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.eStops)
        oStops.Clear()
        For nIndex = 0 To listAllStops.Count - 1
            ' Each stop is instantiated only to read Compiled, and every created instance is
            ' disposed right after.
            oStop = Me.moOTUtility.CreateStop(CStr(listAllStops.GetByIndex(nIndex)))
            If oStop Is Nothing = False Then
                If oStop.Compiled Then
                    ' The original key and value are copied, so the result uses the same entries
                    ' as the SDK collection.
                    oStops.Add(listAllStops.GetKey(nIndex), listAllStops.GetByIndex(nIndex))
                End If
            End If
            If oStop Is Nothing = False Then oStop.Dispose()
        Next
        Return oStops
    End Function

    Private Sub EditFormula(ByVal bLong As Boolean)
        Dim oFormulaBuilder As New CALMEVIA.frmFormulaBuilder()
        Dim sStatement As String = CStr(IIf(bLong, "Long", "Short"))
        Dim sStrategyCombined = System.IO.Path.GetFileNameWithoutExtension(msPath) 'format: strategy#
        ' This uses the same script name as ValidateVBAFormula, so saving here and validating
        ' later write the same script.
        Dim sStrategy As String = CALMEVIA.CIDE.ScriptNameFix(sStrategyCombined & "_" & msUniqueID & "_" & sStatement)
        Dim nResult As Windows.Forms.DialogResult
        Dim nErrors() As CALMEVIA.CIDE.VBAErrorMsg
        Dim sFile As String
        Dim sOutputSource As String = Nothing
        Dim sFailure As String

        oFormulaBuilder.Initialize(TL("Add " & sStatement & "Position Formula"), Editor.Enums.UserType.tradeplan_source)
        oFormulaBuilder.ShowSaveToLibraryButton = False
        oFormulaBuilder.ShowSymbolButton = False

        If bLong Then
            oFormulaBuilder.FormulaText = txtLongPosition.Text
        Else
            oFormulaBuilder.FormulaText = txtShortPosition.Text
        End If
        nResult = oFormulaBuilder.ShowDialog()
        ' The edited text is kept even if it fails to compile, so a failing formula stays in the
        ' box and will fail again in ValidateInput when OK is pressed.
        If nResult = Windows.Forms.DialogResult.OK Then
            If bLong Then
                txtLongPosition.Text = oFormulaBuilder.FormulaText
                sFile = CALMEVIA.CIDE.SaveScript(enumVBAScriptType.eFunction, sStrategyCombined, sStrategy, "Return " & txtLongPosition.Text, True)
            Else
                txtShortPosition.Text = oFormulaBuilder.FormulaText
                sFile = CALMEVIA.CIDE.SaveScript(enumVBAScriptType.eFunction, sStrategyCombined, sStrategy, "Return " & txtShortPosition.Text, True)
            End If
            ' The compile result here is only reported to the user and does not block anything.
            CALMEVIA.CIDE.GetInstance().Compile(CallaRo.enuVBACompileProject.eFulcrum, sStrategyCombined, False, False, False, True, Date.MinValue, sOutputSource)
            If sOutputSource Is Nothing = False AndAlso sOutputSource.Trim.Length > 0 Then
                nErrors = CALMEVIA.CIDE.GetFailedFileVBAErrorMsg(sOutputSource)
                CALMEVIA.CIDE.DeleteFailedScripts(nErrors, enumVBAScriptType.eFunction, sStrategyCombined)
                sFailure = CALMEVIA.CIDE.ConvertErrorMsgIntoString(nErrors, False, True, "AI")
                MsgBox(TL("The target has compiling errors: %1", vbCrLf & sFailure & vbCrLf), MsgBoxStyle.Exclamation, TL("Compile error"))
            End If

        End If
        ' The builder is disposed whether or not OK was chosen.
        oFormulaBuilder.Dispose()
    End Sub

End Class
