''' <summary>
''' A Windows Forms user control that shows and edits the settings of one fulcrum: the arm and trade
''' rules, how long it stays active, the re-enable count, the trade and fulcrum cushions with their
''' units, ATR periods, arm-within-zone and adjust-position. Initialize loads the controls from the
''' fulcrum and stores the mode flags that every other handler checks. When a parameter delegate is
''' supplied, clicks on controls report a parameter name through it instead of editing anything.
''' When strategy edit is on, changes are not written back. Otherwise each change is written into
''' the fulcrum and OnUpdateGraph is raised. DoTrendlineCheck ties the fulcrum cushion controls to
''' the trade cushion checkbox, and ValidateInput checks the text fields before the caller accepts
''' them.
''' </summary>
Friend Class ctlFulcrumSettings
    Inherits CallaRo.ctlBase
#Region "Declarations"
    ''' <summary>
    ''' The fulcrum being edited, set only by Initialize; every change handler does nothing while it
    ''' is Nothing, so edits are ignored until Initialize has run.
    ''' </summary>
    Private moFulcrum As CallaRo.IFulcrum
    Private mbInitialized As Boolean
    ''' <summary>
    ''' When True, change handlers leave the fulcrum untouched; Initialize also uses it to decide
    ''' whether chkAdjust is enabled.
    ''' </summary>
    Private mbStrategyEdit As Boolean
    ''' <summary>
    ''' When set, the control works as a parameter picker: MouseDown handlers pass a parameter name
    ''' to this delegate, and change handlers no longer write to the fulcrum.
    ''' </summary>
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Raised by Check_Changed after a checkbox value was written, carrying the fulcrum's trade
    ''' cushion flag as it stands at that moment.
    ''' </summary>
    Friend Event OnTrendlineCheck(ByVal bTradingCushionActive As Boolean)
    Friend Event OnUpdateFulcrum(ByVal oFulcrum As CallaRo.IFulcrum)
    ''' <summary>
    ''' Raised after a value has been written into the fulcrum, so the listener can redraw from the
    ''' updated object.
    ''' </summary>
    Friend Event OnUpdateGraph(ByVal oFulcrum As CallaRo.IFulcrum)
#End Region

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Sets captions and two tooltips from the text that CallaRo.TL returns for each English key;
    ''' the other controls keep their designer text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.fraTradingSettings.Text = CallaRo.TL("Fulcrum Trade Settings")
        Me.lblArmWhen.Text = CallaRo.TL("Arm when:")
        Me.lblTradeWhen.Text = CallaRo.TL("Trade when:")

        Me.fraLifeSettings.Text = CallaRo.TL("Fulcrum Life Settings")
        Me.lblActiveFor.Text = CallaRo.TL("Active for:")
        Me.lblBarsDesc.Text = CallaRo.TL("bars")
        Me.optActiveIndefinite.Text = CallaRo.TL("Indefinite")
        Me.lblReActivateCount.Text = CallaRo.TL("Re-enable:")
        Me.lblTimesDesc.Text = CallaRo.TL("times")

        Me.fraCushionSettings.Text = CallaRo.TL("Fulcrum Cushion Settings")
        Me.chkTradingCushion.Text = CallaRo.TL("Use Trade Cushion")
        Me.lblCushionPerSide.Text = CallaRo.TL("per side")
        Me.chkFulcrumCushion.Text = CallaRo.TL("Use Fulcrum Zone")
        Me.lblFulcrumCushionPerSide.Text = CallaRo.TL("per side")

        Me.lblATRPeriods.Text = CallaRo.TL("ATR Periods:")
        Me.chkArmWithinZone.Text = CallaRo.TL("Arm only when Close is within Fulcrum Zone")

        Me.ttMain.SetToolTip(Me.chkTradingCushion, CallaRo.TL("Enable or Disable cushion for trading zone."))
        Me.ttMain.SetToolTip(Me.chkFulcrumCushion, CallaRo.TL("Enable or Disable cushion for fulcrum zone."))
    End Sub

    ''' <summary>
    ''' Stores the fulcrum and mode first, then fills item lists before selecting from them, because
    ''' setting SelectedIndex on an empty list throws. Since moFulcrum is already assigned, the
    ''' change events fired by the assignments below can write the loaded values back and raise
    ''' OnUpdateGraph, unless bStrategyEdit is True or delAddParam is set.
    ''' </summary>
    Friend Sub Initialize( _
            ByVal oFulcrum As CallaRo.IFulcrum, _
            ByVal bStrategyEdit As Boolean, _
            ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter _
        )

        With Me
            .moFulcrum = oFulcrum
            .mbStrategyEdit = bStrategyEdit
            .mdelAddParam = delAddParam

            ' Items are added only where the loop index equals a rule's enum value, so list
            ' positions follow the enum's numeric values; this is what lets SelectedIndex be set
            ' straight from ArmedRule and cast back in the change handler.
            For i As Integer = 0 To 1
                Select Case i
                Case CallaRo.IFulcrum.enuFulcrumArmedRule.LastTradeCrossesLevel
                    .lstArmWhen.Items.Add( _
                        CallaRo.TL("Last trade crosses level") _
                    )
                Case CallaRo.IFulcrum.enuFulcrumArmedRule.BarClosesThroughLevel
                    .lstArmWhen.Items.Add( _
                        CallaRo.TL("Bar closes through level") _
                    )
                End Select
            Next

            ' Same index-to-enum layout as the arm list, here for the trade rule.
            For i As Integer = 0 To 1
                Select Case i
                Case CallaRo.IFulcrum.enuFulcrumTradeRule.LastTradeCrossesLevel
                    .lstTradeWhen.Items.Add( _
                        CallaRo.TL("Last trade crosses level") _
                    )
                Case CallaRo.IFulcrum.enuFulcrumTradeRule.BarClosesThroughLevel
                    .lstTradeWhen.Items.Add( _
                        CallaRo.TL("Bar closes through level") _
                    )
                End Select
            Next


            ' Relies on list index equalling the enum value; a rule value with no matching item
            ' would make the assignment throw ArgumentOutOfRangeException.
            .lstArmWhen.SelectedIndex = oFulcrum.ArmedRule
            .lstTradeWhen.SelectedIndex = oFulcrum.TradeRule

            ' Both option buttons are set from the one AlwaysActive flag, so exactly one of them
            ' ends up checked.
            .optActiveLimit.Checked = Not oFulcrum.AlwaysActive
            .optActiveIndefinite.Checked = oFulcrum.AlwaysActive
            .txtPeriodsActive.Text = oFulcrum.PeriodsActive.ToString

            .txtReActivateCount.Text = oFulcrum.ReActivateCount.ToString
            .chkAdjust.Checked = oFulcrum.AdjustPosition
            ' chkAdjust can only be changed while bStrategyEdit is True.
            .chkAdjust.Enabled = bStrategyEdit

            .chkTradingCushion.Checked = oFulcrum.TradingCushionActive
            .chkFulcrumCushion.Checked = oFulcrum.FulcrumCushionActive
            .txtTradingCushion.Text = oFulcrum.TradingCushion.ToString
            .txtFulcrumCushion.Text = oFulcrum.FulcrumCushion.ToString
            .txtATRPeriods.Text = oFulcrum.ATRPeriods.ToString
            .chkArmWithinZone.Checked = oFulcrum.ArmWithinZone
            ' Both unit combos receive units 1 through 3 in order, so combo index equals unit
            ' value minus one; the assignments below subtract 1 and
            ' UnitsCombo_SelectedIndexChanged adds it back. For example, unit 2 is shown at index
            ' 1.
            For i As CallaRo.IOrder.enuOffsetUnit = CType(1, CallaRo.IOrder.enuOffsetUnit) To CType(3, CallaRo.IOrder.enuOffsetUnit)
                If i <> 4 Then
                    .cmbTradingCushionUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(i))
                    .cmbFulcrumCushionUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(i))
                End If
            Next
            .cmbTradingCushionUnits.SelectedIndex = oFulcrum.TradingCushionUnit - 1
            .cmbFulcrumCushionUnits.SelectedIndex = oFulcrum.FulcrumCushionUnit - 1

            ' Applies the cushion dependency to the loaded state. If the fulcrum has its fulcrum
            ' cushion on but its trade cushion off, this unchecks the fulcrum cushion box, and in
            ' normal mode Check_Changed then writes False back into the fulcrum.
            .DoTrendlineCheck(.chkTradingCushion.Checked)

            ' In picker mode a hand cursor marks the controls whose MouseDown reports a parameter.
            If Not .mdelAddParam Is Nothing Then
                .lstArmWhen.Cursor = Cursors.Hand
                .lstTradeWhen.Cursor = Cursors.Hand
                .optActiveLimit.Cursor = Cursors.Hand
                .optActiveIndefinite.Cursor = Cursors.Hand
                .txtPeriodsActive.Cursor = Cursors.Hand
                .txtReActivateCount.Cursor = Cursors.Hand
                .chkTradingCushion.Cursor = Cursors.Hand
                .txtTradingCushion.Cursor = Cursors.Hand
                .cmbTradingCushionUnits.Cursor = Cursors.Hand
                .chkFulcrumCushion.Cursor = Cursors.Hand
                .txtFulcrumCushion.Cursor = Cursors.Hand
                .cmbFulcrumCushionUnits.Cursor = Cursors.Hand
                .txtATRPeriods.Cursor = Cursors.Hand
                .chkArmWithinZone.Cursor = Cursors.Hand
                .chkAdjust.Cursor = Cursors.Hand
            End If

            .mbInitialized = True
        End With
    End Sub

    ''' <summary>
    ''' In picker mode, reports "ArmRule" as an enum field. Only element 2 of the three-element
    ''' array is filled and the others stay Nothing. The remaining arguments are fixed values passed
    ''' to the delegate unchanged.
    ''' </summary>
    Private Sub lstArmWhen_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstArmWhen.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                Dim saItem(2) As String
                saItem(2) = "ArmRule"
                .mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftEnum, True, 0, 1, 1)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Writes the selected arm rule only in normal mode: the fulcrum is set, strategy edit is off
    ''' and there is no delegate. The index is cast directly to the enum, and no graph update is
    ''' raised here.
    ''' </summary>
    Private Sub lstArmWhen_SelectedIndexChanged( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs _
                ) Handles lstArmWhen.SelectedIndexChanged
        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    .moFulcrum.ArmedRule = CType(.lstArmWhen.SelectedIndex, CallaRo.IFulcrum.enuFulcrumArmedRule)
                End If
            End If
        End With
    End Sub

    Private Sub lstTradeWhen_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTradeWhen.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                Dim saItem(2) As String
                saItem(2) = "TradeRule"
                .mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftEnum, True, 0, 1, 1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same as the arm rule handler, writing TradeRule from the list index.
    ''' </summary>
    Private Sub lstTradeWhen_SelectedIndexChanged( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs _
                ) Handles lstTradeWhen.SelectedIndexChanged
        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    .moFulcrum.TradeRule = CType(.lstTradeWhen.SelectedIndex, CallaRo.IFulcrum.enuFulcrumTradeRule)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Choosing either option button fires CheckedChanged on both buttons. This handler and
    ''' optActiveIndefinite_CheckedChanged compute the same AlwaysActive value, so the result
    ''' agrees, but OnUpdateGraph is raised twice.
    ''' </summary>
    Private Sub optActiveLimit_CheckedChanged( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs _
                ) Handles optActiveLimit.CheckedChanged
        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    .moFulcrum.AlwaysActive = Not .optActiveLimit.Checked
                    RaiseEvent OnUpdateGraph(.moFulcrum)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Mirror of optActiveLimit_CheckedChanged: Indefinite checked means AlwaysActive is True.
    ''' </summary>
    Private Sub optActiveIndefinite_CheckedChanged( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs _
                ) Handles optActiveIndefinite.CheckedChanged

        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    .moFulcrum.AlwaysActive = .optActiveIndefinite.Checked
                    RaiseEvent OnUpdateGraph(.moFulcrum)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles MouseDown on both option buttons and reports the single parameter "Indefinite" as a
    ''' check field, since the two buttons express one flag.
    ''' </summary>
    Private Sub optActiveIndefinite_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optActiveIndefinite.MouseDown, optActiveLimit.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                Dim saItem(2) As String
                saItem(2) = "Indefinite"
                .mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftCheck, True, -1, 0, 1)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Shared by both unit combos; sender picks which property is written. The index is converted
    ''' back with +1, so index 0 stores unit 1. A SelectedIndex of -1, meaning no selection, is
    ''' skipped so no unit 0 is stored.
    ''' </summary>
    Private Sub UnitsCombo_SelectedIndexChanged( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs _
        ) Handles cmbFulcrumCushionUnits.SelectedIndexChanged, cmbTradingCushionUnits.SelectedIndexChanged
        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    With CType(sender, ComboBox)
                        If .SelectedIndex >= 0 Then
                            Select Case True
                            Case sender Is Me.cmbFulcrumCushionUnits
                                Me.moFulcrum.FulcrumCushionUnit = CType(.SelectedIndex + 1, CallaRo.IOrder.enuOffsetUnit)
                            Case sender Is Me.cmbTradingCushionUnits
                                Me.moFulcrum.TradingCushionUnit = CType(.SelectedIndex + 1, CallaRo.IOrder.enuOffsetUnit)
                            End Select
                            RaiseEvent OnUpdateGraph(Me.moFulcrum)
                        End If
                    End With

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reports the unit parameter for whichever combo was clicked, but only when it has a
    ''' selection; the parameter name is chosen from the sender.
    ''' </summary>
    Private Sub UnitsCombo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbFulcrumCushionUnits.MouseDown, cmbTradingCushionUnits.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                With CType(sender, ComboBox)
                    If .SelectedIndex >= 0 Then
                        Dim saItem(2) As String
                        Dim sItem As String = Nothing
                        Select Case True
                        Case sender Is Me.cmbFulcrumCushionUnits
                            sItem = "FulcrumZoneUnit"
                        Case sender Is Me.cmbTradingCushionUnits
                            sItem = "TradeCushionUnit"
                        End Select
                        saItem(2) = sItem
                        Me.mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftEnum, True, 0, 2, 1)
                    End If
                End With
            End If
        End With
    End Sub
    ''' <summary>
    ''' Keystroke filter for the numeric text boxes: digits (codes 48 to 57), backspace (8), '.'
    ''' (46) and ',' get through, and any other typed character is suppressed by setting Handled.
    ''' Several separators can still be typed, so later code checks the text with IsNumeric.
    ''' </summary>
    Private Sub TexNumeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFulcrumCushion.KeyPress, txtPeriodsActive.KeyPress, txtTradingCushion.KeyPress, _
                txtReActivateCount.KeyPress, txtATRPeriods.KeyPress
        If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
            If Asc(e.KeyChar) <> 8 And Asc(e.KeyChar) <> 46 And Asc(e.KeyChar) <> Asc(",") Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' In normal mode, converts the text only when IsNumeric accepts it; empty or partial text such
    ''' as "-" leaves the fulcrum unchanged. Integer fields go through CInt, which rounds: "2.5"
    ''' stores 2 and "3.5" stores 4, because .NET rounds halves to even.
    ''' </summary>
    Private Sub TextNumeric_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFulcrumCushion.TextChanged, txtTradingCushion.TextChanged, txtPeriodsActive.TextChanged, txtReActivateCount.TextChanged, txtATRPeriods.TextChanged
        With Me
            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    With CType(sender, TextBox)
                        If IsNumeric(.Text) Then
                            Select Case True
                            Case sender Is Me.txtFulcrumCushion
                                Me.moFulcrum.FulcrumCushion = CSng(.Text)
                            Case sender Is Me.txtTradingCushion
                                Me.moFulcrum.TradingCushion = CSng(.Text)
                            Case sender Is Me.txtPeriodsActive
                                Me.moFulcrum.PeriodsActive = CInt(.Text)
                            Case sender Is Me.txtATRPeriods
                                Me.moFulcrum.ATRPeriods = CInt(.Text)
                            Case sender Is Me.txtReActivateCount
                                Me.moFulcrum.ReActivateCount = CInt(.Text)
                            End Select
                            RaiseEvent OnUpdateGraph(Me.moFulcrum)
                        End If
                    End With
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' In picker mode, maps the clicked text box to its parameter name and reports it as a number
    ''' field with fixed extra arguments.
    ''' </summary>
    Private Sub Text_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFulcrumCushion.MouseDown, txtPeriodsActive.MouseDown, txtTradingCushion.MouseDown, _
                txtReActivateCount.MouseDown, txtATRPeriods.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                With CType(sender, TextBox)
                    Dim saItem(2) As String
                    Dim sItem As String = Nothing
                    Select Case True
                    Case sender Is Me.txtTradingCushion
                        sItem = "TradeCushion"
                    Case sender Is Me.txtFulcrumCushion
                        sItem = "FulcrumZone"
                    Case sender Is Me.txtPeriodsActive
                        sItem = "ActiveFor"
                    Case sender Is Me.txtReActivateCount
                        sItem = "ReactivateCount"
                    Case sender Is Me.txtATRPeriods
                        sItem = "ATRPeriods"
                    End Select
                    saItem(2) = sItem
                    Me.mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftNumber, False, 0, 1, 0.2)
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' DoTrendlineCheck runs first in every mode, so the fulcrum cushion controls follow the trade
    ''' cushion box even in picker or strategy-edit mode; the fulcrum is only written in normal
    ''' mode.
    ''' </summary>
    Private Sub Check_Changed( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs _
        ) Handles chkTradingCushion.CheckedChanged, chkFulcrumCushion.CheckedChanged, chkArmWithinZone.CheckedChanged, chkAdjust.CheckedChanged
        With Me
            ' This can re-enter the handler. Unchecking the trade cushion makes DoTrendlineCheck
            ' uncheck chkFulcrumCushion, so a nested call writes FulcrumCushionActive = False and
            ' raises OnTrendlineCheck while TradingCushionActive is still True. Only then does the
            ' outer call write TradingCushionActive = False and raise both events again.
            Call .DoTrendlineCheck(.chkTradingCushion.Checked)

            If Not .moFulcrum Is Nothing AndAlso Not .mbStrategyEdit Then
                If .mdelAddParam Is Nothing Then
                    With CType(sender, CheckBox)
                        Select Case True
                        Case sender Is Me.chkTradingCushion
                            Me.moFulcrum.TradingCushionActive = .Checked
                        Case sender Is Me.chkFulcrumCushion
                            Me.moFulcrum.FulcrumCushionActive = .Checked
                        Case sender Is Me.chkArmWithinZone
                            Me.moFulcrum.ArmWithinZone = .Checked
                        Case sender Is Me.chkAdjust
                            Me.moFulcrum.AdjustPosition = .Checked
                        End Select
                        RaiseEvent OnTrendlineCheck(Me.moFulcrum.TradingCushionActive)
                        RaiseEvent OnUpdateGraph(Me.moFulcrum)
                    End With
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' In picker mode, reports the clicked checkbox's parameter name as a check field.
    ''' </summary>
    Private Sub Check_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTradingCushion.MouseDown, chkFulcrumCushion.MouseDown, chkArmWithinZone.MouseDown, chkAdjust.MouseDown
        With Me
            If Not .mdelAddParam Is Nothing Then
                With CType(sender, CheckBox)
                    Dim saItem(2) As String
                    Dim sItem As String = Nothing
                    Select Case True
                    Case sender Is Me.chkTradingCushion
                        sItem = "UseTradeCushion"
                    Case sender Is Me.chkFulcrumCushion
                        sItem = "UseFulcrumZone"
                    Case sender Is Me.chkArmWithinZone
                        sItem = "ArmWhenInZone"
                    Case sender Is Me.chkAdjust
                        sItem = "AdjustPosition"
                    End Select
                    saItem(2) = sItem
                    Me.mdelAddParam.Invoke(saItem, CallaRo.enuFieldType.eftCheck, True, -1, 0, 1)
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reloads five of the fields from the given fulcrum, which need not be moFulcrum. The
    ''' assignments fire the change handlers, which in normal mode write those values into moFulcrum
    ''' and raise OnUpdateGraph. Units are mapped to combo indexes with -1, as in Initialize.
    ''' </summary>
    Friend Sub RefreshValues(ByVal oFulcrum As CallaRo.IFulcrum)
        With Me
            .txtTradingCushion.Text = oFulcrum.TradingCushion.ToString
            .txtFulcrumCushion.Text = oFulcrum.FulcrumCushion.ToString
            .cmbTradingCushionUnits.SelectedIndex = oFulcrum.TradingCushionUnit - 1
            .cmbFulcrumCushionUnits.SelectedIndex = oFulcrum.FulcrumCushionUnit - 1
            .txtPeriodsActive.Text = oFulcrum.PeriodsActive.ToString
        End With
    End Sub

    ''' <summary>
    ''' The fulcrum zone is usable only together with the trade cushion. When the trade cushion is
    ''' off, the fulcrum cushion box is unchecked and its box, text and unit combo are disabled.
    ''' Turning the trade cushion on again re-enables them but does not re-check the box.
    ''' </summary>
    Private Sub DoTrendlineCheck(ByVal bTradingCushionActive As Boolean)
        With Me
            If .chkFulcrumCushion.Checked And Not bTradingCushionActive Then
                .chkFulcrumCushion.Checked = bTradingCushionActive
            End If
            .chkFulcrumCushion.Enabled = bTradingCushionActive
            .txtFulcrumCushion.Enabled = .chkFulcrumCushion.Enabled
            .cmbFulcrumCushionUnits.Enabled = .chkFulcrumCushion.Enabled
        End With
    End Sub

    ''' <summary>
    ''' Returns False with the first failing message in sError, checking in a fixed order. The
    ''' IsNumeric checks come before the range checks so that the later CInt and CSng calls do not
    ''' throw on non-numeric text. Fields belonging to unchecked options are skipped.
    ''' </summary>
    Friend Function ValidateInput(ByRef sError As String) As Boolean
        With Me

            If Not IsNumeric(.txtReActivateCount.Text) Then
                sError = CallaRo.TL("The given value is incorrect for the number of times to re-enable.  It must be numeric.")
                Return False
            End If

            If .chkTradingCushion.Checked And Not IsNumeric(.txtTradingCushion.Text) Then
                sError = CallaRo.TL("The given value is not correct for the Trade Cushion.  It must be numeric.")
                Return False
            End If

            If .chkFulcrumCushion.Checked And Not IsNumeric(.txtFulcrumCushion.Text) Then
                sError = CallaRo.TL("The given value is not correct for the Fulcrum Cushion.  It must be numeric.")
                Return False
            End If

            If Not .optActiveIndefinite.Checked And Not IsNumeric(.txtPeriodsActive.Text) Then
                sError = CallaRo.TL("The given value is not correct for the period active for.  It must be numeric.")
                Return False
            End If

            If Not IsNumeric(.txtATRPeriods.Text) Then
                sError = CallaRo.TL("The given value is incorrect for the number of ATR periods.  It must be numeric.")
                Return False
            End If

            ' AndAlso evaluates CInt only for a limited active period, where the text has already
            ' passed IsNumeric. Because CInt rounds, "0.4" becomes 0 and fails, while "0.6"
            ' becomes 1 and passes.
            If Not .optActiveIndefinite.Checked AndAlso CInt(.txtPeriodsActive.Text) <= 0 Then
                sError = CallaRo.TL("The fulcrum must be active for at least (%1) period.", 1)
                Return False
            End If

            ' The box was already checked for numeric text above, so CSng does not throw. A value
            ' of "0" or "-1" fails here.
            If .chkTradingCushion.Checked AndAlso CSng(.txtTradingCushion.Text) <= 0 Then
                sError = CallaRo.TL("Trading Zone's cushion must be greater than (%1) units.", 0)
                Return False
            End If

            If .chkFulcrumCushion.Checked AndAlso CSng(.txtFulcrumCushion.Text) <= 0 Then
                sError = CallaRo.TL("Fulcrum Zone's cushion must be greater than (%1) units.", 0)
                Return False
            End If

            Return True
        End With

    End Function
End Class
