' Shows the orders a trade plan is about to submit and asks the user to confirm them, with an
' option to stop confirming. Initialize fills the embedded orders control for the plan's current
' step. It then resizes the form so the whole list and the Submit button fit without scrolling.
' Submit or Cancel sets DialogResult, and GetValues then reports the opt-out checkbox.
Imports CallaRo.modLocalize
Imports CallaRo

Imports QuariRex.CFormUtils

Public Class frmTradeConfirm
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trade Confirmation")
        lblOverview.Text = TL("Are you sure you want to submit the following orders?")
        chkDoNotShow.Text = TL("Do not show trade confirmation again.")
        cmdCancel.Text = TL("Cancel")
        cmdSubmit.Text = TL("Submit")
    End Sub

#End Region

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Sub Initialize(oTradePlan As ITradePlan, aoPositions() As CPositionInfo, oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase)
        Dim nSideBorder As Integer
        Dim nTitleBarHeight As Integer

        ctlTradeOrders.Initialize(TL("Orders Being Submitted"))
        ctlTradeOrders.DisplayOrders(oTradePlan, aoPositions, oDP, oIndicatorLib, oTradePlan.CurrentStep)

        ' Outer width minus client width gives both side borders together. The same amount is
        ' treated as the bottom border, so for a 300 height with a 261 client height and 16
        ' border, the title bar is 23.
        nSideBorder = Width - ClientSize.Width
        nTitleBarHeight = Height - ClientSize.Height - nSideBorder 'Title bar height
        ' The height stacks the title bar, the control's top offset, its content height, margins,
        ' the button and the border.
        Height = nTitleBarHeight + ctlTradeOrders.Top + ctlTradeOrders.ActualHeight + ctlTradeOrders.Margin.Bottom + cmdSubmit.Margin.Top + cmdSubmit.Height + nSideBorder
        ' The table's preferred width plus 10 pixels of slack, between the control's margins.
        Width = nSideBorder + ctlTradeOrders.Margin.Left + (ctlTradeOrders.tlpOrders.PreferredSize.Width + 10) + ctlTradeOrders.Margin.Right
    End Sub

    Public Sub GetValues(ByRef bNoTradeConfirmation As Boolean)
        bNoTradeConfirmation = chkDoNotShow.Checked
    End Sub
End Class
