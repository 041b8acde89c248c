Imports CallaRo.modLocalize

''' <summary>
''' The target page of the AI blocks' forms (NN Score, GA Signals): what a signal's trade is
''' measured by (the network's target types or the GA's fitness types, listed from the enum the
''' caller hands in; a VBA one takes a long and a short formula), its parameter, how the trade
''' exits (next pivot point of a term, N bars), the window (the GA's most positions) and, for the
''' GA, recency weighting and the penalty function. Dirty tells a change, NeedSamples one the
''' collected samples depend on (the target, its parameter and formulas, the exits).
''' In no folder of this part: written for this project from its callers.
''' </summary>
Public Class ctlAITarget
    Inherits CallaRo.ctlBase

    Private ReadOnly cmbTarget As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private ReadOnly txtParameter As New TextBox With {.Width = 60}
    Private ReadOnly txtVBALong As New TextBox With {.Width = 300}
    Private ReadOnly txtVBAShort As New TextBox With {.Width = 300}
    Private ReadOnly chkNPP As New CheckBox With {.AutoSize = True}
    Private ReadOnly cmbTerm As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100}
    Private ReadOnly chkNBar As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtNumBars As New TextBox With {.Width = 60}
    Private ReadOnly txtWindow As New TextBox With {.Width = 60}
    Private ReadOnly chkRecency As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtWeighting As New TextBox With {.Width = 60}
    Private ReadOnly chkPenalty As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtPenalty As New TextBox With {.Width = 60}
    Private ReadOnly lblTarget As New Label With {.AutoSize = True}
    Private ReadOnly lblParameter As New Label With {.AutoSize = True}
    Private ReadOnly lblVBALong As New Label With {.AutoSize = True}
    Private ReadOnly lblVBAShort As New Label With {.AutoSize = True}
    Private ReadOnly lblWindow As New Label With {.AutoSize = True}

    Private manTargets() As Integer = New Integer() {}
    Private mbGA As Boolean
    Private mbResearch As Boolean
    Private msInitial As String = ""
    Private msInitialSamples As String = ""
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        cmbTerm.Items.AddRange(New Object() {TL("Short Term"), TL("Medium Term"), TL("Long Term")})
        Dim oLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True}
        oLayout.Controls.Add(lblTarget) : oLayout.Controls.Add(cmbTarget)
        oLayout.Controls.Add(lblParameter) : oLayout.Controls.Add(txtParameter)
        oLayout.Controls.Add(lblVBALong) : oLayout.Controls.Add(txtVBALong)
        oLayout.Controls.Add(lblVBAShort) : oLayout.Controls.Add(txtVBAShort)
        oLayout.Controls.Add(chkNPP) : oLayout.Controls.Add(cmbTerm)
        oLayout.Controls.Add(chkNBar) : oLayout.Controls.Add(txtNumBars)
        oLayout.Controls.Add(lblWindow) : oLayout.Controls.Add(txtWindow)
        oLayout.Controls.Add(chkRecency) : oLayout.Controls.Add(txtWeighting)
        oLayout.Controls.Add(chkPenalty) : oLayout.Controls.Add(txtPenalty)
        Controls.Add(oLayout)
        Size = New Size(440, 260)
        AddHandler cmbTarget.SelectedIndexChanged, AddressOf UpdateControls
        AddHandler chkRecency.CheckedChanged, AddressOf UpdateControls
        AddHandler chkPenalty.CheckedChanged, AddressOf UpdateControls
    End Sub

    Protected Overrides Sub TranslateForm()
        lblTarget.Text = TL("Target:")
        lblParameter.Text = TL("Parameter:")
        lblVBALong.Text = TL("Long target formula:")
        lblVBAShort.Text = TL("Short target formula:")
        chkNPP.Text = TL("Exit at the next pivot point")
        chkNBar.Text = TL("Exit after (bars)")
        chkRecency.Text = TL("Recency weighting")
        chkPenalty.Text = TL("Penalty function")
    End Sub

    ''' <summary>nTargetType: a member of the target (or fitness) enum; its members fill the list</summary>
    Public Sub Initialize(ByVal sProject As String, ByVal sBaseName As String, ByVal oStopNBar As CallaRo.CStopBase, ByVal oStopNPP As CallaRo.CStopBase,
                          ByVal nTargetType As [Enum], ByVal bGA As Boolean, ByVal bResearch As Boolean, ByVal fParameter As Single,
                          ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, ByVal nWindow As Integer, ByVal bRecencyWeighting As Boolean,
                          ByVal fWeightingCoefficient As Single, ByVal bPenaltyFunction As Boolean, ByVal fPenaltyMultiplier As Single,
                          ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mbGA = bGA
        mbResearch = bResearch
        mdelAddParam = delAddParam
        lblWindow.Text = If(bGA, TL("Most positions:"), TL("Window:"))
        cmbTarget.Items.Clear()
        Dim lstTargets As New List(Of Integer)
        For Each oValue As Object In [Enum].GetValues(nTargetType.GetType)
            If lstTargets.Contains(CInt(oValue)) Then Continue For
            lstTargets.Add(CInt(oValue))
            cmbTarget.Items.Add(TL([Enum].GetName(nTargetType.GetType, oValue)))
        Next
        manTargets = lstTargets.ToArray
        cmbTarget.SelectedIndex = Math.Max(0, Array.IndexOf(manTargets, Convert.ToInt32(nTargetType)))
        txtParameter.Text = fParameter.ToString
        txtVBALong.Text = If(sVBATargetLong, "")
        txtVBAShort.Text = If(sVBATargetShort, "")
        chkNPP.Checked = oStopNPP IsNot Nothing AndAlso oStopNPP.Enabled
        cmbTerm.SelectedIndex = If(oStopNPP Is Nothing, 1, Math.Max(0, Math.Min(2, CInt(oStopNPP.Term) - CInt(CallaRo.enuTerm.Short))))
        chkNBar.Checked = oStopNBar IsNot Nothing AndAlso oStopNBar.Enabled
        txtNumBars.Text = If(oStopNBar Is Nothing, "5", oStopNBar.ParameterValue(0).ToString)
        txtWindow.Text = nWindow.ToString
        chkRecency.Checked = bRecencyWeighting
        txtWeighting.Text = fWeightingCoefficient.ToString
        chkPenalty.Checked = bPenaltyFunction
        txtPenalty.Text = fPenaltyMultiplier.ToString
        chkRecency.Visible = bGA : txtWeighting.Visible = bGA
        chkPenalty.Visible = bGA : txtPenalty.Visible = bGA
        Enabled = delAddParam Is Nothing
        UpdateControls(Nothing, EventArgs.Empty)
        msInitial = State(True)
        msInitialSamples = State(False)
    End Sub

    Public Sub GetValues(ByRef oStopNBar As CallaRo.CStopBase, ByRef oStopNPP As CallaRo.CStopBase, ByRef nTargetType As Integer, ByRef fParameter As Single,
                         ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef nWindow As Integer, ByRef bRecencyWeighting As Boolean,
                         ByRef fWeightingCoefficient As Single, ByRef bPenaltyFunction As Boolean, ByRef fPenaltyMultiplier As Single)
        If oStopNBar Is Nothing Then oStopNBar = New NorriVo.CStops_NBar
        If oStopNPP Is Nothing Then oStopNPP = New NorriVo.CStops_NextPivotPoint
        oStopNPP.Enabled = chkNPP.Checked
        oStopNPP.Term = CType(CInt(CallaRo.enuTerm.Short) + cmbTerm.SelectedIndex, CallaRo.enuTerm)
        oStopNBar.Enabled = chkNBar.Checked
        oStopNBar.ParameterValue(0) = CSng(Val(txtNumBars.Text))
        nTargetType = manTargets(Math.Max(0, cmbTarget.SelectedIndex))
        fParameter = CSng(Val(txtParameter.Text))
        sVBATargetLong = txtVBALong.Text.Trim
        sVBATargetShort = txtVBAShort.Text.Trim
        nWindow = CInt(Val(txtWindow.Text))
        bRecencyWeighting = chkRecency.Checked
        fWeightingCoefficient = CSng(Val(txtWeighting.Text))
        bPenaltyFunction = chkPenalty.Checked
        fPenaltyMultiplier = CSng(Val(txtPenalty.Text))
    End Sub

    Public Function ValidateInput() As Boolean
        If Not IsNumeric(txtParameter.Text) Then Return Invalid(TL("The target parameter needs to be a number!"), txtParameter)
        If Not IsNumeric(txtNumBars.Text) OrElse Val(txtNumBars.Text) < 1 Then Return Invalid(TL("The number of bars needs to be a positive number!"), txtNumBars)
        If Not chkNPP.Checked AndAlso Not chkNBar.Checked Then Return Invalid(TL("Choose at least one way to exit the trades!"), chkNPP)
        If IsVBATarget() AndAlso txtVBALong.Text.Trim.Length = 0 AndAlso txtVBAShort.Text.Trim.Length = 0 Then Return Invalid(TL("Enter a target formula!"), txtVBALong)
        If Not IsNumeric(txtWindow.Text) OrElse Val(txtWindow.Text) < 0 Then Return Invalid(TL("The window needs to be a positive number!"), txtWindow)
        If mbGA AndAlso (Not IsNumeric(txtWeighting.Text) OrElse Not IsNumeric(txtPenalty.Text)) Then Return Invalid(TL("The weighting and the penalty need to be numbers!"), txtWeighting)
        Return True
    End Function

    Private Function Invalid(ByVal sMessage As String, ByVal oControl As Control) As Boolean
        MsgBox(sMessage, MsgBoxStyle.Exclamation)
        oControl.Focus()
        Return False
    End Function

    Public ReadOnly Property Dirty() As Boolean
        Get
            Return State(True) <> msInitial
        End Get
    End Property

    Public ReadOnly Property NeedSamples() As Boolean
        Get
            Return State(False) <> msInitialSamples
        End Get
    End Property

    ' The settings as text: the ones the samples depend on, or all of them
    Private Function State(ByVal bAll As Boolean) As String
        Dim s As String = String.Join("|", cmbTarget.SelectedIndex, txtParameter.Text, txtVBALong.Text, txtVBAShort.Text, chkNPP.Checked, cmbTerm.SelectedIndex, chkNBar.Checked, txtNumBars.Text)
        If bAll Then s &= "|" & String.Join("|", txtWindow.Text, chkRecency.Checked, txtWeighting.Text, chkPenalty.Checked, txtPenalty.Text)
        Return s
    End Function

    Private Function IsVBATarget() As Boolean
        Return cmbTarget.SelectedItem IsNot Nothing AndAlso CStr(cmbTarget.SelectedItem).IndexOf("VBA", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Private Sub UpdateControls(ByVal sender As Object, ByVal e As EventArgs)
        Dim bVBA As Boolean = IsVBATarget()
        txtVBALong.Enabled = bVBA
        txtVBAShort.Enabled = bVBA
        txtWeighting.Enabled = chkRecency.Checked
        txtPenalty.Enabled = chkPenalty.Checked
    End Sub

End Class
