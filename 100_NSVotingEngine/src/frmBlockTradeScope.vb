' Dialog for a TradeScope block's settings: a symbol-or-market choice, plus two segment counts,
' two percentage cutoffs and a minimum sample count for each of the long and short sides.
' Initialize loads the values and an optional delegate before the form is used, and that delegate
' decides the mode. Without it the form is an editor: OK runs ValidateInput and closes with
' DialogResult.OK, and the caller then reads the fields back through GetValues. With it the form
' is a picker: OK becomes Close, Cancel and Settings are hidden, and clicking a field reports that
' field's name and type through the delegate instead of editing it.
Imports CallaRo.CStrategyBlockBase
Imports CallaRo.modLocalize

''' <summary>
''' Inherits frmBase, which supplies mbBlockReadOnly and the overridable TranslateForm and
''' InitializeNSComponents hooks used below.
''' </summary>
Friend Class frmBlockTradeScope
    Inherits CallaRo.frmBase
#Region "Module Variables"
    ''' <summary>
    ''' Path and unique ID are stored by Initialize exactly as passed; nothing else in this form
    ''' changes them.
    ''' </summary>
    Private msPath As String
    Private msUniqueID As String
    Private mcolInputs As Collection
    Private msSymbol As String

    ''' <summary>
    ''' False while Initialize is filling the controls, True once it has finished.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbTargetCutoff As Boolean

    ''' <summary>
    ''' When set, the form runs in picker mode. Initialize sets it, and TranslateForm, cmdOK_Click
    ''' and every MouseUp or Click handler below test it.
    ''' </summary>
    Private mdelAddParam As DelegateAddStrategyFinderParameter

#End Region

    Protected Overrides Sub InitializeNSComponents()

    End Sub

    ''' <summary>
    ''' The button labels depend on mdelAddParam, so they match whichever delegate has been assigned
    ''' when this runs.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("TradeScope")

        Me.fraFilter.Text = TL("TradeScope Settings")

        Me.lblGreater.Text = TL(">=")

        If mdelAddParam Is Nothing Then
            Me.cmdOK.Text = TL("&OK")
            Me.cmdCancel.Text = TL("&Cancel")
        Else
            Me.cmdOK.Text = TL("&Close")
            Me.cmdCancel.Visible = False
            Me.cmdSettings.Visible = False
        End If

        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
    End Sub

#Region "User Interface Events"
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A read-only block returns Cancel without validating, so the caller never reads values
        ' back from it.
        If Me.mbBlockReadOnly Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ElseIf Not mdelAddParam Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Else
            ' If validation fails, ValidateInput has already shown its message and the form stays
            ' open for correction.
            If Me.ValidateInput Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        MessageBox.Show("Trade Scope Settings Not Implemented Server Side")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' In picker mode each field reports its display name in the third slot of the array. Segment
    ''' and min-sample fields pass enuFieldType.Number, matching their Integer parameters, while
    ''' cutoff fields pass enuFieldType.Real, matching their Single parameters.
    ''' </summary>
    Private Sub txtShortSegmentBottom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortSegmentBottom.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Short Segment Bottom"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub txtShortSegmentTop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortSegmentTop.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Short Segment Top"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub txtLongSegmentBottom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongSegmentBottom.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Long Segment Bottom"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub txtLongSegmentTop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongSegmentTop.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Long Segment Top"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub txtShortCutoffBottom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortCutoffBottom.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Short Cutoff Bottom"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Real, False, 0, 0, 0)
    End Sub

    Private Sub txtShortCutoffTop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortCutoffTop.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Short Cutoff Top"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Real, False, 0, 0, 0)
    End Sub

    Private Sub txtLongCutoffBottom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongCutoffBottom.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Long Cutoff Bottom"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Real, False, 0, 0, 0)
    End Sub

    Private Sub txtLongCutoffTop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongCutoffTop.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Long Cutoff Top"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Real, False, 0, 0, 0)
    End Sub

    Private Sub txtLongMinSamples_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongMinSamples.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Long Min Samples"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub txtShortMinSamples_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortMinSamples.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Short Min Samples"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Both option buttons share this handler and report the same "Symbol Based" name, so either
    ''' click picks the single method parameter. It passes StartOver with different flag and numeric
    ''' arguments than the text fields do.
    ''' </summary>
    Private Sub optMethod_Click(sender As System.Object, e As System.EventArgs) Handles optSymbol.Click, optMarket.Click
        If mdelAddParam Is Nothing Then Exit Sub
        Dim astrFields() As String = New String() {Nothing, Nothing, "Symbol Based"}
        mdelAddParam(astrFields, CallaRo.enuFieldType.StartOver, True, -1, 0, 1)
    End Sub
#End Region

    ''' <summary>
    ''' Must run before the form is shown. It copies each value into its control as text and stores
    ''' the delegate that selects the form's mode.
    ''' </summary>
    Public Sub Initialize(ByVal sUniqueID As String, ByVal sPath As String, ByVal bSymbol As Boolean, ByVal nLongSegmentTop As Integer, ByVal fLongCutoffTop As Single, ByVal nLongSegmentBottom As Integer, ByVal fLongCutoffBottom As Single, _
    ByVal nLongMinSamples As Integer, ByVal nShortSegmentBottom As Integer, ByVal fShortCutoffBottom As Single, ByVal nShortSegmentTop As Integer, ByVal fShortCutoffTop As Single, ByVal nShortMinSamples As Integer, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        'This Sub initializes the UI.  It is called by the property block 
        '   when a new object is to be edited

        mdelAddParam = delAddParam

        mbInitialized = False

        Me.msUniqueID = sUniqueID
        Me.msPath = sPath


        ' The two option buttons are set as exact opposites, so exactly one starts checked.
        Me.optSymbol.Checked = bSymbol
        Me.optMarket.Checked = Not bSymbol

        Me.txtLongSegmentTop.Text = nLongSegmentTop.ToString
        ' Singles are written with the current culture's ToString, and GetValues reads them back
        ' with the same culture's conversion, so the text round-trips on one machine.
        Me.txtLongCutoffTop.Text = fLongCutoffTop.ToString
        Me.txtLongSegmentBottom.Text = nLongSegmentBottom.ToString
        Me.txtLongCutoffBottom.Text = fLongCutoffBottom.ToString
        Me.txtLongMinSamples.Text = nLongMinSamples.ToString

        Me.txtShortSegmentTop.Text = nShortSegmentTop.ToString
        Me.txtShortCutoffTop.Text = fShortCutoffTop.ToString
        Me.txtShortSegmentBottom.Text = nShortSegmentBottom.ToString
        Me.txtShortCutoffBottom.Text = fShortCutoffBottom.ToString
        Me.txtShortMinSamples.Text = nShortMinSamples.ToString

        ' A hand cursor marks the fields as clickable only when clicks will be reported through
        ' the delegate.
        If Not mdelAddParam Is Nothing Then
            Me.txtLongSegmentTop.Cursor = Cursors.Hand
            Me.txtLongCutoffTop.Cursor = Cursors.Hand
            Me.txtLongSegmentBottom.Cursor = Cursors.Hand
            Me.txtLongCutoffBottom.Cursor = Cursors.Hand
            Me.txtLongMinSamples.Cursor = Cursors.Hand

            Me.txtShortSegmentTop.Cursor = Cursors.Hand
            Me.txtShortCutoffTop.Cursor = Cursors.Hand
            Me.txtShortSegmentBottom.Cursor = Cursors.Hand
            Me.txtShortCutoffBottom.Cursor = Cursors.Hand
            Me.txtShortMinSamples.Cursor = Cursors.Hand
        End If

        Me.mbInitialized = True
    End Sub

    ''' <summary>
    ''' Reads the controls back into the ByRef arguments through implicit string-to-number
    ''' conversion. Call it only after ValidateInput has returned True, or non-numeric text throws
    ''' here. Integer fields round instead of rejecting decimals: "2.5" passes validation and
    ''' becomes 2 under banker's rounding.
    ''' </summary>
    Public Sub GetValues(ByRef bSymbol As Boolean, ByRef nLongSegmentTop As Integer, ByRef fLongCutoffTop As Single, ByRef nLongSegmentBottom As Integer, ByRef fLongCutoffBottom As Single,
    ByRef nLongMinSamples As Integer, ByRef nShortSegmentBottom As Integer, ByRef fShortCutoffBottom As Single, ByRef nShortSegmentTop As Integer, ByRef fShortCutoffTop As Single, ByRef nShortMinSamples As Integer)

        bSymbol = Me.optSymbol.Checked

        nLongSegmentTop = Me.txtLongSegmentTop.Text
        fLongCutoffTop = Me.txtLongCutoffTop.Text
        nLongSegmentBottom = Me.txtLongSegmentBottom.Text
        fLongCutoffBottom = Me.txtLongCutoffBottom.Text
        nLongMinSamples = Me.txtLongMinSamples.Text

        nShortSegmentTop = Me.txtShortSegmentTop.Text
        fShortCutoffTop = Me.txtShortCutoffTop.Text
        nShortSegmentBottom = Me.txtShortSegmentBottom.Text
        fShortCutoffBottom = Me.txtShortCutoffBottom.Text
        nShortMinSamples = Me.txtShortMinSamples.Text
    End Sub

#Region "Validate Input"
    ''' <summary>
    ''' Checks the fields in a fixed order, long side first and then short. The first failure shows
    ''' its message and stops, and the function then returns False by falling off the end. OrElse
    ''' short-circuits, so CInt and CSng only run on text IsNumeric has accepted, and CInt only
    ''' after IsOutsideInteger, so "3000000000" gets the message instead of an overflow.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        'This Function validates the form and returns true if all fields contain acceptable values
        '   if a field is not acceptable, an error message is displayed

        If Not IsNumeric(txtLongSegmentTop.Text) OrElse IsOutsideInteger(txtLongSegmentTop.Text) OrElse CInt(txtLongSegmentTop.Text) < 0 Then
            MsgBox(TL("The Long Segments Up value needs to be a numeric value greater than or equal to zero!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtLongCutoffTop.Text) OrElse CSng(txtLongCutoffTop.Text) < 0 OrElse CSng(txtLongCutoffTop.Text) > 100 Then
            MsgBox(TL("The Long Top Cutoff value needs to be a number between 0 and 100!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtLongSegmentBottom.Text) OrElse IsOutsideInteger(txtLongSegmentBottom.Text) OrElse CInt(txtLongSegmentBottom.Text) < 0 Then
            MsgBox(TL("The Long Segments Down value needs to be a numeric value greater than or equal to zero!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtLongCutoffBottom.Text) OrElse CSng(txtLongCutoffBottom.Text) < 0 OrElse CSng(txtLongCutoffBottom.Text) > 100 Then
            MsgBox(TL("The Long Bottom Cutoff value needs to be a number between 0 and 100!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtLongMinSamples.Text) OrElse IsOutsideInteger(txtLongMinSamples.Text) OrElse CInt(txtLongMinSamples.Text) < 1 Then
            MsgBox(TL("The Long Min Samples value needs to be a numeric value greater than or equal to one!"), MsgBoxStyle.Exclamation)

        ElseIf Not IsNumeric(txtShortSegmentBottom.Text) OrElse IsOutsideInteger(txtShortSegmentBottom.Text) OrElse CInt(txtShortSegmentBottom.Text) < 0 Then
            MsgBox(TL("The Short Segments Down value needs to be a numeric value greater than or equal to zero!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtShortCutoffBottom.Text) OrElse CSng(txtShortCutoffBottom.Text) < 0 OrElse CSng(txtShortCutoffBottom.Text) > 100 Then
            MsgBox(TL("The Short Bottom Cutoff value needs to be a number between 0 and 100!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtShortSegmentTop.Text) OrElse IsOutsideInteger(txtShortSegmentTop.Text) OrElse CInt(txtShortSegmentTop.Text) < 0 Then
            MsgBox(TL("The Short Segments Up value needs to be a numeric value greater than or equal to one!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtShortCutoffTop.Text) OrElse CSng(txtShortCutoffTop.Text) < 0 OrElse CSng(txtShortCutoffTop.Text) > 100 Then
            MsgBox(TL("The Short Top Cutoff value needs to be a number between 0 and 100!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtShortMinSamples.Text) OrElse IsOutsideInteger(txtShortMinSamples.Text) OrElse CInt(txtShortMinSamples.Text) < 1 Then
            MsgBox(TL("The Short Min Samples value needs to be a numeric value greater than or equal to one!"), MsgBoxStyle.Exclamation)

        Else
            'all fields contain acceptable values
            Return True
        End If
    End Function

    ''' <summary>
    ''' Expects numeric text, which callers guarantee by testing IsNumeric first, since CDbl throws
    ''' otherwise. Comparing as a Double catches values CInt would overflow on: "2147483648" is
    ''' above Integer.MaxValue and returns True, while "2147483647" returns False.
    ''' </summary>
    Private Function IsOutsideInteger(ByVal sText As String) As Boolean
        Dim dValue As Double = CDbl(sText)
        Return dValue > Integer.MaxValue OrElse dValue < Integer.MinValue
    End Function
#End Region

End Class
