''' <summary>
''' The conditions of one step of the plan in the trade manager (its current step, or the step it
''' moves to next): a row a condition with what it waits for and its orders at the last bar, a link
''' to add an order to it and one to delete it; a click selects a condition (or one of its orders).
''' The control was in no folder; it is written for this project from ctlTrade's calls and
''' handlers, as ctlTradeOrders lists the orders of a condition.
''' </summary>
Public Class ctlTradeConditions
    Inherits CallaRo.ctlBase

    Public Event OnSelectionChanged(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As CEventArgs)
    Public Event OnAddOrder(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As CEventArgs)
    Public Event OnDeleteCondition(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As CEventArgs)
    Public Event OnDeleteOrder(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As CEventArgs)

    ''' <summary>The condition (and order, -1 for none) an event is about; Confirm where the user is to be asked.</summary>
    Public Class CEventArgs
        Public StepIndex As Integer
        Public ConditionIndex As Integer
        Public OrderIndex As Integer
        Public Confirm As Boolean
        Public Sub New(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer, ByVal bConfirm As Boolean)
            StepIndex = nStepIndex
            ConditionIndex = nConditionIndex
            OrderIndex = nOrderIndex
            Confirm = bConfirm
        End Sub
    End Class

    Friend WithEvents fraConditions As GroupBox
    Friend WithEvents tlpConditions As TableLayoutPanel
    Private mnStep As Integer
    Private mbInactiveMode As Boolean
    Private mnSelectedCondition As Integer = -1

    Public Sub New()
        fraConditions = New GroupBox With {.Dock = DockStyle.Fill}
        tlpConditions = New TableLayoutPanel With {.Location = New Point(6, 18), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .ColumnCount = 4, .Anchor = AnchorStyles.Top Or AnchorStyles.Left}
        fraConditions.Controls.Add(tlpConditions)
        Controls.Add(fraConditions)
    End Sub

    ''' <summary>The step shown (the designer sets it; DisplayConditions changes it).</summary>
    Public Property [Step] As Integer
        Get
            Return mnStep
        End Get
        Set(value As Integer)
            mnStep = value
        End Set
    End Property

    ''' <summary>Shown only: no orders added or conditions deleted (a step not yet reached, or a plan that ran).</summary>
    Public Property InactiveMode As Boolean
        Get
            Return mbInactiveMode
        End Get
        Set(value As Boolean)
            mbInactiveMode = value
        End Set
    End Property

    Public ReadOnly Property SelectedCondition As Integer
        Get
            Return mnSelectedCondition
        End Get
    End Property

    ''' <summary>Shows the conditions of step nStep of the plan.</summary>
    Public Sub DisplayConditions(ByVal oTradePlan As ITradePlan, ByVal aoPositions() As CPositionInfo, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nStep As Integer)
        mnStep = nStep
        tlpConditions.SuspendLayout()
        Try
            tlpConditions.Controls.Clear()
            tlpConditions.RowCount = 0
            If nStep < 0 OrElse nStep >= oTradePlan.Steps.Count Then
                fraConditions.Text = TL("No Step")
            Else
                fraConditions.Text = oTradePlan.GetStepSummary(nStep)
                For nCondition As Integer = 0 To oTradePlan.Steps(nStep).Conditions.Count - 1
                    AddRow(oTradePlan, oDP, nCondition)
                Next
                If oTradePlan.Steps(nStep).Conditions.Count = 0 Then AddLabel(TL("No Conditions"), 0, tlpConditions.RowCount)
            End If
        Finally
            tlpConditions.ResumeLayout()
        End Try
        If mnSelectedCondition >= If(nStep >= 0 AndAlso nStep < oTradePlan.Steps.Count, oTradePlan.Steps(nStep).Conditions.Count, 0) Then mnSelectedCondition = -1
        Height = ActualHeight()
    End Sub

    ''' <summary>The condition just added to the step, shown at the end.</summary>
    Public Sub AddCondition(ByVal oTradePlan As ITradePlan, ByVal aoPositions() As CPositionInfo, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nCondition As Integer)
        DisplayConditions(oTradePlan, aoPositions, oSymbol, oDP, oIndicatorLib, mnStep)
    End Sub

    Public Sub UpdateCondition(ByVal oTradePlan As ITradePlan, ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nCondition As Integer)
        Dim oLabel As Control = FindRowControl(nCondition, 0)
        If oLabel Is Nothing OrElse mnStep >= oTradePlan.Steps.Count OrElse nCondition >= oTradePlan.Steps(mnStep).Conditions.Count Then Exit Sub
        oLabel.Text = ConditionText(oTradePlan.Steps(mnStep).Conditions(nCondition), nCondition)
    End Sub

    Public Sub UpdateOrder(ByVal oTradePlan As ITradePlan, ByVal aoPositions() As CPositionInfo, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nCondition As Integer, ByVal nOrder As Integer)
        Dim oLabel As Control = FindRowControl(nCondition, 1)
        If oLabel Is Nothing OrElse mnStep >= oTradePlan.Steps.Count OrElse nCondition >= oTradePlan.Steps(mnStep).Conditions.Count Then Exit Sub
        oLabel.Text = oTradePlan.Steps(mnStep).Conditions(nCondition).OrdersSummary(oTradePlan.Started, oTradePlan.InitialQuantity, oDP, CTradePlanUtils.GetLastRec(oDP), True)
    End Sub

    ''' <summary>Marks the condition as selected (no event).</summary>
    Public Sub SetSelection(ByVal nCondition As Integer)
        mnSelectedCondition = nCondition
        For Each oControl As Control In tlpConditions.Controls
            oControl.BackColor = If(CInt(If(oControl.Tag, -1)) = nCondition AndAlso nCondition >= 0, Color.LightGoldenrodYellow, Color.Transparent)
        Next
    End Sub

    ''' <summary>The height the frame needs for its rows.</summary>
    Public Function ActualHeight() As Integer
        Return tlpConditions.Top + tlpConditions.PreferredSize.Height + 10
    End Function

    Private Shared Function ConditionText(ByVal oCondition As ITradeCondition, ByVal nCondition As Integer) As String
        Dim sText As String = TL("%1) %2", nCondition + 1, oCondition.ConditionSummary)
        If oCondition.NextStep > 0 Then sText &= " -> " & TL("Step %1", oCondition.NextStep + 1)
        Return sText
    End Function

    Private Sub AddRow(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal nCondition As Integer)
        Dim oCondition As ITradeCondition = oTradePlan.Steps(mnStep).Conditions(nCondition)
        Dim nRow As Integer = tlpConditions.RowCount
        tlpConditions.RowCount += 1
        AddLabel(ConditionText(oCondition, nCondition), nCondition, nRow)
        AddLabel(oCondition.OrdersSummary(oTradePlan.Started, oTradePlan.InitialQuantity, oDP, CTradePlanUtils.GetLastRec(oDP), True), nCondition, nRow, 1)
        If Not mbInactiveMode Then
            Dim lnkAdd As New LinkLabel With {.Text = TL("Add Order"), .AutoSize = True, .Tag = nCondition}
            Dim lnkDelete As New LinkLabel With {.Text = TL("Delete"), .AutoSize = True, .Tag = nCondition}
            AddHandler lnkAdd.LinkClicked, Sub(s, e) RaiseEvent OnAddOrder(Me, New CEventArgs(mnStep, CInt(CType(s, Control).Tag), -1, True))
            AddHandler lnkDelete.LinkClicked, Sub(s, e) RaiseEvent OnDeleteCondition(Me, New CEventArgs(mnStep, CInt(CType(s, Control).Tag), -1, True))
            tlpConditions.Controls.Add(lnkAdd, 2, nRow)
            tlpConditions.Controls.Add(lnkDelete, 3, nRow)
        End If
    End Sub

    Private Sub AddLabel(ByVal sText As String, ByVal nCondition As Integer, ByVal nRow As Integer, Optional ByVal nColumn As Integer = 0)
        Dim oLabel As New Label With {.Text = sText, .AutoSize = True, .Tag = nCondition, .Margin = New Padding(3)}
        If tlpConditions.RowCount <= nRow Then tlpConditions.RowCount = nRow + 1
        AddHandler oLabel.Click, AddressOf Row_Click
        tlpConditions.Controls.Add(oLabel, nColumn, nRow)
    End Sub

    Private Function FindRowControl(ByVal nCondition As Integer, ByVal nColumn As Integer) As Control
        For Each oControl As Control In tlpConditions.Controls
            If TypeOf oControl Is Label AndAlso Not TypeOf oControl Is LinkLabel AndAlso CInt(If(oControl.Tag, -1)) = nCondition AndAlso tlpConditions.GetColumn(oControl) = nColumn Then Return oControl
        Next
        Return Nothing
    End Function

    ''' <summary>A click on a condition's row selects it.</summary>
    Private Sub Row_Click(sender As Object, e As EventArgs)
        Dim nCondition As Integer = CInt(If(CType(sender, Control).Tag, -1))
        If nCondition < 0 Then Exit Sub
        SetSelection(nCondition)
        RaiseEvent OnSelectionChanged(Me, New CEventArgs(mnStep, nCondition, -1, False))
    End Sub

End Class
