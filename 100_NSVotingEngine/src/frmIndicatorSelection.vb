' Shows a dialog where the user picks an indicator from the global indicator collection and enters
' a description for it, which must be non-blank and not already a key of the supplied table. The
' caller runs Initialize before showing the form, then reads GetValues after it closes with OK.
' Choosing an indicator copies its name into the description, so the indicator name is the default
' description.
Imports CallaRo.modLocalize

Friend Class frmIndicatorSelection
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Table of names already in use, checked with Rows.Contains, which matches the primary key, so
    ''' the table needs one; Nothing skips the duplicate check.
    ''' </summary>
    Private mdtExistingIndicators As DataTable

    ' ***************************************************************************
    ' Localize the forms main elements.
    ' ***************************************************************************
    Protected Overrides Sub TranslateForm()
        lblIndicator.Text = TL("Indicator:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbIndicators, TL("Select an indicator."))
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' On failed validation the form stays open so the user can correct the input.
        If ValidateInput() = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' DialogResult is not set to OK here, so the caller treats this as a cancel.
        Me.Close()
    End Sub

#Region " Custom code "
    Private Sub cmbIndicators_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbIndicators.SelectedValueChanged
        ' Overwrites whatever was typed each time the selection changes, including the automatic
        ' selection of item 0.
        Me.txtDescription.Text = cmbIndicators.Text
    End Sub

    Public Sub Initialize(ByVal dtExistingIndicators As DataTable, bIncludePriceIndicators As Boolean, sTitle As String, sDescriptionCaption As String, sDescriptionToolTip As String)
        Me.Text = sTitle
        mdtExistingIndicators = dtExistingIndicators
        Me.lblDescription.Text = sDescriptionCaption
        Me.ToolTip1.SetToolTip(Me.txtDescription, sDescriptionToolTip)

        ' The combo is filled last, and its first selection fills the description box.
        InitializeIndicators(bIncludePriceIndicators)
    End Sub

    Private Sub InitializeIndicators(bIncludePriceIndicators As Boolean)
        Me.cmbIndicators.Items.Clear()

        For iIndex As Integer = 0 To gcolAllIndicators.Count - 1
            ' Keys of gcolAllIndicators are looked up in gcolAllIndicatorObjects to read the type;
            ' price-based indicators are skipped unless bIncludePriceIndicators is True.
            If bIncludePriceIndicators OrElse CType(gcolAllIndicatorObjects(CStr(gcolAllIndicators.GetKey(iIndex))), VelsaNor.CIndicatorWrapper).IndicatorType <> CallaRo.enuIndicatorType.enuIndicatorTypePriceBased Then
                Me.cmbIndicators.Items.Add(gcolAllIndicators.GetKey(iIndex))
            End If
        Next
        ' With no indicator listed nothing is selected and GetValues returns an empty indicator.
        If Me.cmbIndicators.Items.Count > 0 Then
            Me.cmbIndicators.SelectedIndex = 0
        End If
    End Sub

    Public Sub GetValues(ByRef sIndicator As String, ByRef sDescription As String)
        sIndicator = Me.cmbIndicators.Text
        sDescription = Me.txtDescription.Text
    End Sub

    Private Function ValidateInput() As Boolean
        Dim sName As String

        ' The trimmed text is used for both checks, but GetValues returns the untrimmed
        ' description.
        sName = Trim(Me.txtDescription.Text)
        If Len(Trim(sName)) = 0 Then
            MsgBox(TL("Enter a description for the selected indicator!"), MsgBoxStyle.Exclamation)
            Return False
        End If

        If mdtExistingIndicators IsNot Nothing Then
            ' Lookup is by primary key value, so a name equal to an existing key is rejected.
            If mdtExistingIndicators.Rows.Contains(sName) Then
                MsgBox(TL("The indicator name '%1' already exists. Enter a unique name!", sName), MsgBoxStyle.Exclamation)
                Return False
            End If
        End If

        Return True
    End Function
#End Region

End Class
