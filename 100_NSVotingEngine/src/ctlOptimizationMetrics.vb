Option Strict On
Option Explicit On

Imports CallaRo.modLocalize
Imports PelviLix

''' <summary>
''' How a block measures its signals when it optimizes: each signal's trade exits at the next pivot
''' point (NPP, of a term) and/or after N bars (N-Bar), or on the reversing signal, and the result
''' is rated by the "optimize by" figure. The block keeps the two stops and the settings; this
''' control edits them, and its shared members load and save them (section General: NBarEnabled,
''' NumBars, NPPEnabled, Term, ReversingSignal, OptimizeBy) and fill the "optimize by" lists.
''' In no folder of this part: written for this project from its callers (the Advisor Filtering,
''' Systems and Filter blocks and their controls, the Orders form).
''' </summary>
Public Class ctlOptimizationMetrics
    Inherits CallaRo.ctlBase

    Private ReadOnly chkNPP As New CheckBox With {.AutoSize = True}
    Private ReadOnly cmbTerm As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
    Private ReadOnly chkNBar As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtNumBars As New TextBox With {.Width = 50}
    Private ReadOnly chkReversing As New CheckBox With {.AutoSize = True}
    Private ReadOnly cmbOptimizeBy As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
    Private ReadOnly lblOptimizeBy As New Label With {.AutoSize = True}
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ' The figures a block can be optimized by, as the lists show them
    Private Shared ReadOnly manOptimizeBy() As enuCalculationType = {enuCalculationType.enuOptNetProfit, enuCalculationType.enuOptimizeMaxAPR, enuCalculationType.enuOptProfitPerTrade, enuCalculationType.enuOptNumTrades}
    Private Shared ReadOnly masOptimizeBy() As String = {"Net Profit", "APR", "Profit per Trade", "Number of Trades"}

    Public Sub New()
        MyBase.New()
        cmbTerm.Items.AddRange(New Object() {TL("Short Term"), TL("Medium Term"), TL("Long Term")})
        Dim oLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True}
        oLayout.Controls.Add(chkNPP, 0, 0) : oLayout.Controls.Add(cmbTerm, 1, 0)
        oLayout.Controls.Add(chkNBar, 0, 1) : oLayout.Controls.Add(txtNumBars, 1, 1)
        oLayout.Controls.Add(chkReversing, 0, 2)
        oLayout.Controls.Add(lblOptimizeBy, 0, 3) : oLayout.Controls.Add(cmbOptimizeBy, 1, 3)
        Controls.Add(oLayout)
        Size = New Size(330, 120)
        AddHandler chkNPP.Click, AddressOf Parameter_Click
        AddHandler cmbTerm.Click, AddressOf Parameter_Click
        AddHandler chkNBar.Click, AddressOf Parameter_Click
        AddHandler txtNumBars.Click, AddressOf Parameter_Click
        AddHandler chkReversing.Click, AddressOf Parameter_Click
        AddHandler cmbOptimizeBy.Click, AddressOf Parameter_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        chkNPP.Text = TL("Exit at the next pivot point")
        chkNBar.Text = TL("Exit after (bars)")
        chkReversing.Text = TL("Exit on reversing signals")
        lblOptimizeBy.Text = TL("Optimize by:")
    End Sub

    Public Sub Initialize(ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As enuCalculationType,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        chkNPP.Checked = oStopNPP IsNot Nothing AndAlso oStopNPP.Enabled
        cmbTerm.SelectedIndex = If(oStopNPP Is Nothing, 1, Math.Max(0, Math.Min(2, CInt(oStopNPP.Term) - CInt(enuTerm.Short))))
        chkNBar.Checked = oStopNBar IsNot Nothing AndAlso oStopNBar.Enabled
        txtNumBars.Text = If(oStopNBar Is Nothing, "5", oStopNBar.ParameterValue(0).ToString)
        chkReversing.Checked = bReversingSignals
        SetOptimizeByComboBox(cmbOptimizeBy, nOptimizeBy)
        mdelAddParam = delAddParam
    End Sub

    ''' <summary>Writes the edited settings into the two stops and the ByRef values</summary>
    Public Sub GetValues(ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByRef bReversingSignals As Boolean, ByRef nOptimizeBy As enuCalculationType)
        If oStopNPP IsNot Nothing Then
            oStopNPP.Enabled = chkNPP.Checked
            oStopNPP.Term = CType(CInt(enuTerm.Short) + cmbTerm.SelectedIndex, enuTerm)
        End If
        If oStopNBar IsNot Nothing Then
            oStopNBar.Enabled = chkNBar.Checked
            oStopNBar.ParameterValue(0) = CSng(txtNumBars.Text)
        End If
        bReversingSignals = chkReversing.Checked
        nOptimizeBy = GetOptimizeByComboBoxValue(cmbOptimizeBy)
    End Sub

    Friend Function ValidateInput() As Boolean
        If Not IsNumeric(txtNumBars.Text) OrElse CSng(txtNumBars.Text) < 1 Then
            MsgBox(TL("The number of bars needs to be a positive number!"), MsgBoxStyle.Exclamation)
            Return False
        End If
        If Not (chkNPP.Checked Or chkNBar.Checked Or chkReversing.Checked) Then
            MsgBox(TL("Choose at least one way to exit the trades!"), MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    ' With a parameter delegate (the Strategy Wizard), a click reports the setting as a parameter
    Private Sub Parameter_Click(ByVal sender As Object, ByVal e As EventArgs)
        If mdelAddParam Is Nothing Then Return
        Dim asKeys(2) As String
        If sender Is chkNPP OrElse sender Is chkNBar Then
            asKeys(2) = "Performance"
            mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 0, 1, 1)
        ElseIf sender Is cmbTerm Then
            asKeys(2) = "Term"
            mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 0, 2, 1)
        ElseIf sender Is txtNumBars Then
            asKeys(2) = "NumBars"
            mdelAddParam.Invoke(asKeys, enuFieldType.enumInteger, False, 1, 100, 1)
        ElseIf sender Is chkReversing Then
            asKeys(2) = "ReversingSignal"
            mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 0, 1, 1)
        Else
            asKeys(2) = "OptimizeBy"
            mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 0, manOptimizeBy.Length - 1, 1)
        End If
    End Sub

#Region " Shared "
    Public Shared Sub SetOptimizeByComboBox(ByVal cmb As ComboBox, ByVal nOptimizeBy As enuCalculationType)
        cmb.Items.Clear()
        For Each sName As String In masOptimizeBy
            cmb.Items.Add(TL(sName))
        Next
        cmb.SelectedIndex = Math.Max(0, Array.IndexOf(manOptimizeBy, nOptimizeBy))
    End Sub

    Public Shared Function GetOptimizeByComboBoxValue(ByVal cmb As ComboBox) As enuCalculationType
        Return manOptimizeBy(Math.Max(0, cmb.SelectedIndex))
    End Function

    ''' <summary>
    ''' Makes the two stops (the next-pivot-point stop enabled by default where bNPPDefault) with
    ''' their stored settings, and the stops block that measures the signals with the enabled ones
    ''' (and on reversing signals where set)
    ''' </summary>
    Public Shared Sub LoadSettings(ByVal oIni As CIni, ByRef oStops As CBlockStops, ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByVal bNPPDefault As Boolean,
                                   ByRef bReversingSignals As Boolean, ByVal bReversingDefault As Boolean, ByRef nOptimizeBy As enuCalculationType, ByVal nOptimizeByDefault As enuCalculationType)
        oStopNBar = New NorriVo.CStops_NBar
        oStopNPP = New NorriVo.CStops_NextPivotPoint
        oStopNPP.Enabled = oIni.LoadData("General", "NPPEnabled", bNPPDefault)
        oStopNPP.Term = CType(oIni.LoadData("General", "Term", CInt(enuTerm.Medium)), enuTerm)
        oStopNBar.Enabled = oIni.LoadData("General", "NBarEnabled", Not bNPPDefault)
        oStopNBar.ParameterValue(0) = oIni.LoadData("General", "NumBars", 5.0F)
        bReversingSignals = oIni.LoadData("General", "ReversingSignal", bReversingDefault)
        nOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(nOptimizeByDefault)), enuCalculationType)
        oStops = New CBlockStops
        oStops.ReversingSignals = bReversingSignals
        If oStopNPP.Enabled Then oStops.AddStop(oStopNPP)
        If oStopNBar.Enabled Then oStops.AddStop(oStopNBar)
    End Sub

    Public Shared Sub SaveSettings(ByVal oIni As CIni, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As enuCalculationType)
        If oStopNPP IsNot Nothing Then
            oIni.SaveData("General", "NPPEnabled", oStopNPP.Enabled)
            oIni.SaveData("General", "Term", CInt(oStopNPP.Term))
        End If
        If oStopNBar IsNot Nothing Then
            oIni.SaveData("General", "NBarEnabled", oStopNBar.Enabled)
            oIni.SaveData("General", "NumBars", oStopNBar.ParameterValue(0))
        End If
        oIni.SaveData("General", "ReversingSignal", bReversingSignals)
        oIni.SaveData("General", "OptimizeBy", CInt(nOptimizeBy))
    End Sub
#End Region

End Class
