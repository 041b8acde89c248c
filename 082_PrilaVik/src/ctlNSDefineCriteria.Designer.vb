Partial Class ctlNSDefineCriteria
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpEditCriteria As System.Windows.Forms.GroupBox
    Friend WithEvents grpRange As System.Windows.Forms.GroupBox
    Friend WithEvents txtLowerValue As System.Windows.Forms.TextBox
    Friend WithEvents txtUpperValue As System.Windows.Forms.TextBox
    Friend WithEvents optRangeLower As System.Windows.Forms.RadioButton
    Friend WithEvents optRangeUpper As System.Windows.Forms.RadioButton
    Friend WithEvents optRangeBoth As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents grpFunctionalFormula As System.Windows.Forms.GroupBox
    Friend WithEvents grpTechnicalFormula As System.Windows.Forms.GroupBox
    Friend WithEvents cboFundamentalFields As System.Windows.Forms.ComboBox
    Friend WithEvents ctlRangeFinderTool As PrilaVik.ctlRangeFinder
    Friend WithEvents ttFundamentalField As System.Windows.Forms.ToolTip
    Friend WithEvents cboAppendField As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFundamentalFormula As System.Windows.Forms.TextBox
    Friend WithEvents lblTechnicalFormula As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpEditCriteria = New System.Windows.Forms.GroupBox()
        Me.grpTechnicalFormula = New System.Windows.Forms.GroupBox()
        Me.lblTechnicalFormula = New System.Windows.Forms.Label()
        Me.grpRange = New System.Windows.Forms.GroupBox()
        Me.txtLowerValue = New System.Windows.Forms.TextBox()
        Me.txtUpperValue = New System.Windows.Forms.TextBox()
        Me.optRangeLower = New System.Windows.Forms.RadioButton()
        Me.optRangeUpper = New System.Windows.Forms.RadioButton()
        Me.optRangeBoth = New System.Windows.Forms.RadioButton()
        Me.cboFundamentalFields = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ctlRangeFinderTool = New PrilaVik.ctlRangeFinder()
        Me.grpFunctionalFormula = New System.Windows.Forms.GroupBox()
        Me.txtFundamentalFormula = New System.Windows.Forms.TextBox()
        Me.cboAppendField = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ttFundamentalField = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpEditCriteria.SuspendLayout()
        Me.grpTechnicalFormula.SuspendLayout()
        Me.grpRange.SuspendLayout()
        Me.grpFunctionalFormula.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpEditCriteria
        '
        Me.grpEditCriteria.Controls.Add(Me.grpRange)
        Me.grpEditCriteria.Controls.Add(Me.grpFunctionalFormula)
        Me.grpEditCriteria.Controls.Add(Me.grpTechnicalFormula)
        Me.grpEditCriteria.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpEditCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpEditCriteria.Location = New System.Drawing.Point(0, 0)
        Me.grpEditCriteria.Name = "grpEditCriteria"
        Me.grpEditCriteria.Size = New System.Drawing.Size(344, 232)
        Me.grpEditCriteria.TabIndex = 9
        Me.grpEditCriteria.TabStop = False
        Me.grpEditCriteria.Text = "Define/Edit Criteria"
        '
        'grpTechnicalFormula
        '
        Me.grpTechnicalFormula.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpTechnicalFormula.Controls.Add(Me.lblTechnicalFormula)
        Me.grpTechnicalFormula.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTechnicalFormula.Location = New System.Drawing.Point(12, 20)
        Me.grpTechnicalFormula.Name = "grpTechnicalFormula"
        Me.grpTechnicalFormula.Size = New System.Drawing.Size(320, 204)
        Me.grpTechnicalFormula.TabIndex = 12
        Me.grpTechnicalFormula.TabStop = False
        '
        'lblTechnicalFormula
        '
        Me.lblTechnicalFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTechnicalFormula.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTechnicalFormula.Location = New System.Drawing.Point(28, 24)
        Me.lblTechnicalFormula.Name = "lblTechnicalFormula"
        Me.lblTechnicalFormula.Size = New System.Drawing.Size(268, 164)
        Me.lblTechnicalFormula.TabIndex = 0
        '
        'grpRange
        '
        Me.grpRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpRange.Controls.Add(Me.txtLowerValue)
        Me.grpRange.Controls.Add(Me.txtUpperValue)
        Me.grpRange.Controls.Add(Me.optRangeLower)
        Me.grpRange.Controls.Add(Me.optRangeUpper)
        Me.grpRange.Controls.Add(Me.optRangeBoth)
        Me.grpRange.Controls.Add(Me.cboFundamentalFields)
        Me.grpRange.Controls.Add(Me.Label8)
        Me.grpRange.Controls.Add(Me.ctlRangeFinderTool)
        Me.grpRange.Location = New System.Drawing.Point(12, 20)
        Me.grpRange.Name = "grpRange"
        Me.grpRange.Size = New System.Drawing.Size(320, 204)
        Me.grpRange.TabIndex = 6
        Me.grpRange.TabStop = False
        '
        'txtLowerValue
        '
        Me.txtLowerValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowerValue.Location = New System.Drawing.Point(80, 160)
        Me.txtLowerValue.Name = "txtLowerValue"
        Me.txtLowerValue.Size = New System.Drawing.Size(92, 20)
        Me.txtLowerValue.TabIndex = 4
        Me.txtLowerValue.Text = ""
        '
        'txtUpperValue
        '
        Me.txtUpperValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUpperValue.Location = New System.Drawing.Point(80, 136)
        Me.txtUpperValue.Name = "txtUpperValue"
        Me.txtUpperValue.Size = New System.Drawing.Size(92, 20)
        Me.txtUpperValue.TabIndex = 3
        Me.txtUpperValue.Text = ""
        '
        'optRangeLower
        '
        Me.optRangeLower.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optRangeLower.Location = New System.Drawing.Point(12, 160)
        Me.optRangeLower.Name = "optRangeLower"
        Me.optRangeLower.Size = New System.Drawing.Size(68, 20)
        Me.optRangeLower.TabIndex = 2
        Me.optRangeLower.Text = "Above"
        '
        'optRangeUpper
        '
        Me.optRangeUpper.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optRangeUpper.Location = New System.Drawing.Point(12, 136)
        Me.optRangeUpper.Name = "optRangeUpper"
        Me.optRangeUpper.Size = New System.Drawing.Size(68, 24)
        Me.optRangeUpper.TabIndex = 1
        Me.optRangeUpper.Text = "Below"
        '
        'optRangeBoth
        '
        Me.optRangeBoth.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optRangeBoth.Checked = True
        Me.optRangeBoth.Location = New System.Drawing.Point(12, 112)
        Me.optRangeBoth.Name = "optRangeBoth"
        Me.optRangeBoth.Size = New System.Drawing.Size(68, 24)
        Me.optRangeBoth.TabIndex = 0
        Me.optRangeBoth.TabStop = True
        Me.optRangeBoth.Text = "Range"
        '
        'cboFundamentalFields
        '
        Me.cboFundamentalFields.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFundamentalFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFundamentalFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboFundamentalFields.Location = New System.Drawing.Point(12, 52)
        Me.cboFundamentalFields.MaxDropDownItems = 10
        Me.cboFundamentalFields.Name = "cboFundamentalFields"
        Me.cboFundamentalFields.Size = New System.Drawing.Size(160, 21)
        Me.cboFundamentalFields.Sorted = True
        Me.cboFundamentalFields.TabIndex = 5
        Me.ttFundamentalField.SetToolTip(Me.cboFundamentalFields, "Sales:")
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(12, 36)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(68, 16)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Select Item:"
        '
        'ctlRangeFinderTool
        '
        Me.ctlRangeFinderTool.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlRangeFinderTool.GraphicOpacity = 255
        Me.ctlRangeFinderTool.Location = New System.Drawing.Point(185, 8)
        Me.ctlRangeFinderTool.Multiplier = 1
        Me.ctlRangeFinderTool.Name = "ctlRangeFinderTool"
        Me.ctlRangeFinderTool.Precision = 0
        Me.ctlRangeFinderTool.RangeColor = System.Drawing.Color.LightSteelBlue
        Me.ctlRangeFinderTool.RangeLowerBarColor = System.Drawing.Color.DarkSlateBlue
        Me.ctlRangeFinderTool.RangeType = PrilaVik.enuRangeType.enuBothUpperandLower
        Me.ctlRangeFinderTool.RangeUpperBarColor = System.Drawing.Color.DarkSlateBlue
        Me.ctlRangeFinderTool.Size = New System.Drawing.Size(132, 192)
        Me.ctlRangeFinderTool.TabIndex = 6
        Me.ctlRangeFinderTool.ValueLowerSlider = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ctlRangeFinderTool.ValueUpperSlider = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'grpFunctionalFormula
        '
        Me.grpFunctionalFormula.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFunctionalFormula.Controls.Add(Me.txtFundamentalFormula)
        Me.grpFunctionalFormula.Controls.Add(Me.cboAppendField)
        Me.grpFunctionalFormula.Controls.Add(Me.Label1)
        Me.grpFunctionalFormula.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFunctionalFormula.Location = New System.Drawing.Point(12, 52)
        Me.grpFunctionalFormula.Name = "grpFunctionalFormula"
        Me.grpFunctionalFormula.Size = New System.Drawing.Size(320, 148)
        Me.grpFunctionalFormula.TabIndex = 11
        Me.grpFunctionalFormula.TabStop = False
        '
        'txtFundamentalFormula
        '
        Me.txtFundamentalFormula.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFundamentalFormula.Location = New System.Drawing.Point(12, 60)
        Me.txtFundamentalFormula.Multiline = True
        Me.txtFundamentalFormula.Name = "txtFundamentalFormula"
        Me.txtFundamentalFormula.Size = New System.Drawing.Size(304, 76)
        Me.txtFundamentalFormula.TabIndex = 8
        Me.txtFundamentalFormula.Text = ""
        '
        'cboAppendField
        '
        Me.cboAppendField.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboAppendField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAppendField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAppendField.Location = New System.Drawing.Point(12, 32)
        Me.cboAppendField.MaxDropDownItems = 10
        Me.cboAppendField.Name = "cboAppendField"
        Me.cboAppendField.Size = New System.Drawing.Size(164, 21)
        Me.cboAppendField.TabIndex = 7
        Me.ttFundamentalField.SetToolTip(Me.cboAppendField, "Sales:")
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Insert Field:"
        '
        'ctlNSDefineCriteria
        '
        Me.Controls.Add(Me.grpEditCriteria)
        Me.Name = "ctlNSDefineCriteria"
        Me.Size = New System.Drawing.Size(344, 236)
        Me.grpEditCriteria.ResumeLayout(False)
        Me.grpTechnicalFormula.ResumeLayout(False)
        Me.grpRange.ResumeLayout(False)
        Me.grpFunctionalFormula.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
