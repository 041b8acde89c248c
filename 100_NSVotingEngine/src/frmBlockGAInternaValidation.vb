Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The GA block's internal validation settings: how the samples are split into validation data
''' sets (all samples, by symbol, or by time slices), how many sets, and for time slices the bars
''' trained on and validated on. In the Strategy Wizard (a parameter delegate) a click reports the
''' setting as a parameter instead. In no folder of this part: written for this project from its
''' caller (frmBlockGASignals), as frmBlockGATuning is.
''' </summary>
Public Class frmBlockGAInternaValidation
    Inherits CallaRo.frmBase

    Private ReadOnly cmbMethod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Private ReadOnly nudDataSets As New NumericUpDown With {.Minimum = 1, .Maximum = 100}
    Private ReadOnly nudTrainBars As New NumericUpDown With {.Minimum = 1, .Maximum = 100000}
    Private ReadOnly nudValidateBars As New NumericUpDown With {.Minimum = 1, .Maximum = 100000}
    Private ReadOnly alblText() As Label = {New Label With {.AutoSize = True}, New Label With {.AutoSize = True}, New Label With {.AutoSize = True}, New Label With {.AutoSize = True}}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim oLayout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        Dim aoControls() As Control = {cmbMethod, nudDataSets, nudTrainBars, nudValidateBars}
        For n As Integer = 0 To 3
            oLayout.Controls.Add(alblText(n))
            oLayout.Controls.Add(aoControls(n))
        Next
        Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}
        oButtons.Controls.AddRange(New Control() {cmdOK, cmdCancel})
        oLayout.Controls.Add(oButtons)
        Controls.Add(oLayout)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        AddHandler cmbMethod.SelectedIndexChanged, Sub() UpdateControls()
        AddHandler cmbMethod.MouseUp, Sub() AddParam("DataSetValidationMethod", enuFieldType.enumList, 0, 2)
        AddHandler nudDataSets.MouseUp, Sub() AddParam("NumValidationDataSets", enuFieldType.enumInteger, 1, 100)
        AddHandler nudTrainBars.MouseUp, Sub() AddParam("ValidationTrainNumBars", enuFieldType.enumInteger, 1, 100000)
        AddHandler nudValidateBars.MouseUp, Sub() AddParam("ValidateNumBars", enuFieldType.enumInteger, 1, 100000)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Internal Validation Settings")
        alblText(0).Text = TL("Validation data sets by:")
        alblText(1).Text = TL("Number of data sets:")
        alblText(2).Text = TL("Training bars:")
        alblText(3).Text = TL("Validation bars:")
        cmbMethod.Items.Clear()
        cmbMethod.Items.AddRange(New Object() {TL("All samples"), TL("Symbol"), TL("Time slices")})
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Public Sub Initialize(ByVal nMethod As DaldeVex.CGADataSet.EnumDataSetMethod, ByVal nNumDataSets As Integer, ByVal nTrainNumBars As Integer,
                          ByVal nValidateNumBars As Integer, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        If cmbMethod.Items.Count = 0 Then TranslateForm()
        cmbMethod.SelectedIndex = Math.Max(0, Math.Min(2, CInt(nMethod)))
        nudDataSets.Value = Math.Max(nudDataSets.Minimum, Math.Min(nudDataSets.Maximum, nNumDataSets))
        nudTrainBars.Value = Math.Max(nudTrainBars.Minimum, Math.Min(nudTrainBars.Maximum, nTrainNumBars))
        nudValidateBars.Value = Math.Max(nudValidateBars.Minimum, Math.Min(nudValidateBars.Maximum, nValidateNumBars))
        UpdateControls()
    End Sub

    Friend Sub GetValues(ByRef nMethod As DaldeVex.CGADataSet.EnumDataSetMethod, ByRef nNumDataSets As Integer, ByRef nTrainNumBars As Integer, ByRef nValidateNumBars As Integer)
        nMethod = CType(Math.Max(0, cmbMethod.SelectedIndex), DaldeVex.CGADataSet.EnumDataSetMethod)
        nNumDataSets = CInt(nudDataSets.Value)
        nTrainNumBars = CInt(nudTrainBars.Value)
        nValidateNumBars = CInt(nudValidateBars.Value)
    End Sub

    Private Sub UpdateControls()
        Dim bTimeSlices As Boolean = cmbMethod.SelectedIndex = CInt(DaldeVex.CGADataSet.EnumDataSetMethod.enuTimeSlices)
        nudTrainBars.Enabled = bTimeSlices
        nudValidateBars.Enabled = bTimeSlices
    End Sub

    Private Sub AddParam(ByVal sParam As String, ByVal nType As enuFieldType, ByVal fMin As Single, ByVal fMax As Single)
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, sParam}, nType, nType = enuFieldType.enumList, fMin, fMax, 1)
    End Sub

End Class
