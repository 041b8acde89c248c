' A modal editor for one fulcrum's trade settings: the account, the quantity, the direction and
' the trade plan template. Three embedded child controls do the editing, and the form reports
' results to its owner through events. The owner calls Initialize first, which stores the
' references, picks the long or short plan and seeds the controls. Child control events then
' update moFulcrum, and UpdateTradePlan pushes the matching plan back into the order info control.
' Submit runs ValidateInput and then ValidateFulcrumInput, which also asks the owner through
' OnValidate; on success it raises OnAddFulcrum or OnUpdateFulcrum and closes, and the owner reads
' the results through GetValues.
Imports CallaRo.modLocalize
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CallaRo

Partial Friend Class frmEditFulcrum
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Win32 call used by the GotFocus handler to bring this form's window to the front.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Long

    ''' <summary>
    ''' Chart window handle that Load uses to parent the form, so Initialize must run before the
    ''' form loads or the parent stays 0.
    ''' </summary>
    Private mnActiveChartHandle As Integer
    Private moTradePlanManager As ITradePlanManager
    Private moOrderSupport As IOrderSupport

    ''' <summary>
    ''' The fulcrum being edited; the settings control can replace the whole object through its
    ''' events, and GetValues returns whichever object is current.
    ''' </summary>
    Private moFulcrum As IFulcrum
    Private moGraph As IOTGraph
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Decides whether a successful submit raises OnAddFulcrum or OnUpdateFulcrum.
    ''' </summary>
    Private mbNewFulcrum As Boolean

    ''' <summary>
    ''' Set by the submit and cancel paths before Close, so the Closing handler knows the edit was
    ''' already reported.
    ''' </summary>
    Private mbButtonClicked As Boolean

    Friend Event OnAddFulcrum()
    Friend Event OnUpdateFulcrum()
    Friend Event OnCancelEdit()
    Friend Event OnUpdateGraph()
    ''' <summary>
    ''' Result the owner writes back through OnValidate; enuNoError is the default value, so if no
    ''' handler sets it, validation passes.
    ''' </summary>
    Friend Enum enuFulcrumValidationError
        enuNoError
        enuFireOnSubmit
        enuTradingCushionInvalid
        enuFulcrumCushionInvalid
    End Enum
    ''' <summary>
    ''' ByRef lets a handler return a result that ValidateFulcrumInput reads once RaiseEvent
    ''' returns.
    ''' </summary>
    Friend Event OnValidate(ByRef nValidationError As enuFulcrumValidationError)

    Private WithEvents ctlGlobalOrderInfo As New ctlGlobalOrderInfo
    Private WithEvents ctlTradePlanSource As New ctlTradePlanSource
    Private WithEvents ctlFulcrumSettings As New ctlFulcrumSettings

    ''' <summary>
    ''' Each child control is sized to the label that reserves its place on the form; the Resize
    ''' handlers below repeat this.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlGlobalOrderInfo.SetControlSize(lblctlGlobalOrderInfo)
        ctlTradePlanSource.SetControlSize(lblctlTradePlanSource)
        ctlFulcrumSettings.SetControlSize(lblctlFulcrumSettings)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Fulcrum Editor")
        chkSetAsDefault.Text = TL("Set as Default")
    End Sub

    Private Sub frmEditFulcrum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ini As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)
        ' The form is parented to the chart before its saved position is restored.
        QuariRex.CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)
        ini.RestoreFormPosition(Me, Me.Location, Me.Size)
        ini.Dispose()
    End Sub

    Private Sub frmEditFulcrum_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim ini As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        ini.SaveFormPosition(Me)
        ini.Dispose()

        ' Closing the window any other way, such as the close box, still tells the owner that the
        ' edit was cancelled.
        If mbButtonClicked = False Then
            RaiseEvent OnCancelEdit()
        End If
    End Sub

    Private Sub frmEditFulcrum_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        SetForegroundWindow(Me.Handle)
    End Sub

    Private Sub lblctlGlobalOrderInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblctlGlobalOrderInfo.Resize
        ctlBase.SetControlSize(ctlGlobalOrderInfo, lblctlGlobalOrderInfo)
    End Sub

    Private Sub lblctlTradePlanSource_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblctlTradePlanSource.Resize
        ctlBase.SetControlSize(ctlTradePlanSource, lblctlTradePlanSource)
    End Sub

    Private Sub ctlGlobalOrderInfo_OnAccountChanged(ByVal sAccount As String) Handles ctlGlobalOrderInfo.OnAccountChanged
        moFulcrum.AccountName = sAccount
    End Sub

    Private Sub ctlGlobalOrderInfo_OnCancelPlan() Handles ctlGlobalOrderInfo.OnCancelPlan
        ' Set before Close so the Closing handler does not raise OnCancelEdit a second time.
        mbButtonClicked = True
        RaiseEvent OnCancelEdit()
        Me.Close()
    End Sub

    Private Sub ctlGlobalOrderInfo_OnQuantityChanged(ByVal fQuantity As Single) Handles ctlGlobalOrderInfo.OnQuantityChanged
        moFulcrum.InitialQuantity = fQuantity
        UpdateTradePlan()
    End Sub

    Private Sub ctlGlobalOrderInfo_OnSubmitPlan() Handles ctlGlobalOrderInfo.OnSubmitPlan
        Dim sError As String

        ' A failed validation can leave sError empty, for example when the user declines the
        ' fire-now confirmation; then no message box appears.
        If ValidateInput(sError) = True Then
            mbButtonClicked = True
            If mbNewFulcrum = True Then
                RaiseEvent OnAddFulcrum()
            Else
                RaiseEvent OnUpdateFulcrum()
            End If
            Me.Close()
        Else
            If sError IsNot Nothing AndAlso sError.Length > 0 Then
                MsgBox(sError, vbInformation, TL("Invalid Fulcrum Configuration!"))
            End If
        End If
    End Sub

    Private Sub ctlGlobalOrderInfo_OnTradeChanged(ByVal bLong As Boolean, ByVal bEither As Boolean) Handles ctlGlobalOrderInfo.OnTradeChanged
        ' The first true case wins. With bLong True the result is Buy whatever bEither holds; with
        ' False/False it is Sell; with False/True it is SellShort.
        Select Case True
            Case bLong
                moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuBuy
            Case Not bLong And Not bEither
                moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSell
            Case Not bLong And bEither
                moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSellShort
        End Select

        UpdateTradePlan()
        RaiseEvent OnUpdateGraph()
    End Sub

    Private Sub ctlFulcrumSettings_OnUpdateFulcrum(ByVal oFulcrum As IFulcrum) Handles ctlFulcrumSettings.OnUpdateFulcrum
        ' The owner is told only after moFulcrum holds the object from the settings control.
        moFulcrum = oFulcrum
        RaiseEvent OnUpdateFulcrum()
    End Sub

    Private Sub ctlFulcrumSettings_OnUpdateGraph(ByVal oFulcrum As IFulcrum) Handles ctlFulcrumSettings.OnUpdateGraph
        moFulcrum = oFulcrum
        RaiseEvent OnUpdateGraph()
    End Sub

    Private Sub ctlTradePlanSource_OnLoadTemplate(ByVal sTemplate As String) Handles ctlTradePlanSource.OnLoadTemplate
        moFulcrum.TradePlan = sTemplate
        UpdateTradePlan()
    End Sub

    ''' <summary>
    ''' Entry point the owner calls before showing the form. It copies the references, resolves the
    ''' fulcrum's template and initialises all three child controls.
    ''' </summary>
    Friend Sub Initialize(ByVal oTradePlanManager As ITradePlanManager, _
                          ByVal listTemplates As List(Of String), _
                          ByVal oOrderSupport As IOrderSupport, _
                          ByVal oDP As CNSDPBase, _
                          ByVal oSymbol As LandeBex, _
                          ByVal oFulcrum As IFulcrum, _
                          ByVal oGraph As IOTGraph, _
                          ByVal sBroker As String, _
                          ByVal sDefaultAccount As String, _
                          ByVal nActiveChartHandle As Integer, _
                          ByVal sProfile As String, _
                          ByVal bNewFulcrum As Boolean, _
                          ByVal nCurrentRec As Integer)
        moTradePlanManager = oTradePlanManager
        moOrderSupport = oOrderSupport
        moFulcrum = oFulcrum
        moGraph = oGraph
        moDP = oDP
        mnActiveChartHandle = nActiveChartHandle
        mbNewFulcrum = bNewFulcrum

        ' The fulcrum's TradePlan name must resolve to a template, since oTemplate is dereferenced
        ' just below.
        Dim oTemplate As ITradePlanTemplate = moTradePlanManager.TradePlanTemplate(moFulcrum.TradePlan)
        Dim oTradePlan As ITradePlan

        ' Buy and SellShort both use the template's long plan, and Sell uses the short plan;
        ' UpdateTradePlan follows the same rule.
        If moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuBuy Or _
           moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSellShort Then
            oTradePlan = oTemplate.LongPlan
        Else
            oTradePlan = oTemplate.ShortPlan
        End If

        moFulcrum.AccountName = sDefaultAccount
        oTradePlan.AccountName = sDefaultAccount
        ' The plan's quantity is reset to 0, and that 0 is copied into moFulcrum below, so a
        ' submit fails the quantity check until the user enters an amount above zero.
        oTradePlan.InitialQuantity = 0.0

        ctlTradePlanSource.Initialize(listTemplates, _
                                      moFulcrum.TradePlan, _
                                      False, _
                                      False)
        ctlGlobalOrderInfo.Initialize(moDP, oSymbol, moOrderSupport, sBroker, sProfile, 0, 0, True)
        ctlFulcrumSettings.Initialize(moFulcrum, False, Nothing)

        ' The TradePlan index is True only for SellShort, telling the order info control which way
        ' the plan is used.
        ctlGlobalOrderInfo.TradePlan(moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSellShort) = oTradePlan
        moFulcrum.InitialQuantity = oTradePlan.InitialQuantity

        RaiseEvent OnUpdateGraph()
    End Sub

    ''' <summary>
    ''' The owner calls this after OnAddFulcrum or OnUpdateFulcrum. It hands back the stored
    ''' objects, the Set as Default check state and the new-or-existing flag.
    ''' </summary>
    Friend Sub GetValues(ByRef oFulcrum As IFulcrum, _
                         ByRef oGraph As IOTGraph, _
                         ByRef oDP As CNSDPBase, _
                         ByRef bSetDefaults As Boolean, _
                         ByRef bNewFulcrum As Boolean)
        oFulcrum = moFulcrum
        oGraph = moGraph
        oDP = moDP
        bSetDefaults = chkSetAsDefault.Checked
        bNewFulcrum = mbNewFulcrum
    End Sub

    ''' <summary>
    ''' Pushes the current moFulcrum into the settings control, for when the owner has changed the
    ''' fulcrum from outside the form.
    ''' </summary>
    Friend Sub RefreshValues()
        ctlFulcrumSettings.RefreshValues(moFulcrum)
    End Sub

    Private Sub UpdateTradePlan()
        ' The template is looked up again on every call, so a template or direction change takes
        ' effect at once; a name that does not resolve leaves the control unchanged.
        Dim oTemplate As ITradePlanTemplate = moTradePlanManager.TradePlanTemplate(moFulcrum.TradePlan)
        Dim oTradePlan As ITradePlan

        If oTemplate Is Nothing Then
            Exit Sub
        End If

        If moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuBuy Or _
           moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSellShort Then
            oTradePlan = oTemplate.LongPlan
        Else
            oTradePlan = oTemplate.ShortPlan
        End If

        ' Carries the fulcrum's quantity into the selected plan before the order info control
        ' receives it.
        oTradePlan.InitialQuantity = moFulcrum.InitialQuantity
        ctlGlobalOrderInfo.TradePlan(moFulcrum.TradeCondition = IFulcrum.enuFulcrumTradeCondition.enuSellShort) = oTradePlan
    End Sub

    ''' <summary>
    ''' The checks run in order: account, quantity above 0, trade plan name, then template lookup.
    ''' The first failure sets sError and returns False. After that the template's plans are filled
    ''' in and validated, and the fulcrum checks run.
    ''' </summary>
    Private Function ValidateInput(ByRef sError As String) As Boolean
        If moFulcrum.AccountName Is Nothing OrElse moFulcrum.AccountName.Length = 0 Then
            sError = TL("You must specify an account to trade once the fulcrum fires.")
            Return False
        End If

        If moFulcrum.InitialQuantity <= 0 Then
            sError = TL("You must specify a quantity to trade once the fulcrum fires.")
            Return False
        End If

        If moFulcrum.TradePlan Is Nothing OrElse moFulcrum.TradePlan.Length = 0 Then
            sError = TL("You must specify a Trade Plan to trade once the fulcrum fires.")
            Return False
        End If

        Dim oTemplate As ITradePlanTemplate = moTradePlanManager.TradePlanTemplate(moFulcrum.TradePlan)
        If oTemplate Is Nothing Then
            sError = TL("The selected trade plan could not be loaded.  Please choose another trade plan.")
            Return False
        End If

        ' Both plans get the symbol, bar settings, quantity and account whatever the direction,
        ' because SellShort validates both plans.
        oTemplate.LongPlan.Symbol = moFulcrum.Symbol
        oTemplate.LongPlan.Country = moFulcrum.Country
        oTemplate.LongPlan.Exchange = moFulcrum.Exchange
        oTemplate.LongPlan.SymbolType = moFulcrum.SymbolType

        oTemplate.LongPlan.Periodicity = moFulcrum.Periodicity
        oTemplate.LongPlan.Compression = moFulcrum.Compression

        oTemplate.ShortPlan.Symbol = moFulcrum.Symbol
        oTemplate.ShortPlan.Country = moFulcrum.Country
        oTemplate.ShortPlan.Exchange = moFulcrum.Exchange
        oTemplate.ShortPlan.SymbolType = moFulcrum.SymbolType

        oTemplate.ShortPlan.Periodicity = moFulcrum.Periodicity
        oTemplate.ShortPlan.Compression = moFulcrum.Compression

        oTemplate.LongPlan.InitialQuantity = moFulcrum.InitialQuantity
        oTemplate.ShortPlan.InitialQuantity = moFulcrum.InitialQuantity

        oTemplate.LongPlan.AccountName = moFulcrum.AccountName
        oTemplate.ShortPlan.AccountName = moFulcrum.AccountName

        moTradePlanManager.TranslatePlan(oTemplate.LongPlan)
        moTradePlanManager.TranslatePlan(oTemplate.ShortPlan)

        Dim bValid As Boolean
        ' SellShort validates the long plan and then, only if it passed, the short plan; Buy
        ' checks only the long plan and Sell only the short plan.
        Select Case moFulcrum.TradeCondition
            Case IFulcrum.enuFulcrumTradeCondition.enuSellShort
                bValid = moTradePlanManager.ValidateTradePlan(oTemplate.LongPlan, moOrderSupport, True, Nothing, sError)
                If bValid = True Then
                    bValid = moTradePlanManager.ValidateTradePlan(oTemplate.ShortPlan, moOrderSupport, True, Nothing, sError)
                End If
            Case IFulcrum.enuFulcrumTradeCondition.enuBuy
                bValid = moTradePlanManager.ValidateTradePlan(oTemplate.LongPlan, moOrderSupport, True, Nothing, sError)
            Case IFulcrum.enuFulcrumTradeCondition.enuSell
                bValid = moTradePlanManager.ValidateTradePlan(oTemplate.ShortPlan, moOrderSupport, True, Nothing, sError)
        End Select

        If bValid = False Then
            ' The manager's message gets a prefix only when it is non-empty, so an empty error
            ' stays empty and the submit handler shows no box.
            If sError IsNot Nothing AndAlso sError.Length > 0 Then
                sError = TL("Trade Plan Validation Error: %1", sError)
            End If
            Return False
        End If

        Return ValidateFulcrumInput(sError)
    End Function

    ''' <summary>
    ''' Runs the settings control's own checks first, then asks the owner through OnValidate.
    ''' Cushion errors set sError, and the fire-on-submit case asks the user to confirm.
    ''' </summary>
    Private Function ValidateFulcrumInput(ByRef sError As String) As Boolean
        If ctlFulcrumSettings.ValidateInput(sError) = False Then
            Return False
        End If

        Dim nValidationError As enuFulcrumValidationError
        RaiseEvent OnValidate(nValidationError)

        Dim nMBResult As MsgBoxResult

        ' Firing on submit is a warning, not an error: Yes lets the method go on to return True,
        ' and any other answer returns False without setting sError here.
        If nValidationError = enuFulcrumValidationError.enuFireOnSubmit Then
            nMBResult = MsgBox(TL("The fulcrum will fire immediately with the current settings.") & vbCrLf & _
                                    TL("Do you want to continue?"), _
                                    MsgBoxStyle.YesNo, _
                                    TL("Fulcrum Confirmation"))
            If nMBResult <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        If nValidationError = enuFulcrumValidationError.enuTradingCushionInvalid Then
            sError = TL("The fulcrum's trading cushion is invalid.") & vbCrLf & _
                     TL("The trading cushion must be outside the fulcrum zone cushion.")
            Return False
        End If

        If nValidationError = enuFulcrumValidationError.enuFulcrumCushionInvalid Then
            sError = TL("The fulcrum zone cushion is invalid.") & vbCrLf & _
                     TL("The fulcrum zone cushion must be outside the fulcrum line and within the trading cushion.")
            Return False
        End If

        Return True
    End Function
End Class
