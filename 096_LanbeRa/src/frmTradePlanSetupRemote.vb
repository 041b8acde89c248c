' Shows a dialog over a chart window where the user picks a trade plan template and enters an
' order quantity. The caller must call Initialize before the form loads, because Load uses the
' stored chart geometry and handle to centre the dialog and set its parent window. Choosing a
' template raises OnTemplateLoad so a listener can swap the plan through the TradePlan property.
' Submit, Cancel and user closes all raise OnSessionClosed, but a close only really disposes the
' form after Shutdown; otherwise it is hidden for reuse, and GetValues reads back the result.
Option Strict On
Imports QuariRex.CFormUtils

Friend Class frmTradePlanSetupRemote
    Inherits CallaRo.frmBase

    Friend Event OnTemplateLoad(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean)
    Friend Event OnSessionClosed()

    Private mnActiveChartHandle As Integer
    Private mnActiveChartTop As Integer
    Private mnActiveChartLeft As Integer
    Private mnActiveChartWidth As Integer
    Private mnActiveChartHeight As Integer

    Private mbShutdown As Boolean
    Private msProfile As String

    Private moTradePlan As CallaRo.ITradePlan
    Private moDP As CallaRo.CNSDPBase

    Public Sub New()
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()
    End Sub


    Protected Overrides Sub TranslateForm()
        MyBase.Text = CallaRo.TL("Order")

        fraOrderSetup.Text = CallaRo.TL("Initial Order Settings")

        lblTradePlan.Text = CallaRo.TL("Plan")
        lblQuantity.Text = CallaRo.TL("Quantity:")

        cmdSubmit.Text = CallaRo.TL("&Submit")
        cmdCancel.Text = CallaRo.TL("&Cancel")
    End Sub

    Private Sub frmTradePlanSetupRemote_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Centres the dialog on the chart: with chart left 100 and width 800 and a form width of
        ' 300, X is 100 + 400 - 150 = 350. If Initialize was never called, all geometry fields are
        ' 0 and the form centres on the screen origin.
        Me.Location = New Point(mnActiveChartLeft + mnActiveChartWidth \ 2 - Me.Width \ 2, mnActiveChartTop + mnActiveChartHeight \ 2 - Me.Height \ 2)
        QuariRex.CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)

    End Sub

    Private Sub frmTradePlanSetupRemote_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel is True whenever Shutdown has not run, so an ordinary close hides the form and
        ' keeps the instance alive.
        e.Cancel = mbShutdown = False
        If e.Cancel = True Then
            Me.Hide()
            RaiseEvent OnSessionClosed()
        End If
    End Sub

    Private Sub lstTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstTemplates.SelectedIndexChanged
        ' The direction flag is always passed as True from here, together with the profile saved
        ' in Initialize.
        RaiseEvent OnTemplateLoad(CStr(lstTemplates.Items(lstTemplates.SelectedIndex)), msProfile, True)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult ends a modal ShowDialog, which still passes through the Closing
        ' handler above.
        Me.DialogResult = DialogResult.Cancel
        RaiseEvent OnSessionClosed()
    End Sub

    Private Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        ' On failed validation the dialog stays open with the error icon shown and no event is
        ' raised.
        If ValidateInput() Then
            Me.DialogResult = DialogResult.OK
            RaiseEvent OnSessionClosed()
        End If
    End Sub

    Friend Sub Initialize(ByVal listTemplates As System.Collections.Generic.List(Of String), ByVal sSelectedTemplate As String, ByVal oTradePlan As CallaRo.ITradePlan, ByVal fInitialQuantity As Single, ByVal nActiveChartHandle As Integer, ByVal nActiveChartLeft As Integer, ByVal nActiveChartTop As Integer, ByVal nActiveChartWidth As Integer, ByVal nActiveChartHeight As Integer, ByVal sProfile As String, ByVal oDP As CallaRo.CNSDPBase)
        moTradePlan = oTradePlan
        moDP = oDP
        ' The profile is stored before the list is filled because selecting an item below raises
        ' SelectedIndexChanged, which fires OnTemplateLoad with msProfile.
        msProfile = sProfile

        If listTemplates IsNot Nothing AndAlso listTemplates.Count > 0 Then
            For Each sTemplate As String In listTemplates
                lstTemplates.Items.Add(sTemplate)
            Next

            ' A non-empty name is selected by matching the item; otherwise the first template is
            ' selected, so a non-empty list always triggers one template load here.
            If (sSelectedTemplate IsNot Nothing) AndAlso (sSelectedTemplate.Length > 0) Then
                lstTemplates.SelectedItem = sSelectedTemplate
            Else
                lstTemplates.SelectedIndex = 0
            End If
        End If

        Me.mnActiveChartHandle = nActiveChartHandle
        Me.mnActiveChartTop = nActiveChartTop
        Me.mnActiveChartLeft = nActiveChartLeft
        Me.mnActiveChartWidth = nActiveChartWidth
        Me.mnActiveChartHeight = nActiveChartHeight

        txtQuantity.Text = fInitialQuantity.ToString
        ' Validation errors for the quantity box appear to its right.
        epValidator.SetIconAlignment(txtQuantity, ErrorIconAlignment.MiddleRight)
    End Sub

    Friend Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As Boolean
        Dim bResult As Boolean

        ' Matrix plans on symbols that are neither options nor futures match against either leg of
        ' the paired data provider. Each field may match a different leg, so symbol from leg 1 and
        ' exchange from leg 2 still counts.
        If (nSymbolType <> CallaRo.enuSymbolType.enuSymbolType_OptionContract) AndAlso (nSymbolType <> CallaRo.enuSymbolType.enuSymbolType_FutureContract) AndAlso (moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.enuTemplateTarget_Matrix) Then
            bResult = (moDP.PairDP1.Symbol.CompareTo(sSymbol) = 0) OrElse (moDP.PairDP2.Symbol.CompareTo(sSymbol) = 0)
            bResult = bResult AndAlso ((moDP.PairDP1.Country.CompareTo(sCountry) = 0) OrElse (moDP.PairDP2.Country.CompareTo(sCountry) = 0))
            bResult = bResult AndAlso ((moDP.PairDP1.Exchange.CompareTo(sExchange) = 0) OrElse (moDP.PairDP2.Exchange.CompareTo(sExchange) = 0))
            bResult = bResult AndAlso ((moDP.PairDP1.SymbolType.CompareTo(nSymbolType) = 0) OrElse (moDP.PairDP2.SymbolType.CompareTo(nSymbolType) = 0))
        Else
            ' Every other case needs all four fields to equal the plan's own values; And evaluates
            ' each comparison even after one fails.
            bResult = moTradePlan.Symbol.CompareTo(sSymbol) = 0
            bResult = bResult And moTradePlan.Country.CompareTo(sCountry) = 0
            bResult = bResult And moTradePlan.Exchange.CompareTo(sExchange) = 0
            bResult = bResult And moTradePlan.SymbolType.CompareTo(nSymbolType) = 0
        End If

        Return bResult

    End Function

    Public Sub Shutdown()
        ' The flag must be set before Close so the Closing handler lets the form actually close.
        mbShutdown = True
        Me.Close()
    End Sub
    Friend Property TradePlan() As CallaRo.ITradePlan
        Get
            Return Me.moTradePlan
        End Get
        Set(ByVal Value As CallaRo.ITradePlan)
            Me.moTradePlan = Value
        End Set
    End Property

    Friend Sub GetValues(ByRef fQuantity As Single, ByRef oTradePlan As CallaRo.ITradePlan)
        ' If the text is not numeric, fQuantity keeps the value the caller passed in.
        If IsNumeric(txtQuantity.Text) Then
            fQuantity = CSng(txtQuantity.Text)
        End If

        oTradePlan = Me.moTradePlan
    End Sub

    Private Function ValidateInput() As Boolean
        Dim bValid As Boolean = True

        If ((IsNumeric(txtQuantity.Text) = False) OrElse (CSng(txtQuantity.Text) <= 0.0F)) Then
            epValidator.SetError(txtQuantity, CallaRo.TL("The given quantity is invalid.  Please re-enter."))
            bValid = False
        End If

        ' Options checks run only once the quantity is already a valid positive number, so CSng
        ' below cannot fail on bad text.
        If ((moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.enuTemplateTarget_Options) AndAlso (bValid = True)) Then
            If moDP.SupportsOptions = False Then
                epValidator.SetError(txtQuantity, CallaRo.TL("This options based trade plan cannot be placed on this symbol as it does not support options."))
                bValid = False
            ElseIf (CSng(txtQuantity.Text) Mod 100 <> 0) Then
                epValidator.SetError(txtQuantity, CallaRo.TL("You must trade in lot sizes of (%1) to trade options.", CShort(100)))
                bValid = False
            End If
        End If

        Return bValid

    End Function

End Class
