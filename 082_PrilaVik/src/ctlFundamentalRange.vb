''' <summary>
''' The range editor of a fundamental criteria rule (in no folder; written for this project from
''' its caller frmFundamentalRuleEditor and from the range part of ctlNSDefineCriteria): the field,
''' the kind of range (both bounds, upper only, lower only), the bounds, the field's distribution
''' in the range finder, values or percentiles, and whether each change updates the rule at once.
''' </summary>
Public Class ctlFundamentalRange
    Inherits System.Windows.Forms.UserControl

    Private WithEvents cboField As New ctlFundamentalFieldCombo With {.Location = New Point(0, 0), .Width = 230}
    Private WithEvents optBoth As New RadioButton With {.Text = TL("Between"), .Location = New Point(0, 30), .AutoSize = True, .Checked = True}
    Private WithEvents optUpper As New RadioButton With {.Text = TL("Below"), .Location = New Point(0, 54), .AutoSize = True}
    Private WithEvents optLower As New RadioButton With {.Text = TL("Above"), .Location = New Point(0, 78), .AutoSize = True}
    Private WithEvents numLower As New NumericUpDown With {.Location = New Point(90, 30), .Width = 130, .DecimalPlaces = 3, .Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
    Private WithEvents numUpper As New NumericUpDown With {.Location = New Point(90, 54), .Width = 130, .DecimalPlaces = 3, .Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
    Private WithEvents chkPercent As New CheckBox With {.Text = TL("Percentiles"), .Location = New Point(0, 110), .AutoSize = True}
    Private WithEvents chkInstant As New CheckBox With {.Text = TL("Instant rule update"), .Location = New Point(0, 134), .AutoSize = True}
    Private WithEvents ctlRangeFinderTool As New ctlRangeFinder With {.Location = New Point(236, 0), .Size = New Size(132, 192)}
    Private mbLoading As Boolean

    Public Event CriteriaRuleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        Controls.AddRange(New Control() {cboField, optBoth, optUpper, optLower, numLower, numUpper, chkPercent, chkInstant, ctlRangeFinderTool})
        Size = New Size(368, 210)
    End Sub

    Public Sub Initialize()
        mbLoading = True
        cboField.Initialize()
        ctlRangeFinderTool.Initialize()
        LoadDataPoints()
        mbLoading = False
    End Sub

    ''' <summary>Shows the rule's field, kind of range and bounds</summary>
    Public Sub LoadCriteriaRule(ByVal oCriteriaRule As CCriteriaRule, ByVal bUsingPercent As Boolean)
        mbLoading = True
        chkPercent.Checked = bUsingPercent OrElse oCriteriaRule.IsUsingPercentage
        If oCriteriaRule.FieldShortName <> "" Then cboField.SetSelectedField(oCriteriaRule.FieldShortName, False)
        LoadDataPoints()
        Select Case oCriteriaRule.CriteriaRuleType
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly : optUpper.Checked = True
            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly : optLower.Checked = True
            Case Else : optBoth.Checked = True
        End Select
        numLower.Value = oCriteriaRule.LowerValue
        numUpper.Value = oCriteriaRule.UpperValue
        ShowRange()
        mbLoading = False
    End Sub

    Public Property IsInstantRuleUpdateOn() As Boolean
        Get
            Return chkInstant.Checked
        End Get
        Set(ByVal value As Boolean)
            chkInstant.Checked = value
        End Set
    End Property

    Public Property ShowInstantRuleUpdate() As Boolean
        Get
            Return chkInstant.Visible
        End Get
        Set(ByVal value As Boolean)
            chkInstant.Visible = value
        End Set
    End Property

    Public ReadOnly Property IsUsingPercentages() As Boolean
        Get
            Return chkPercent.Checked
        End Get
    End Property

    Public Property CriteriaRuleType() As enuCriteriaRuleType
        Get
            If optUpper.Checked Then Return enuCriteriaRuleType.enuFundamentalRangeUpperOnly
            If optLower.Checked Then Return enuCriteriaRuleType.enuFundamentalRangeLowerOnly
            Return enuCriteriaRuleType.enuFundamentalRangeBoth
        End Get
        Set(ByVal value As enuCriteriaRuleType)
            optUpper.Checked = (value = enuCriteriaRuleType.enuFundamentalRangeUpperOnly)
            optLower.Checked = (value = enuCriteriaRuleType.enuFundamentalRangeLowerOnly)
            optBoth.Checked = Not optUpper.Checked AndAlso Not optLower.Checked
        End Set
    End Property

    Public ReadOnly Property FieldShortName() As String
        Get
            Return If(cboField.SelectedIndex < 0, "", cboField.SelectedField.sAbbreviation)
        End Get
    End Property

    Public ReadOnly Property FieldDisplayName() As String
        Get
            Return If(cboField.SelectedIndex < 0, "", cboField.SelectedField.sName)
        End Get
    End Property

    Public Property LowerValue() As Decimal
        Get
            Return numLower.Value
        End Get
        Set(ByVal value As Decimal)
            numLower.Value = value
        End Set
    End Property

    Public Property UpperValue() As Decimal
        Get
            Return numUpper.Value
        End Get
        Set(ByVal value As Decimal)
            numUpper.Value = value
        End Set
    End Property

    ' The distribution of the selected field over the database's symbols (its percentile points)
    Private Sub LoadDataPoints()
        Dim adDataPoints() As Double = Nothing
        If FieldShortName <> "" AndAlso goSymbolListManager IsNot Nothing AndAlso goSymbolListManager.GetFieldDataPoints(adDataPoints, FieldShortName) Then
            ctlRangeFinderTool.SetDataPoints(adDataPoints)
        Else
            ctlRangeFinderTool.SetDataPoints(Nothing)
        End If
    End Sub

    Private Sub ShowRange()
        numLower.Enabled = Not optUpper.Checked
        numUpper.Enabled = Not optLower.Checked
        ctlRangeFinderTool.IsUsingPercentages = chkPercent.Checked
        ctlRangeFinderTool.RangeType = If(optUpper.Checked, enuRangeType.enuUpperRangeOnly, If(optLower.Checked, enuRangeType.enuLowerRangeOnly, enuRangeType.enuBothUpperandLower))
        ctlRangeFinderTool.SetPositionsFromValues(numLower.Value, numUpper.Value, True)
    End Sub

    Private Sub OnRangeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optBoth.CheckedChanged, optUpper.CheckedChanged, optLower.CheckedChanged, numLower.ValueChanged, numUpper.ValueChanged, chkPercent.CheckedChanged, cboField.FundamentalFieldChanged
        If mbLoading Then Return
        mbLoading = True
        If sender Is cboField Then LoadDataPoints()
        ShowRange()
        mbLoading = False
        RaiseEvent CriteriaRuleChanged(Me, EventArgs.Empty)
    End Sub

    ' A slider moved in the range finder: its bound is the new value
    Private Sub ctlRangeFinderTool_LowerValueChanged(ByVal sender As Object, ByVal dNewValue As Decimal) Handles ctlRangeFinderTool.LowerValueChanged
        If Not mbLoading Then numLower.Value = dNewValue
    End Sub

    Private Sub ctlRangeFinderTool_UpperValueChanged(ByVal sender As Object, ByVal dNewValue As Decimal) Handles ctlRangeFinderTool.UpperValueChanged
        If Not mbLoading Then numUpper.Value = dNewValue
    End Sub

End Class
