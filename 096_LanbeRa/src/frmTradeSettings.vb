''' <summary>
''' Dialog for trade settings that sets its captions and tooltips through CallaRo.modLocalize.TL and
''' closes with a result for its caller: OK from the save button, No from the cancel button. Neither
''' handler reads or stores any control value, so acting on the edits is left to whatever code
''' checks DialogResult.
''' </summary>
Public Class frmTradeSettings
#Region " Class Attributes "
    'Indicates the order types that can be involved in a trade plan
    'and may appear on the list of cboOrderType entries
    Private mlistDefaultOrderTypes As List(Of CallaRo.IOrder.enuOrderType)

#End Region

#Region " Form Overrides "
    ''' <summary>
    ''' Every caption, button label and tooltip is set here; a control added to the form keeps its
    ''' designer text unless a line is added.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        '-----------------------------------------------------------------------------------------------------
        ' Translates the Form and its Controls into the languages
        '-----------------------------------------------------------------------------------------------------
        Me.Text = CallaRo.modLocalize.TL("Trade Settings")

        lblTradeInterface.Text = CallaRo.modLocalize.TL("Default Trade Interface:")
        lblDefaultOrderTypeDragging.Text = CallaRo.modLocalize.TL("Default Order Type is:")
        lblDraggingChevron.Text = CallaRo.modLocalize.TL("when dragging chevron to enter a trade.")
        lblTradeConfirmation.Text = CallaRo.modLocalize.TL("Trade Confirmation:")

        optTIQuickTrade.Text = CallaRo.modLocalize.TL("Quick Trade")
        optTITradeManager.Text = CallaRo.modLocalize.TL("Trade Manager")
        optTITradePlan.Text = CallaRo.modLocalize.TL("Trade Plan")
        chkUseTradeConfirmation.Text = CallaRo.modLocalize.TL("Always use trade confirmation.")
        ' The ampersand marks the next letter as the button's access key, so a translation should
        ' keep one.
        cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")
        cmdSave.Text = CallaRo.modLocalize.TL("&Save")

        ttMain.SetToolTip(cmdCancel, CallaRo.modLocalize.TL("Cancel editing of trade settings."))
        ttMain.SetToolTip(cmdSave, CallaRo.modLocalize.TL("Save all trade settings."))


    End Sub

    
#End Region

#Region " Control Event Handlers "
    Private Sub cmdSave_Click(ByVal sender As System.Object,
            ByVal e As System.EventArgs) Handles cmdSave.Click

        ' Setting DialogResult before Close lets a ShowDialog caller see OK as the save signal.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object,
            ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' The caller receives No here, not Cancel, so code testing for Cancel will not detect this
        ' button.
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub
#End Region


End Class
