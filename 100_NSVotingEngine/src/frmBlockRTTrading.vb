' Dialog for the RT Trading block's settings: a start and end hour and minute, a signal quality
' toggle and slider, a trend confirmation toggle and slider, and a higher timeframe trend toggle
' with a three-way timeframe choice and its own slider. Initialize stores its arguments in fields
' and fills the controls, and GetValues reads the controls back. ValidateInput gates OK so that
' GetValues' conversions of the time boxes see numeric text. When Initialize gets a non-null
' delegate, the form switches to a picking mode: the checkbox, slider and combo change handlers
' snap their control back to the stored field, and a mouse-up on a control reports that control's
' name and field type through the delegate.
Option Strict Off
Option Explicit On

Friend Class frmBlockRTTrading

	Inherits CallaRo.frmBase
	
	''' <summary>
	''' Non-null only in picking mode. Every change and mouse-up handler tests it to decide between
	''' normal editing and pinning or reporting the control.
	''' </summary>
	Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter
	
	Private msPath As String
	Private msUniqueID As String
	
	'Time Controls
	Private mbTimeControls As Boolean
	Private mnStartHour As Integer
	Private mnStartMinute As Integer
	Private mnEndHour As Integer
	Private mnEndMinute As Integer
	
	'Signal Quality
	Private mbSignalQuality As Boolean
	Private mnQuality As Integer
	
	'Trend Confirm
	Private mbTrendConfirm As Boolean
	Private mnTrendConfirm As Integer
	
	'HTC Trend Confirm
	Private mbTimeframe As Boolean
	''' <summary>
	''' mnTimeFrame is the 1-based timeframe choice that Initialize maps onto a combo index.
	''' mnTimeframeValue is the higher timeframe slider value.
	''' </summary>
	Private mnTimeFrame, mnTimeframeValue As Integer
	
	'Formulas
	Private mbReCompiled As Boolean
	
	#Region "Designer Code"
	
	Protected Overrides Sub InitializeNSComponents()
		
	End Sub
	
	Protected Overrides Sub TranslateForm()
		
		Text = CallaRo.modLocalize.TL("RT Trading",  New System.Object(-1) {})
		
	End Sub
	
	#End Region
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		' mbBlockReadOnly comes from the base form. When it is set, OK (relabelled Close on load)
		' ends the dialog as Cancel without validating anything.
		If mbBlockReadOnly Then
			DialogResult = System.Windows.Forms.DialogResult.Cancel
		Else
			' On failure ValidateInput has already shown a message, and the form stays open for
			' correction.
			If ValidateInput Then
				DialogResult = System.Windows.Forms.DialogResult.OK
				Close()
			End If
		End If
	End Sub
	
	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		' No DialogResult is set here, so a modal form closed this way reports Cancel.
		Close()
	End Sub
	
	Private Sub frmBlockRTTrading_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' In read-only mode the only way out is the OK button, and defaults cannot be restored.
		If mbBlockReadOnly Then
			cmdOK.Text = CallaRo.modLocalize.TL("Close",  New System.Object(-1) {})
			cmdCancel.Visible = False
			cmdRestoreDefaults.Enabled = False
		End If
	End Sub
	
	'---------------------------------------------------------------------------------------
	' Procedure : tbQuality_ValueChanged
	'---------------------------------------------------------------------------------------
	'
	Private Sub tbQuality_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbQuality.ValueChanged
		Dim lPosition As Integer
		Dim lZero As Integer
		
		' In picking mode the slider is pinned to mnQuality. Reassigning it raises ValueChanged
		' once more, which finds the value unchanged and stops.
		If Not (mdelAddParam Is Nothing) Then
			tbQuality.Value = mnQuality
		End If
		
		' The label shows a tenth of the slider value, so 20 reads "2". It is then centred over
		' the thumb: value 50 sits at the slider's centre, and each unit away moves (Width - 25) /
		' 100 pixels. For example, with Width 225, X 10 and Value 20, lZero = CInt(122.5) = 122,
		' the offset is -30 * 200 / 100 = -60, and the label is centred on 62.
		lblQualityValue.Text = (tbQuality.Value / 10).ToString
		lZero = CInt(tbQuality.Width / 2 + tbQuality.Location.X)
		lPosition = CInt(lZero + ((tbQuality.Value - 50) * (tbQuality.Width - 25) / 100))
		lblQualityValue.Location = New System.Drawing.Point(lPosition - CInt(lblQualityValue.Width / 2), lblQualityValue.Location.Y)
	End Sub
	
	Private Sub tbTrend_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTrend.ValueChanged
		Dim lPosition As Integer
		Dim lZero As Integer
		
		' Same pinning and label placement as tbQuality_ValueChanged, using mnTrendConfirm.
		If Not (mdelAddParam Is Nothing) Then
			tbTrend.Value = mnTrendConfirm
		End If
		
		lblTrendValue.Text = (tbTrend.Value / 10).ToString
		lZero = CInt(tbTrend.Width / 2 + tbTrend.Location.X)
		lPosition = CInt(lZero + ((tbTrend.Value - 50) * (tbTrend.Width - 25) / 100))
		lblTrendValue.Location = New System.Drawing.Point(lPosition - CInt(lblTrendValue.Width / 2), lblTrendValue.Location.Y)
	End Sub
	
	Private Sub tbTimeframe_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTimeframe.ValueChanged
		Dim lPosition As Integer
		Dim lZero As Integer
		
		' Same pinning and label placement as tbQuality_ValueChanged, using mnTimeframeValue.
		If Not (mdelAddParam Is Nothing) Then
			tbTimeframe.Value = mnTimeframeValue
		End If
		
		lblTimeframeValue.Text = (tbTimeframe.Value / 10).ToString
		lZero = CInt(tbTimeframe.Width / 2 + tbTimeframe.Location.X)
		lPosition = CInt(lZero + ((tbTimeframe.Value - 50) * (tbTimeframe.Width - 25) / 100))
		lblTimeframeValue.Location = New System.Drawing.Point(lPosition - CInt(lblTimeframeValue.Width / 2), lblTimeframeValue.Location.Y)
	End Sub
	
	Private Sub cmdRestoreDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRestoreDefaults.Click
		
		' Defaults are a 1:00 to 1:00 window, quality and trend sliders at 20 (label "2"), the
		' first timeframe, and the higher timeframe slider at 15 (label "1.5"). In picking mode
		' the checkbox, slider and combo handlers revert these assignments, but the text boxes
		' have no such handler.
		chkTimeControls.Checked = True
		txtStartHour.Text = "1"
		txtStartMinute.Text = "0"
		txtEndHour.Text = "1"
		txtEndMinute.Text = "0"
		
		chkSignalQuality.Checked = True
		tbQuality.Value = 20
		
		chkTrendConfirmation.Checked = True
		tbTrend.Value = 20
		
		chkHTTrednConfirmation.Checked = True
		cmbTimeframe.SelectedIndex = 0
		tbTimeframe.Value = 15
		
	End Sub
	
	Private Sub chkTimeControls_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTimeControls.CheckedChanged
		' Checkboxes are pinned to their stored field in picking mode. Setting the same value
		' again raises no further event.
		If Not (mdelAddParam Is Nothing) Then chkTimeControls.Checked = mbTimeControls
	End Sub
	
	Private Sub chkSignalQuality_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSignalQuality.CheckedChanged
		If Not (mdelAddParam Is Nothing) Then chkSignalQuality.Checked = mbSignalQuality
	End Sub
	
	Private Sub chkTrendConfirmation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTrendConfirmation.CheckedChanged
		If Not (mdelAddParam Is Nothing) Then chkTrendConfirmation.Checked = mbTrendConfirm
	End Sub
	
	Private Sub chkHTTrednConfirmation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHTTrednConfirmation.CheckedChanged
		If Not (mdelAddParam Is Nothing) Then chkHTTrednConfirmation.Checked = mbTimeframe
	End Sub
	
	Private Sub chkTimeControls_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTimeControls.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		' Only the third slot carries a name; the first two are passed as Nothing. Every mouse-up
		' handler below builds the same shape with its own name and field type.
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Time Controls"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.CheckBox, False, 0, 0, 0)
	End Sub
	
	Private Sub txtStartHour_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtStartHour.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Start Hour"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.NumericText, False, 0, 0, 0)
	End Sub
	
	Private Sub txtStartMinute_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtStartMinute.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Start Minute"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.NumericText, False, 0, 0, 0)
	End Sub
	
	Private Sub txtEndHour_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtEndHour.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "End Hour"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.NumericText, False, 0, 0, 0)
	End Sub
	
	Private Sub txtEndMinute_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtEndMinute.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "End Minute"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.NumericText, False, 0, 0, 0)
	End Sub
	
	Private Sub chkSignalQuality_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkSignalQuality.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Signal Quality"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.CheckBox, False, 0, 0, 0)
	End Sub
	
	Private Sub tbQuality_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbQuality.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Signal Quality Value"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.TrackBar, False, 0, 0, 0)
	End Sub
	
	Private Sub chkTrendConfirmation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTrendConfirmation.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Trend Confirmation"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.CheckBox, False, 0, 0, 0)
	End Sub
	
	Private Sub tbTrend_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbTrend.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Trend Confirmation Value"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.TrackBar, False, 0, 0, 0)
	End Sub
	
	Private Sub chkHTTrednConfirmation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkHTTrednConfirmation.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Higher Timeframe Trend Confirmation"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.CheckBox, False, 0, 0, 0)
	End Sub
	
	Private Sub cmbTimeframe_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbTimeframe.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Timeframe"}
		' The combo is reported as NumericText, not as a separate combo field type.
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.NumericText, False, 0, 0, 0)
	End Sub
	
	Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTimeframe.SelectedIndexChanged
		If mdelAddParam Is Nothing Then Exit Sub
		
		' mnTimeFrame is clamped to 1..3 and then made 0-based, matching Initialize. For example,
		' 5 gives index 2 and 0 gives index 0. Outside picking mode the user's choice stands.
		cmbTimeframe.SelectedIndex = Math.Min(Math.Max(mnTimeFrame, 1), 3) - 1
	End Sub
	
	Private Sub tbTimeframe_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbTimeframe.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub
		
		Dim saFriendlyObjects() As String = {Nothing, Nothing, "Higher Timeframe Trend Confirmation Value"}
		mdelAddParam(saFriendlyObjects, CallaRo.enuFieldType.TrackBar, False, 0, 0, 0)
	End Sub
	
	Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal bTimeControls As Boolean, ByVal nStartHour As Integer, ByVal nStartMinute As Integer, ByVal nEndHour As Integer, ByVal nEndMinute As Integer, ByVal bSignalQuality As Boolean, ByVal nQualityValue As Integer, ByVal bTrendConfirmation As Boolean, ByVal nTrendValue As Integer, ByVal bHTCTrend As Boolean, ByVal nTimeFrame As Integer, ByVal nHTCTrendValue As Integer, ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
		
		' All fields are assigned before any control is touched. In picking mode, setting a
		' control fires its change handler, which copies the field back into it; a field still
		' unset at that point would overwrite the incoming value.
		mdelAddParam = delAddParam
		
		msPath = sPath
		msUniqueID = sUniqueID
		
		'Time Controls
		mbTimeControls = bTimeControls
		mnStartHour = nStartHour
		mnStartMinute = nStartMinute
		mnEndHour = nEndHour
		mnEndMinute = nEndMinute
		
		'Signal Quality
		mbSignalQuality = bSignalQuality
		mnQuality = nQualityValue
		
		'Trend Confirm
		mbTrendConfirm = bTrendConfirmation
		mnTrendConfirm = nTrendValue
		
		'Higher Timeframe Trend Confirm
		mbTimeframe = bHTCTrend
		mnTimeFrame = nTimeFrame
		mnTimeframeValue = nHTCTrendValue
		
		' The hand cursor marks every control that reports itself on mouse-up in picking mode.
		If Not (mdelAddParam Is Nothing) Then
			chkTimeControls.Cursor = Cursors.Hand
			txtStartHour.Cursor = Cursors.Hand
			txtStartMinute.Cursor = Cursors.Hand
			txtEndHour.Cursor = Cursors.Hand
			txtEndMinute.Cursor = Cursors.Hand
			chkSignalQuality.Cursor = Cursors.Hand
			tbQuality.Cursor = Cursors.Hand
			chkTrendConfirmation.Cursor = Cursors.Hand
			tbTrend.Cursor = Cursors.Hand
			chkHTTrednConfirmation.Cursor = Cursors.Hand
			cmbTimeframe.Cursor = Cursors.Hand
			tbTimeframe.Cursor = Cursors.Hand
		End If
		
		' Each assignment below can raise a change handler. Because the fields already hold these
		' same values, picking mode leaves them intact.
		chkTimeControls.Checked = bTimeControls
		txtStartHour.Text = nStartHour.ToString
		txtStartMinute.Text = nStartMinute.ToString
		txtEndHour.Text = nEndHour.ToString
		txtEndMinute.Text = nEndMinute.ToString
		
		chkSignalQuality.Checked = bSignalQuality
		tbQuality.Value = nQualityValue
		
		chkTrendConfirmation.Checked = bTrendConfirmation
		tbTrend.Value = nTrendValue
		
		chkHTTrednConfirmation.Checked = bHTCTrend
		' Values up to 1 select the first entry, 2 the second, and anything above 2 the third.
		' GetValues returns SelectedIndex + 1, so a stored 7 comes back as 3.
		If nTimeFrame <= 1 Then
			cmbTimeframe.SelectedIndex = 0
		ElseIf nTimeFrame = 2 Then 
			cmbTimeframe.SelectedIndex = 1
		Else
			cmbTimeframe.SelectedIndex = 2
		End If
		tbTimeframe.Value = nHTCTrendValue
		
	End Sub
	
	Public Sub GetValues(ByRef bTimeControls As Boolean, ByRef nStartHour As Integer, ByRef nStartMinute As Integer, ByRef nEndHour As Integer, ByRef nEndMinute As Integer, ByRef bSignalQuality As Boolean, ByRef nQualityValue As Integer, ByRef bTrendConfirmation As Boolean, ByRef nTrendValue As Integer, ByRef bHTCTrend As Boolean, ByRef nTimeFrame As Integer, ByRef nHTCTrendValue As Integer)
		
		'Time Controls
		bTimeControls = chkTimeControls.Checked
		' CInt throws on non-numeric text, so this is only reliable after ValidateInput has
		' passed. Decimal text is rounded the same way the validation rounds it.
		nStartHour = CInt(txtStartHour.Text)
		nStartMinute = CInt(txtStartMinute.Text)
		nEndHour = CInt(txtEndHour.Text)
		nEndMinute = CInt(txtEndMinute.Text)
		
		'Signal Quality
		bSignalQuality = chkSignalQuality.Checked
		nQualityValue = tbQuality.Value
		
		'Trend Confirm
		bTrendConfirmation = chkTrendConfirmation.Checked
		nTrendValue = tbTrend.Value
		
		'Higher Timeframe Trend Confirm
		bHTCTrend = chkHTTrednConfirmation.Checked
		' Converts back to the 1-based timeframe that Initialize accepts, always 1 to 3 when an
		' entry is selected.
		nTimeFrame = cmbTimeframe.SelectedIndex + 1
		nHTCTrendValue = tbTimeframe.Value
		
	End Sub
	
	Private Function ValidateInput() As Boolean
		
		' AndAlso skips CDbl when the text is not numeric, where it would throw. IsNumeric accepts
		' decimals and they are rounded as CInt does: "23.4" passes as 23, while "23.6" becomes 24 and is
		' rejected. These checks run whether or not Time Controls is ticked.
		If Not (IsNumeric(txtStartHour.Text) AndAlso Math.Round(CDbl(txtStartHour.Text)) >= 0 AndAlso Math.Round(CDbl(txtStartHour.Text)) <= 23) Then
			MsgBox(CallaRo.modLocalize.TL("The Start Hour needs to be a numeric value between 0 and 23!",  New System.Object(-1) {}), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid Start Hour",  New System.Object(-1) {}))
			Return False
		End If
		
		If Not (IsNumeric(txtStartMinute.Text) AndAlso Math.Round(CDbl(txtStartMinute.Text)) >= 0 AndAlso Math.Round(CDbl(txtStartMinute.Text)) <= 59) Then
			MsgBox(CallaRo.modLocalize.TL("The Start Minute needs to be a numeric value between 0 and 59!",  New System.Object(-1) {}), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid Start Minute",  New System.Object(-1) {}))
			Return False
		End If
		
		If Not (IsNumeric(txtEndHour.Text) AndAlso Math.Round(CDbl(txtEndHour.Text)) >= 0 AndAlso Math.Round(CDbl(txtEndHour.Text)) <= 23) Then
			MsgBox(CallaRo.modLocalize.TL("The End Hour needs to be a numeric value between 0 and 23!",  New System.Object(-1) {}), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid End Hour",  New System.Object(-1) {}))
			Return False
		End If
		
		If Not (IsNumeric(txtEndMinute.Text) AndAlso Math.Round(CDbl(txtEndMinute.Text)) >= 0 AndAlso Math.Round(CDbl(txtEndMinute.Text)) <= 59) Then
			MsgBox(CallaRo.modLocalize.TL("The End Minute needs to be a numeric value between 0 and 59!",  New System.Object(-1) {}), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid End Minute",  New System.Object(-1) {}))
			Return False
		End If
		
		' Only the four time boxes are checked; the sliders and the combo cannot hold an invalid
		' entry.
		Return True
		
	End Function
	
End Class
