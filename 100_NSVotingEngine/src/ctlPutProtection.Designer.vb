<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlPutProtection
    Inherits CallaRo.ctlBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numProtectionLevel3 = New System.Windows.Forms.NumericUpDown()
        Me.numProtectionLevel2 = New System.Windows.Forms.NumericUpDown()
        Me.numProtectionLevel1 = New System.Windows.Forms.NumericUpDown()
        Me.cmbAboveBellow3 = New System.Windows.Forms.ComboBox()
        Me.cmbAboveBellow2 = New System.Windows.Forms.ComboBox()
        Me.cmbPutCall3 = New System.Windows.Forms.ComboBox()
        Me.cmbPutCall2 = New System.Windows.Forms.ComboBox()
        Me.cmbAction3 = New System.Windows.Forms.ComboBox()
        Me.cmbAboveBellow1 = New System.Windows.Forms.ComboBox()
        Me.cmbAction2 = New System.Windows.Forms.ComboBox()
        Me.chkOptionContract3 = New System.Windows.Forms.CheckBox()
        Me.cmbPutCall1 = New System.Windows.Forms.ComboBox()
        Me.chkOptionContract2 = New System.Windows.Forms.CheckBox()
        Me.cmbAction1 = New System.Windows.Forms.ComboBox()
        Me.chkOptionContract1 = New System.Windows.Forms.CheckBox()
        Me.chkInverseSymbol = New System.Windows.Forms.CheckBox()
        Me.chkRecalcLevelAlways = New System.Windows.Forms.CheckBox()
        Me.chkOnlyAdjustWhenIncreasing = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optProtectCurrentExposure = New System.Windows.Forms.RadioButton()
        Me.optProtectWholeAccount = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMinimumIncreaseInExposure = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtMinimumMovetoAdjust = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPutResumeLevel = New System.Windows.Forms.TextBox()
        Me.chkApplyIndexPutProtection = New System.Windows.Forms.CheckBox()
        Me.chkPutResumeTrading = New System.Windows.Forms.CheckBox()
        Me.chkPutClosePositions = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtRollDays = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPutSymbol = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.numProtectionLevel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numProtectionLevel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numProtectionLevel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.GroupBox2)
        Me.GroupBox7.Controls.Add(Me.chkInverseSymbol)
        Me.GroupBox7.Controls.Add(Me.chkRecalcLevelAlways)
        Me.GroupBox7.Controls.Add(Me.chkOnlyAdjustWhenIncreasing)
        Me.GroupBox7.Controls.Add(Me.GroupBox1)
        Me.GroupBox7.Controls.Add(Me.Label7)
        Me.GroupBox7.Controls.Add(Me.txtMinimumIncreaseInExposure)
        Me.GroupBox7.Controls.Add(Me.Label8)
        Me.GroupBox7.Controls.Add(Me.txtMinimumMovetoAdjust)
        Me.GroupBox7.Controls.Add(Me.Label6)
        Me.GroupBox7.Controls.Add(Me.Label5)
        Me.GroupBox7.Controls.Add(Me.txtPutResumeLevel)
        Me.GroupBox7.Controls.Add(Me.chkApplyIndexPutProtection)
        Me.GroupBox7.Controls.Add(Me.chkPutResumeTrading)
        Me.GroupBox7.Controls.Add(Me.chkPutClosePositions)
        Me.GroupBox7.Controls.Add(Me.Label4)
        Me.GroupBox7.Controls.Add(Me.txtRollDays)
        Me.GroupBox7.Controls.Add(Me.Label3)
        Me.GroupBox7.Controls.Add(Me.txtPutSymbol)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 2)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(437, 381)
        Me.GroupBox7.TabIndex = 18
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Options Hedging"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.numProtectionLevel3)
        Me.GroupBox2.Controls.Add(Me.numProtectionLevel2)
        Me.GroupBox2.Controls.Add(Me.numProtectionLevel1)
        Me.GroupBox2.Controls.Add(Me.cmbAboveBellow3)
        Me.GroupBox2.Controls.Add(Me.cmbAboveBellow2)
        Me.GroupBox2.Controls.Add(Me.cmbPutCall3)
        Me.GroupBox2.Controls.Add(Me.cmbPutCall2)
        Me.GroupBox2.Controls.Add(Me.cmbAction3)
        Me.GroupBox2.Controls.Add(Me.cmbAboveBellow1)
        Me.GroupBox2.Controls.Add(Me.cmbAction2)
        Me.GroupBox2.Controls.Add(Me.chkOptionContract3)
        Me.GroupBox2.Controls.Add(Me.cmbPutCall1)
        Me.GroupBox2.Controls.Add(Me.chkOptionContract2)
        Me.GroupBox2.Controls.Add(Me.cmbAction1)
        Me.GroupBox2.Controls.Add(Me.chkOptionContract1)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 80)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(421, 93)
        Me.GroupBox2.TabIndex = 33
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Option's Contracts to Use"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(349, 70)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(63, 13)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "Index Value"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(349, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(63, 13)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "Index Value"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(238, 70)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 13)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "%"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(238, 47)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(15, 13)
        Me.Label12.TabIndex = 35
        Me.Label12.Text = "%"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(238, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 13)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "%"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(349, 25)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(63, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Index Value"
        '
        'numProtectionLevel3
        '
        Me.numProtectionLevel3.Location = New System.Drawing.Point(192, 66)
        Me.numProtectionLevel3.Name = "numProtectionLevel3"
        Me.numProtectionLevel3.Size = New System.Drawing.Size(45, 20)
        Me.numProtectionLevel3.TabIndex = 34
        '
        'numProtectionLevel2
        '
        Me.numProtectionLevel2.Location = New System.Drawing.Point(192, 43)
        Me.numProtectionLevel2.Name = "numProtectionLevel2"
        Me.numProtectionLevel2.Size = New System.Drawing.Size(45, 20)
        Me.numProtectionLevel2.TabIndex = 34
        '
        'numProtectionLevel1
        '
        Me.numProtectionLevel1.Location = New System.Drawing.Point(192, 20)
        Me.numProtectionLevel1.Name = "numProtectionLevel1"
        Me.numProtectionLevel1.Size = New System.Drawing.Size(45, 20)
        Me.numProtectionLevel1.TabIndex = 34
        '
        'cmbAboveBellow3
        '
        Me.cmbAboveBellow3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAboveBellow3.FormattingEnabled = True
        Me.cmbAboveBellow3.Items.AddRange(New Object() {"Above", "Bellow"})
        Me.cmbAboveBellow3.Location = New System.Drawing.Point(255, 66)
        Me.cmbAboveBellow3.Name = "cmbAboveBellow3"
        Me.cmbAboveBellow3.Size = New System.Drawing.Size(92, 21)
        Me.cmbAboveBellow3.TabIndex = 33
        '
        'cmbAboveBellow2
        '
        Me.cmbAboveBellow2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAboveBellow2.FormattingEnabled = True
        Me.cmbAboveBellow2.Items.AddRange(New Object() {"Above", "Bellow"})
        Me.cmbAboveBellow2.Location = New System.Drawing.Point(255, 43)
        Me.cmbAboveBellow2.Name = "cmbAboveBellow2"
        Me.cmbAboveBellow2.Size = New System.Drawing.Size(92, 21)
        Me.cmbAboveBellow2.TabIndex = 33
        '
        'cmbPutCall3
        '
        Me.cmbPutCall3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPutCall3.FormattingEnabled = True
        Me.cmbPutCall3.Items.AddRange(New Object() {"Call", "Put"})
        Me.cmbPutCall3.Location = New System.Drawing.Point(124, 65)
        Me.cmbPutCall3.Name = "cmbPutCall3"
        Me.cmbPutCall3.Size = New System.Drawing.Size(62, 21)
        Me.cmbPutCall3.TabIndex = 33
        '
        'cmbPutCall2
        '
        Me.cmbPutCall2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPutCall2.FormattingEnabled = True
        Me.cmbPutCall2.Items.AddRange(New Object() {"Call", "Put"})
        Me.cmbPutCall2.Location = New System.Drawing.Point(124, 42)
        Me.cmbPutCall2.Name = "cmbPutCall2"
        Me.cmbPutCall2.Size = New System.Drawing.Size(62, 21)
        Me.cmbPutCall2.TabIndex = 33
        '
        'cmbAction3
        '
        Me.cmbAction3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAction3.FormattingEnabled = True
        Me.cmbAction3.Items.AddRange(New Object() {"Buy", "Sell"})
        Me.cmbAction3.Location = New System.Drawing.Point(34, 65)
        Me.cmbAction3.Name = "cmbAction3"
        Me.cmbAction3.Size = New System.Drawing.Size(83, 21)
        Me.cmbAction3.TabIndex = 33
        '
        'cmbAboveBellow1
        '
        Me.cmbAboveBellow1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAboveBellow1.FormattingEnabled = True
        Me.cmbAboveBellow1.Items.AddRange(New Object() {"Above", "Bellow"})
        Me.cmbAboveBellow1.Location = New System.Drawing.Point(255, 19)
        Me.cmbAboveBellow1.Name = "cmbAboveBellow1"
        Me.cmbAboveBellow1.Size = New System.Drawing.Size(92, 21)
        Me.cmbAboveBellow1.TabIndex = 33
        '
        'cmbAction2
        '
        Me.cmbAction2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAction2.FormattingEnabled = True
        Me.cmbAction2.Items.AddRange(New Object() {"Buy", "Sell"})
        Me.cmbAction2.Location = New System.Drawing.Point(34, 42)
        Me.cmbAction2.Name = "cmbAction2"
        Me.cmbAction2.Size = New System.Drawing.Size(83, 21)
        Me.cmbAction2.TabIndex = 33
        '
        'chkOptionContract3
        '
        Me.chkOptionContract3.AutoSize = True
        Me.chkOptionContract3.Location = New System.Drawing.Point(15, 69)
        Me.chkOptionContract3.Name = "chkOptionContract3"
        Me.chkOptionContract3.Size = New System.Drawing.Size(15, 14)
        Me.chkOptionContract3.TabIndex = 32
        Me.chkOptionContract3.UseVisualStyleBackColor = True
        '
        'cmbPutCall1
        '
        Me.cmbPutCall1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPutCall1.FormattingEnabled = True
        Me.cmbPutCall1.Items.AddRange(New Object() {"Call", "Put"})
        Me.cmbPutCall1.Location = New System.Drawing.Point(124, 19)
        Me.cmbPutCall1.Name = "cmbPutCall1"
        Me.cmbPutCall1.Size = New System.Drawing.Size(62, 21)
        Me.cmbPutCall1.TabIndex = 33
        '
        'chkOptionContract2
        '
        Me.chkOptionContract2.AutoSize = True
        Me.chkOptionContract2.Location = New System.Drawing.Point(15, 46)
        Me.chkOptionContract2.Name = "chkOptionContract2"
        Me.chkOptionContract2.Size = New System.Drawing.Size(15, 14)
        Me.chkOptionContract2.TabIndex = 32
        Me.chkOptionContract2.UseVisualStyleBackColor = True
        '
        'cmbAction1
        '
        Me.cmbAction1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAction1.FormattingEnabled = True
        Me.cmbAction1.Items.AddRange(New Object() {"Buy", "Sell"})
        Me.cmbAction1.Location = New System.Drawing.Point(34, 19)
        Me.cmbAction1.Name = "cmbAction1"
        Me.cmbAction1.Size = New System.Drawing.Size(83, 21)
        Me.cmbAction1.TabIndex = 33
        '
        'chkOptionContract1
        '
        Me.chkOptionContract1.AutoSize = True
        Me.chkOptionContract1.Location = New System.Drawing.Point(15, 23)
        Me.chkOptionContract1.Name = "chkOptionContract1"
        Me.chkOptionContract1.Size = New System.Drawing.Size(15, 14)
        Me.chkOptionContract1.TabIndex = 32
        Me.chkOptionContract1.UseVisualStyleBackColor = True
        '
        'chkInverseSymbol
        '
        Me.chkInverseSymbol.AutoSize = True
        Me.chkInverseSymbol.Location = New System.Drawing.Point(288, 180)
        Me.chkInverseSymbol.Name = "chkInverseSymbol"
        Me.chkInverseSymbol.Size = New System.Drawing.Size(92, 17)
        Me.chkInverseSymbol.TabIndex = 31
        Me.chkInverseSymbol.Text = "Inverse (Calls)"
        Me.chkInverseSymbol.UseVisualStyleBackColor = True
        '
        'chkRecalcLevelAlways
        '
        Me.chkRecalcLevelAlways.AutoSize = True
        Me.chkRecalcLevelAlways.Location = New System.Drawing.Point(219, 308)
        Me.chkRecalcLevelAlways.Name = "chkRecalcLevelAlways"
        Me.chkRecalcLevelAlways.Size = New System.Drawing.Size(166, 17)
        Me.chkRecalcLevelAlways.TabIndex = 30
        Me.chkRecalcLevelAlways.Text = "Recalculate Level at Rollover"
        Me.chkRecalcLevelAlways.UseVisualStyleBackColor = True
        '
        'chkOnlyAdjustWhenIncreasing
        '
        Me.chkOnlyAdjustWhenIncreasing.AutoSize = True
        Me.chkOnlyAdjustWhenIncreasing.Location = New System.Drawing.Point(219, 256)
        Me.chkOnlyAdjustWhenIncreasing.Name = "chkOnlyAdjustWhenIncreasing"
        Me.chkOnlyAdjustWhenIncreasing.Size = New System.Drawing.Size(163, 17)
        Me.chkOnlyAdjustWhenIncreasing.TabIndex = 30
        Me.chkOnlyAdjustWhenIncreasing.Text = "Only Adjust When Increasing"
        Me.chkOnlyAdjustWhenIncreasing.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optProtectCurrentExposure)
        Me.GroupBox1.Controls.Add(Me.optProtectWholeAccount)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(422, 40)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        '
        'optProtectCurrentExposure
        '
        Me.optProtectCurrentExposure.AutoSize = True
        Me.optProtectCurrentExposure.Location = New System.Drawing.Point(205, 14)
        Me.optProtectCurrentExposure.Name = "optProtectCurrentExposure"
        Me.optProtectCurrentExposure.Size = New System.Drawing.Size(167, 17)
        Me.optProtectCurrentExposure.TabIndex = 0
        Me.optProtectCurrentExposure.TabStop = True
        Me.optProtectCurrentExposure.Text = "Only Protect Current Exposure"
        Me.optProtectCurrentExposure.UseVisualStyleBackColor = True
        '
        'optProtectWholeAccount
        '
        Me.optProtectWholeAccount.AutoSize = True
        Me.optProtectWholeAccount.Location = New System.Drawing.Point(30, 14)
        Me.optProtectWholeAccount.Name = "optProtectWholeAccount"
        Me.optProtectWholeAccount.Size = New System.Drawing.Size(166, 17)
        Me.optProtectWholeAccount.TabIndex = 0
        Me.optProtectWholeAccount.TabStop = True
        Me.optProtectWholeAccount.Text = "Protect Whole Account Value"
        Me.optProtectWholeAccount.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(287, 235)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(123, 13)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "% Since Last Adjustment"
        '
        'txtMinimumIncreaseInExposure
        '
        Me.txtMinimumIncreaseInExposure.Location = New System.Drawing.Point(219, 232)
        Me.txtMinimumIncreaseInExposure.Name = "txtMinimumIncreaseInExposure"
        Me.txtMinimumIncreaseInExposure.Size = New System.Drawing.Size(60, 20)
        Me.txtMinimumIncreaseInExposure.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 235)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(204, 13)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Minimum Increase/Decrease in Exposure:"
        '
        'txtMinimumMovetoAdjust
        '
        Me.txtMinimumMovetoAdjust.Location = New System.Drawing.Point(219, 204)
        Me.txtMinimumMovetoAdjust.Name = "txtMinimumMovetoAdjust"
        Me.txtMinimumMovetoAdjust.Size = New System.Drawing.Size(60, 20)
        Me.txtMinimumMovetoAdjust.TabIndex = 24
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 207)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(200, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Minimum Move in Symbol Price to Adjust:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(257, 356)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(137, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "% Above the Violated Level"
        '
        'txtPutResumeLevel
        '
        Me.txtPutResumeLevel.Location = New System.Drawing.Point(219, 352)
        Me.txtPutResumeLevel.Name = "txtPutResumeLevel"
        Me.txtPutResumeLevel.Size = New System.Drawing.Size(33, 20)
        Me.txtPutResumeLevel.TabIndex = 21
        '
        'chkApplyIndexPutProtection
        '
        Me.chkApplyIndexPutProtection.AutoSize = True
        Me.chkApplyIndexPutProtection.Location = New System.Drawing.Point(9, 19)
        Me.chkApplyIndexPutProtection.Name = "chkApplyIndexPutProtection"
        Me.chkApplyIndexPutProtection.Size = New System.Drawing.Size(142, 17)
        Me.chkApplyIndexPutProtection.TabIndex = 20
        Me.chkApplyIndexPutProtection.Text = "Apply Options Protection"
        Me.chkApplyIndexPutProtection.UseVisualStyleBackColor = True
        '
        'chkPutResumeTrading
        '
        Me.chkPutResumeTrading.AutoSize = True
        Me.chkPutResumeTrading.Location = New System.Drawing.Point(6, 354)
        Me.chkPutResumeTrading.Name = "chkPutResumeTrading"
        Me.chkPutResumeTrading.Size = New System.Drawing.Size(180, 17)
        Me.chkPutResumeTrading.TabIndex = 19
        Me.chkPutResumeTrading.Text = "Resume Trading when Symbol is"
        Me.chkPutResumeTrading.UseVisualStyleBackColor = True
        '
        'chkPutClosePositions
        '
        Me.chkPutClosePositions.AutoSize = True
        Me.chkPutClosePositions.Location = New System.Drawing.Point(6, 331)
        Me.chkPutClosePositions.Name = "chkPutClosePositions"
        Me.chkPutClosePositions.Size = New System.Drawing.Size(211, 17)
        Me.chkPutClosePositions.TabIndex = 18
        Me.chkPutClosePositions.Text = "Close All Trades when Level is Violated"
        Me.chkPutClosePositions.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(283, 207)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "%"
        '
        'txtRollDays
        '
        Me.txtRollDays.Location = New System.Drawing.Point(219, 284)
        Me.txtRollDays.Name = "txtRollDays"
        Me.txtRollDays.Size = New System.Drawing.Size(61, 20)
        Me.txtRollDays.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 287)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Roll Days:"
        '
        'txtPutSymbol
        '
        Me.txtPutSymbol.Location = New System.Drawing.Point(219, 178)
        Me.txtPutSymbol.Name = "txtPutSymbol"
        Me.txtPutSymbol.Size = New System.Drawing.Size(60, 20)
        Me.txtPutSymbol.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 181)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Symbol:"
        '
        'ctlPutProtection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.GroupBox7)
        Me.Name = "ctlPutProtection"
        Me.Size = New System.Drawing.Size(446, 386)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.numProtectionLevel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numProtectionLevel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numProtectionLevel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMinimumIncreaseInExposure As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtMinimumMovetoAdjust As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPutResumeLevel As System.Windows.Forms.TextBox
    Friend WithEvents chkApplyIndexPutProtection As System.Windows.Forms.CheckBox
    Friend WithEvents chkPutResumeTrading As System.Windows.Forms.CheckBox
    Friend WithEvents chkPutClosePositions As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtRollDays As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPutSymbol As System.Windows.Forms.TextBox
    Friend WithEvents chkRecalcLevelAlways As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnlyAdjustWhenIncreasing As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optProtectCurrentExposure As System.Windows.Forms.RadioButton
    Friend WithEvents optProtectWholeAccount As System.Windows.Forms.RadioButton
    Friend WithEvents chkInverseSymbol As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents numProtectionLevel3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numProtectionLevel2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numProtectionLevel1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbAboveBellow3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAboveBellow2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPutCall3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPutCall2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAction3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAboveBellow1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAction2 As System.Windows.Forms.ComboBox
    Friend WithEvents chkOptionContract3 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbPutCall1 As System.Windows.Forms.ComboBox
    Friend WithEvents chkOptionContract2 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbAction1 As System.Windows.Forms.ComboBox
    Friend WithEvents chkOptionContract1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
