' Shows order notifications and order confirmations in four grids: an open view and a historical
' view over each of two in-memory tables. User actions on those grids become events for the owner.
' Initialize must run first; it builds the tables and views, restores each view's sort string and
' grid layout from the brokerage ini table, and binds the grids, while Terminate saves those
' settings back and releases everything. The owner feeds rows in through AddNotification and
' AddConfirmation and prunes them with the Remove methods, and DefaultAccountChanged refilters all
' four views. Clicks, edits and menu choices read the selected view rows and raise events carrying
' their key values, leaving what is done with them to the handlers.
Option Compare Text
Option Strict On
Option Explicit On
Imports CallaRo
Imports PelviLix
Imports C1.Win.C1TrueDBGrid
Imports Microsoft.VisualBasic.DateAndTime
Imports QuariRex

Friend Class ctlNotifyConfirm
	Inherits ctlBase
	
	''' <summary>
	''' These keys name where Initialize reads and Terminate writes the Sort string of each of the
	''' four views, all under one section.
	''' </summary>
	Private Const INI_SECTION_SETTINGS As String = "Notification Confirmation Control Settings"	'INI section constant for the settings
	Private Const INI_ITEM_OPEN_NOTIFICATIONS_SORT As String = "Open Notifications Sort"	'INI item constant for the open notifications sort
	Private Const INI_ITEM_HIST_NOTIFICATIONS_SORT As String = "Historical Notifications Sort"	'INI item constant for the historical notifications sort
	Private Const INI_ITEM_OPEN_CONFIRMATIONS_SORT As String = "Open Confirmations Sort"	'INI item constant for the open confirmations sort
	Private Const INI_ITEM_HIST_CONFIRMATIONS_SORT As String = "Historical Confirmations Sort"	'INI item constant for the historical confirmations sort
	
	''' <summary>
	''' Wrappers around the four grids, created in InitGrids. The open grids get Simple selection
	''' and the historical grids get Extended selection, which is why the historical delete paths
	''' loop over every selected row.
	''' </summary>
	Private WithEvents moGridOpenNotifications As CGrid	'grid object
	Private WithEvents moGridHistNotifications As CGrid	'grid object
	Private WithEvents moGridOpenConfirmations As CGrid	'grid object
	Private WithEvents moGridHistConfirmations As CGrid	'grid object
	
	''' <summary>
	''' Created in Initialize, used by the matching HeadClick handler to work out the next sort
	''' string for a clicked column, and disposed in Terminate.
	''' </summary>
	Private moOpenNotificationsCustomSort As CCustomSort	'custom sort object
	Private moHistNotificationsCustomSort As CCustomSort	'custom sort object
	Private moOpenConfirmationsCustomSort As CCustomSort	'custom sort object
	Private moHistConfirmationsCustomSort As CCustomSort	'custom sort object
	
	''' <summary>
	''' Each table holds both open and historical rows, told apart by its Open column, which is also
	''' part of the primary key. The same item can therefore sit in the table once as open and once
	''' as historical.
	''' </summary>
	Private mdtNotifications As DataTable	'rt model
	Private mdtConfirmations As DataTable	'rt model
	
	''' <summary>
	''' Pairs of views over the same table, separated only by RowFilter on Open and the account
	''' name. Grid row numbers and SelectedRows entries index into these views, not into the tables.
	''' </summary>
	Private mdvOpenNotifications As DataView	'displayed view
	Private mdvHistNotifications As DataView	'displayed view
	Private mdvOpenConfirmations As DataView	'displayed view
	Private mdvHistConfirmations As DataView	'displayed view
	
	''' <summary>
	''' The control raises these events and leaves acting on them to its owner. Inside this class
	''' the tables change only through the Friend Add and Remove methods.
	''' </summary>
	Friend Event OnGridDoubleClick(ByVal sender As Object, ByVal e As GridClickEventArgs)
	Friend Event OnGridColUpdate(ByVal sender As Object, ByVal e As GridColUpdateEventArgs)
	Friend Event OnConfirmOrder(ByVal sOrderNumber As String)
	Friend Event OnDeleteOrderConfirmation(ByVal sOrderNum As String)
	Friend Event OnDeleteOrderNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
	Friend Event OnNotificationAcknowledged(ByVal oNotification As IOrderNotification)
	
	''' <summary>
	''' Immutable payload for OnGridDoubleClick: the instrument and bar settings of the row that was
	''' double-clicked, plus a flag saying whether a row was selected.
	''' </summary>
	Friend Structure GridClickEventArgs
		
		Public ReadOnly bValidClick As Boolean
		Public ReadOnly sSymbol As String
		Public ReadOnly sCountry As String
		Public ReadOnly sExchange As String
		Public ReadOnly nSymbolType As enuSymbolType
		Public ReadOnly nPeriodicity As enuPeriodicity
		Public ReadOnly nCompression As Short
		
		Friend Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bValidClick As Boolean)
			Me.sSymbol = sSymbol
			Me.sCountry = sCountry
			Me.sExchange = sExchange
			Me.nSymbolType = nSymbolType
			Me.nPeriodicity = nPeriodicity
			Me.nCompression = nCompression
			Me.bValidClick = bValidClick
		End Sub
		
	End Structure
	
	''' <summary>
	''' Immutable payload type declared for OnGridColUpdate, carrying a bar date, account,
	''' instrument identity, bar settings and the order's quantity, action, type and prices.
	''' </summary>
	Friend Structure GridColUpdateEventArgs
		
		Public ReadOnly dBarDate As Date
		Public ReadOnly sAccountName As String
		Public ReadOnly sSymbol As String
		Public ReadOnly sCountry As String
		Public ReadOnly sExchange As String
		Public ReadOnly nSymbolType As enuSymbolType
		Public ReadOnly nPeriodicity As enuPeriodicity
		Public ReadOnly nCompression As Short
		Public ReadOnly fQuantity As Single
		Public ReadOnly nOrderAction As IOrder.enuOrderAction
		Public ReadOnly nOrderType As IOrder.enuOrderType
		Public ReadOnly dOrderPrice As Double
		Public ReadOnly dStopPrice As Double
		
		Friend Sub New(ByVal dBarDate As Date, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal fQuantity As Single, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal dOrderPrice As Double, ByVal dStopPrice As Double)
			Me.dBarDate = dBarDate
			Me.sAccountName = sAccountName
			Me.sSymbol = sSymbol
			Me.sCountry = sCountry
			Me.sExchange = sExchange
			Me.nSymbolType = nSymbolType
			Me.nPeriodicity = nPeriodicity
			Me.nCompression = nCompression
			Me.fQuantity = fQuantity
			Me.nOrderAction = nOrderAction
			Me.nOrderType = nOrderType
			Me.dOrderPrice = dOrderPrice
			Me.dStopPrice = dStopPrice
		End Sub
		
	End Structure
	
	''' <summary>
	''' Only builds the designer controls. The tables, views, grids and sort objects all stay
	''' Nothing until Initialize is called.
	''' </summary>
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Passes every visible caption and tooltip through TL, so the tab titles, the Confirm button
	''' and the confirmation grid tooltips follow the current language.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		tpOpenNotifications.Text = TL("Open Notifications")
		tpHistNotifications.Text = TL("Historical Notifications")
		tpOpenConfirmations.Text = TL("Open Confirmations")
		tpHistConfirmations.Text = TL("Historical Confirmations")
		cmdConfirm.Text = TL("&Confirm")
		ttMain.SetToolTip(tdbOpenConfirmations, TL("Open Order Confirmations"))
		ttMain.SetToolTip(tdbHistConfirmations, TL("Historical Order Confirmations"))
	End Sub
	
	''' <summary>
	''' Fires when a cell edit is committed in the open notifications grid, the only grid InitGrids
	''' leaves updatable. A Bookmark below zero means no current row, so nothing is raised.
	''' </summary>
	Private Sub tdbOpenNotifications_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbOpenNotifications.AfterColUpdate
		If tdbOpenNotifications.Bookmark >= 0 Then
			Dim nRow As Integer
			Dim oNotification As IOrderNotification
			
			nRow = tdbOpenNotifications.Bookmark
			' The notification sent out carries only the identifying fields read from the current
			' view row (account, instrument, periodicity, compression and date), enough for a
			' handler to locate the record.
			oNotification = New COrderNotification
			oNotification.AccountName = CType(mdvOpenNotifications.Item(nRow).Item("AccountName"), String)
			oNotification.Symbol = CType(mdvOpenNotifications.Item(nRow).Item("Symbol"), String)
			oNotification.Country = CType(mdvOpenNotifications.Item(nRow).Item("Country"), String)
			oNotification.Exchange = CType(mdvOpenNotifications.Item(nRow).Item("Exchange"), String)
			oNotification.SymbolType = CType(mdvOpenNotifications.Item(nRow).Item("SymbolType"), enuSymbolType)
			oNotification.Periodicity = CType(mdvOpenNotifications.Item(nRow).Item("Periodicity"), enuPeriodicity)
			oNotification.Compression = CType(mdvOpenNotifications.Item(nRow).Item("Compression"), Short)
			oNotification.Date = CType(mdvOpenNotifications.Item(nRow).Item("Date"), Date)
			RaiseEvent OnNotificationAcknowledged(oNotification)
		End If
	End Sub
	
	''' <summary>
	''' Double-clicking a notification row reports that row's instrument and bar settings so the
	''' owner can act on it. The first selected row is used even if more are selected.
	''' </summary>
	Private Sub tdbOpenNotifications_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tdbOpenNotifications.DoubleClick
		If tdbOpenNotifications.SelectedRows.Count > 0 Then
			Dim nRow As Integer
			Dim sSymbol As String
			Dim sCountry As String
			Dim sExchange As String
			Dim nSymbolType As enuSymbolType
			Dim nPeriodicity As enuPeriodicity
			Dim nCompression As Short
			
			' SelectedRows holds view row indexes, so this value addresses mdvOpenNotifications
			' directly and stays correct whatever sort the view has.
			nRow = CInt(tdbOpenNotifications.SelectedRows.Item(0))
			sSymbol = CType(mdvOpenNotifications.Item(nRow).Item("Symbol"), String)
			sCountry = CType(mdvOpenNotifications.Item(nRow).Item("Country"), String)
			sExchange = CType(mdvOpenNotifications.Item(nRow).Item("Exchange"), String)
			nSymbolType = CType(mdvOpenNotifications.Item(nRow).Item("SymbolType"), enuSymbolType)
			nPeriodicity = CType(mdvOpenNotifications.Item(nRow).Item("Periodicity"), enuPeriodicity)
			nCompression = CType(mdvOpenNotifications.Item(nRow).Item("Compression"), Short)
			' The final flag is always True here, because the enclosing check already required at
			' least one selected row.
			RaiseEvent OnGridDoubleClick(Me, New ctlNotifyConfirm.GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (tdbOpenNotifications.SelectedRows.Count > 0)))
		End If
	End Sub
	
	''' <summary>
	''' Same as the open notifications double-click but reads mdvHistNotifications. In this
	''' Extended-select grid, only the first selected row is reported.
	''' </summary>
	Private Sub tdbHistNotifications_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tdbHistNotifications.DoubleClick
		If tdbHistNotifications.SelectedRows.Count > 0 Then
			Dim nRow As Integer
			Dim sSymbol As String
			Dim sCountry As String
			Dim sExchange As String
			Dim nSymbolType As enuSymbolType
			Dim nPeriodicity As enuPeriodicity
			Dim nCompression As Short
			
			nRow = CInt(tdbHistNotifications.SelectedRows.Item(0))
			sSymbol = CType(mdvHistNotifications.Item(nRow).Item("Symbol"), String)
			sCountry = CType(mdvHistNotifications.Item(nRow).Item("Country"), String)
			sExchange = CType(mdvHistNotifications.Item(nRow).Item("Exchange"), String)
			nSymbolType = CType(mdvHistNotifications.Item(nRow).Item("SymbolType"), enuSymbolType)
			nPeriodicity = CType(mdvHistNotifications.Item(nRow).Item("Periodicity"), enuPeriodicity)
			nCompression = CType(mdvHistNotifications.Item(nRow).Item("Compression"), Short)
			RaiseEvent OnGridDoubleClick(Me, New ctlNotifyConfirm.GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (tdbHistNotifications.SelectedRows.Count > 0)))
		End If
	End Sub
	
	''' <summary>
	''' Reports the first selected open confirmation's instrument and bar settings. The columns read
	''' here exist in the confirmations table under the same names as in the notifications table.
	''' </summary>
	Private Sub tdbOpenConfirmations_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tdbOpenConfirmations.DoubleClick
		If tdbOpenConfirmations.SelectedRows.Count > 0 Then
			Dim nRow As Integer
			Dim sSymbol As String
			Dim sCountry As String
			Dim sExchange As String
			Dim nSymbolType As enuSymbolType
			Dim nPeriodicity As enuPeriodicity
			Dim nCompression As Short
			
			nRow = CInt(tdbOpenConfirmations.SelectedRows.Item(0))
			sSymbol = CType(mdvOpenConfirmations.Item(nRow).Item("Symbol"), String)
			sCountry = CType(mdvOpenConfirmations.Item(nRow).Item("Country"), String)
			sExchange = CType(mdvOpenConfirmations.Item(nRow).Item("Exchange"), String)
			nSymbolType = CType(mdvOpenConfirmations.Item(nRow).Item("SymbolType"), enuSymbolType)
			nPeriodicity = CType(mdvOpenConfirmations.Item(nRow).Item("Periodicity"), enuPeriodicity)
			nCompression = CType(mdvOpenConfirmations.Item(nRow).Item("Compression"), Short)
			RaiseEvent OnGridDoubleClick(Me, New ctlNotifyConfirm.GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (tdbOpenConfirmations.SelectedRows.Count > 0)))
		End If
	End Sub
	
	''' <summary>
	''' Reports the first selected historical confirmation's instrument and bar settings through the
	''' same event that all four grids share.
	''' </summary>
	Private Sub tdbHistConfirmations_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tdbHistConfirmations.DoubleClick
		If tdbHistConfirmations.SelectedRows.Count > 0 Then
			Dim nRow As Integer
			Dim sSymbol As String
			Dim sCountry As String
			Dim sExchange As String
			Dim nSymbolType As enuSymbolType
			Dim nPeriodicity As enuPeriodicity
			Dim nCompression As Short
			
			nRow = CInt(tdbHistConfirmations.SelectedRows.Item(0))
			sSymbol = CType(mdvHistConfirmations.Item(nRow).Item("Symbol"), String)
			sCountry = CType(mdvHistConfirmations.Item(nRow).Item("Country"), String)
			sExchange = CType(mdvHistConfirmations.Item(nRow).Item("Exchange"), String)
			nSymbolType = CType(mdvHistConfirmations.Item(nRow).Item("SymbolType"), enuSymbolType)
			nPeriodicity = CType(mdvHistConfirmations.Item(nRow).Item("Periodicity"), enuPeriodicity)
			nCompression = CType(mdvHistConfirmations.Item(nRow).Item("Compression"), Short)
			RaiseEvent OnGridDoubleClick(Me, New ctlNotifyConfirm.GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (tdbHistConfirmations.SelectedRows.Count > 0)))
		End If
	End Sub
	
	''' <summary>
	''' Formats cells by their DataField, not their caption. The grid shows "Closest Loss Stop
	''' Level", but the field is LossStopLevel. Rows outside the view's range are left alone,
	''' because they cannot be looked up in mdvOpenNotifications.
	''' </summary>
	Private Sub tdbOpenNotifications_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbOpenNotifications.FormatText
		Dim dt As Date
		Dim sDataField As String
		
		sDataField = e.Column.DataField
		If e.Row < 0 Or e.Row >= mdvOpenNotifications.Count Then
			'nothing
		ElseIf StrComp(e.Column.DataField, "LossStopLevel") = 0 Or StrComp(e.Column.DataField, "ProfitStopLevel") = 0 Then
			' A stop level of zero or below means none is set. For example, 0 or -1 show "N/A",
			' while 12.5 shows as 12.5000 because FormatNumber is given four decimal places.
			If CDbl(e.Value) <= 0 Then
				e.Value = "N/A"
			Else
				e.Value = FormatNumber(e.Value, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
			End If
		ElseIf StrComp(e.Column.DataField, "Date") = 0 Then
			' The date is read from the view rather than from e.Value so the underlying Date is
			' tested. A value whose hour, minute and second are all zero is shown as a date alone,
			' and any other value keeps the grid's own text, time included.
			dt = CDate(mdvOpenNotifications.Item(e.Row)(sDataField))
			If Hour(dt).CompareTo(0) = 0 And Minute(dt).CompareTo(0) = 0 And Second(dt).CompareTo(0) = 0 Then
				e.Value = CStr(dt.Date)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Same formatting rules as the open notifications grid (stop levels of zero or less show
	''' "N/A", and midnight dates drop their time), applied to mdvHistNotifications rows.
	''' </summary>
	Private Sub tdbHistNotifications_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbHistNotifications.FormatText
		Dim dt As Date
		Dim sDataField As String
		
		sDataField = e.Column.DataField
		If e.Row < 0 Or e.Row >= mdvHistNotifications.Count Then
			'nothing
		ElseIf StrComp(e.Column.DataField, "LossStopLevel") = 0 Or StrComp(e.Column.DataField, "ProfitStopLevel") = 0 Then
			If CDbl(e.Value) <= 0 Then
				e.Value = "N/A"
			Else
				e.Value = FormatNumber(e.Value, 4, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
			End If
		ElseIf StrComp(e.Column.DataField, "Date") = 0 Then
			dt = CDate(mdvHistNotifications.Item(e.Row)(sDataField))
			If Hour(dt).CompareTo(0) = 0 And Minute(dt).CompareTo(0) = 0 And Second(dt).CompareTo(0) = 0 Then
				e.Value = CStr(dt.Date)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Confirmation cells hold enum values for Order Action and Order Type. This handler swaps them
	''' for the text from COrderUtils, and it trims the time from dates that fall exactly at
	''' midnight.
	''' </summary>
	Private Sub tdbOpenConfirmations_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbOpenConfirmations.FormatText
		Dim dt As Date
		Dim sDataField As String
		
		sDataField = e.Column.DataField
		If e.Row < 0 Or e.Row >= mdvOpenConfirmations.Count Then
			'nothing
		ElseIf StrComp(e.Column.DataField, "Order Action") = 0 Then
			' DirectCast works because the "Order Action" column was created with the enum's own
			' type in InitData, so the stored boxed value is already that enum.
			e.Value = COrderUtils.OrderActionToString(DirectCast(mdvOpenConfirmations.Item(e.Row).Item("Order Action"), IOrder.enuOrderAction))
		ElseIf StrComp(e.Column.DataField, "Order Type") = 0 Then
			e.Value = COrderUtils.OrderTypeToString(DirectCast(mdvOpenConfirmations.Item(e.Row).Item("Order Type"), IOrder.enuOrderType))
		ElseIf StrComp(e.Column.DataField, "Date") = 0 Then
			dt = CDate(mdvOpenConfirmations.Item(e.Row)(sDataField))
			If Hour(dt).CompareTo(0) = 0 And Minute(dt).CompareTo(0) = 0 And Second(dt).CompareTo(0) = 0 Then
				e.Value = CStr(dt.Date)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Identical formatting to the open confirmations grid, but it reads from mdvHistConfirmations
	''' so the row index matches this grid's binding.
	''' </summary>
	Private Sub tdbHistConfirmations_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbHistConfirmations.FormatText
		Dim dt As Date
		Dim sDataField As String
		
		sDataField = e.Column.DataField
		If e.Row < 0 Or e.Row >= mdvHistConfirmations.Count Then
			'nothing
		ElseIf StrComp(e.Column.DataField, "Order Action") = 0 Then
			e.Value = COrderUtils.OrderActionToString(DirectCast(mdvHistConfirmations.Item(e.Row).Item("Order Action"), IOrder.enuOrderAction))
		ElseIf StrComp(e.Column.DataField, "Order Type") = 0 Then
			e.Value = COrderUtils.OrderTypeToString(DirectCast(mdvHistConfirmations.Item(e.Row).Item("Order Type"), IOrder.enuOrderType))
		ElseIf StrComp(e.Column.DataField, "Date") = 0 Then
			dt = CDate(mdvHistConfirmations.Item(e.Row)(sDataField))
			If Hour(dt).CompareTo(0) = 0 And Minute(dt).CompareTo(0) = 0 And Second(dt).CompareTo(0) = 0 Then
				e.Value = CStr(dt.Date)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Right-click menu for open confirmations shows only Confirm, and only when a row is selected.
	''' An empty view shows no menu at all.
	''' </summary>
	Private Sub tdbOpenConfirmations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOpenConfirmations.MouseUp
		If mdvOpenConfirmations.Count = 0 Then
			Exit Sub
		End If
		If e.Button = System.Windows.Forms.MouseButtons.Right Then
			mnuConfirmationDelete.Visible = False
			mnuConfirmationConfirm.Visible = (tdbOpenConfirmations.SelectedRows.Count > 0)
			mnuConfirmations.Show(tdbOpenConfirmations, New Point(e.X, e.Y))
		End If
	End Sub
	
	''' <summary>
	''' Right-click menu for historical confirmations shows only Delete, and only when rows are
	''' selected. Both menu items route to cmdConfirm_Click, which picks its action from the
	''' selected tab.
	''' </summary>
	Private Sub tdbHistConfirmations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbHistConfirmations.MouseUp
		If mdvHistConfirmations.Count = 0 Then
			Exit Sub
		End If
		If e.Button = System.Windows.Forms.MouseButtons.Right Then
			mnuConfirmationDelete.Visible = (tdbHistConfirmations.SelectedRows.Count > 0)
			mnuConfirmationConfirm.Visible = False
			mnuConfirmations.Show(tdbHistConfirmations, New Point(e.X, e.Y))
		End If
	End Sub
	
	''' <summary>
	''' Right-click menu for historical notifications shows only Delete, which is handled by
	''' cmdDeleteRecord_Click. Acknowledge is hidden because acknowledging happens by editing the
	''' open grid.
	''' </summary>
	Private Sub tdbHistNotifications_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbHistNotifications.MouseUp
		If mdvHistNotifications.Count = 0 Then
			Exit Sub
		End If
		If e.Button = System.Windows.Forms.MouseButtons.Right Then
			mnuNotificationDelete.Visible = (tdbHistNotifications.SelectedRows.Count > 0)
			mnuNotificationAcknowledge.Visible = False
			mnuNotifications.Show(tdbHistNotifications, New Point(e.X, e.Y))
		End If
	End Sub
	
	''' <summary>
	''' Selection is cleared before resorting because selected row indexes refer to positions in the
	''' view, which a new sort would shift onto different records. The custom sort object turns the
	''' clicked column into the new Sort string, and then receives the applied sort with every
	''' display column.
	''' </summary>
	Private Sub tdbOpenNotifications_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbOpenNotifications.HeadClick
		moGridOpenNotifications.SelectRow(-1)
		mdvOpenNotifications.Sort = moOpenNotificationsCustomSort.GetSort(tdbOpenNotifications.Splits(0).DisplayColumns(e.ColIndex))
		moOpenNotificationsCustomSort.SetSort(tdbOpenNotifications.Splits(0).DisplayColumns, mdvOpenNotifications.Sort)
	End Sub
	
	''' <summary>
	''' Resorts the historical notifications view from a header click, after first clearing the
	''' selection so old row indexes do not point at moved records.
	''' </summary>
	Private Sub tdbHistNotifications_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbHistNotifications.HeadClick
		moGridHistNotifications.SelectRow(-1)
		mdvHistNotifications.Sort = moHistNotificationsCustomSort.GetSort(tdbHistNotifications.Splits(0).DisplayColumns(e.ColIndex))
		moHistNotificationsCustomSort.SetSort(tdbHistNotifications.Splits(0).DisplayColumns, mdvHistNotifications.Sort)
	End Sub
	
	''' <summary>
	''' Resorts the open confirmations view from a header click, using its own custom sort object so
	''' each grid keeps an independent sort.
	''' </summary>
	Private Sub tdbOpenConfirmations_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbOpenConfirmations.HeadClick
		moGridOpenConfirmations.SelectRow(-1)
		mdvOpenConfirmations.Sort = moOpenConfirmationsCustomSort.GetSort(tdbOpenConfirmations.Splits(0).DisplayColumns(e.ColIndex))
		moOpenConfirmationsCustomSort.SetSort(tdbOpenConfirmations.Splits(0).DisplayColumns, mdvOpenConfirmations.Sort)
	End Sub
	
	''' <summary>
	''' Resorts the historical confirmations view from a header click. Terminate saves the resulting
	''' Sort string, so the order survives a restart.
	''' </summary>
	Private Sub tdbHistConfirmations_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbHistConfirmations.HeadClick
		moGridHistConfirmations.SelectRow(-1)
		mdvHistConfirmations.Sort = moHistConfirmationsCustomSort.GetSort(tdbHistConfirmations.Splits(0).DisplayColumns(e.ColIndex))
		moHistConfirmationsCustomSort.SetSort(tdbHistConfirmations.Splits(0).DisplayColumns, mdvHistConfirmations.Sort)
	End Sub
	
	''' <summary>
	''' One handler serves the Confirm button and both confirmation menu items, choosing by tab. On
	''' the open tab it confirms the first selected order; on any other tab it deletes every
	''' selected historical confirmation. The menu item that was clicked does not decide the action.
	''' </summary>
	Private Sub cmdConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConfirm.Click, mnuConfirmationConfirm.Click, mnuConfirmationDelete.Click
		If tabNotifications.SelectedTab Is tpOpenConfirmations Then
			If tdbOpenConfirmations.SelectedRows.Count > 0 Then
				Dim nRow As Integer
				Dim sOrderNum As String
				
				nRow = CInt(tdbOpenConfirmations.SelectedRows.Item(0))
				sOrderNum = CType(mdvOpenConfirmations.Item(nRow).Item("Order Number"), String)
				' The open grid uses Simple selection, so only the first selected row's order
				' number is sent.
				RaiseEvent OnConfirmOrder(sOrderNum)
			Else
				MsgBox(TL("Select an order confirmation to submit."), MsgBoxStyle.Information, TL("Submit Order Confirmation"))
			End If
		Else
			If tdbHistConfirmations.SelectedRows.Count > 0 Then
				Dim nRow As Integer
				Dim udtAnswer As MsgBoxResult
				Dim sOrderNumbers() As String
				Dim nIndex As Integer
				
				udtAnswer = MsgBox(TL("Are you sure you want to delete the selected order confirmation?"), MsgBoxStyle.YesNo, TL("Confirm Removal of Order Confirmation Record"))
				If udtAnswer = MsgBoxResult.Yes Then
					' Order numbers are all collected before any event is raised. A handler that
					' removes rows from the table would otherwise shift the view indexes still
					' waiting to be read.
					ReDim sOrderNumbers(tdbHistConfirmations.SelectedRows.Count - 1)
					For nIndex = 0 To tdbHistConfirmations.SelectedRows.Count - 1
						nRow = CInt(tdbHistConfirmations.SelectedRows.Item(nIndex))
						sOrderNumbers(nIndex) = CType(mdvHistConfirmations.Item(nRow).Item("Order Number"), String)
					Next 
					For nIndex = 0 To sOrderNumbers.Length - 1
						RaiseEvent OnDeleteOrderConfirmation(sOrderNumbers(nIndex))
					Next 
				End If
			Else
				MsgBox(TL("Select an order confirmation to delete."), MsgBoxStyle.Information, TL("Delete Order Confirmation"))
			End If
		End If
	End Sub
	
	''' <summary>
	''' Deletes the selected historical notifications after a Yes/No prompt. It raises one
	''' OnDeleteOrderNotification per row with the account, instrument and date, then clears the
	''' grid selection.
	''' </summary>
	Private Sub cmdDeleteRecord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNotificationDelete.Click
		If tdbHistNotifications.SelectedRows.Count > 0 Then
			Dim nRow As Integer
			Dim udtAnswer As MsgBoxResult
			Dim sAccountNames() As String
			Dim sSymbol() As String
			Dim sCountry() As String
			Dim sExchange() As String
			Dim nSymbolType() As enuSymbolType
			Dim dDate() As Date
			Dim nIndex As Integer
			
			udtAnswer = MsgBox(TL("Are you sure you want to delete the selected notifications?"), MsgBoxStyle.YesNo, TL("Confirm Removal of Notification Record"))
			If udtAnswer = MsgBoxResult.Yes Then
				' Six parallel arrays, one slot per selected row, hold each row's fields so they
				' are captured before any handler runs and can change the view.
				ReDim sAccountNames(tdbHistNotifications.SelectedRows.Count - 1)
				ReDim sSymbol(tdbHistNotifications.SelectedRows.Count - 1)
				ReDim sCountry(tdbHistNotifications.SelectedRows.Count - 1)
				ReDim sExchange(tdbHistNotifications.SelectedRows.Count - 1)
				ReDim nSymbolType(tdbHistNotifications.SelectedRows.Count - 1)
				ReDim dDate(tdbHistNotifications.SelectedRows.Count - 1)
				For nIndex = 0 To tdbHistNotifications.SelectedRows.Count - 1
					nRow = CInt(tdbHistNotifications.SelectedRows.Item(nIndex))
					sAccountNames(nIndex) = CType(mdvHistNotifications(nRow)("AccountName"), String)
					sSymbol(nIndex) = CType(mdvHistNotifications(nRow)("Symbol"), String)
					sCountry(nIndex) = CType(mdvHistNotifications(nRow)("Country"), String)
					sExchange(nIndex) = CType(mdvHistNotifications(nRow)("Exchange"), String)
					nSymbolType(nIndex) = CType(mdvHistNotifications(nRow)("SymbolType"), enuSymbolType)
					dDate(nIndex) = CType(mdvHistNotifications(nRow)("Date"), Date)
				Next 
				For nIndex = 0 To tdbHistNotifications.SelectedRows.Count - 1
					RaiseEvent OnDeleteOrderNotification(sAccountNames(nIndex), sSymbol(nIndex), sCountry(nIndex), sExchange(nIndex), nSymbolType(nIndex), dDate(nIndex))
				Next 
				' Clears the selection so no stale row index survives rows being removed by the
				' handlers.
				moGridHistNotifications.SelectRow(-1)
			End If
		Else
			MsgBox(TL("Select an order to delete."), MsgBoxStyle.Information, TL("Delete Order"))
		End If
	End Sub
	
	''' <summary>
	''' Must be called before any other Friend method, since they all use the views built here. The
	''' order matters: InitData creates the views whose Sort is then set, and InitGrids binds the
	''' grids to those already-sorted views.
	''' </summary>
	Friend Sub Initialize(ByVal oDefaultAccount As IAccount)
		Dim oIni As CIni
		
		oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
		InitData(oIni, oDefaultAccount)
		moOpenNotificationsCustomSort = New CCustomSort
		moHistNotificationsCustomSort = New CCustomSort
		moOpenConfirmationsCustomSort = New CCustomSort
		moHistConfirmationsCustomSort = New CCustomSort
		' If nothing is stored, notifications default to newest first by Date, and confirmations
		' default to an empty Sort, meaning the view keeps table order.
		mdvOpenNotifications.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_NOTIFICATIONS_SORT, "[Date] Desc")
		mdvHistNotifications.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_NOTIFICATIONS_SORT, "[Date] Desc")
		mdvOpenConfirmations.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_CONFIRMATIONS_SORT, "")
		mdvHistConfirmations.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_CONFIRMATIONS_SORT, "")
		InitGrids(oIni)
		oIni.Dispose()
	End Sub
	
	''' <summary>
	''' Builds both tables with their composite primary keys and creates the open and historical
	''' views. With no default account, no RowFilter is set, so each pair of views shows every row,
	''' open and historical alike, until DefaultAccountChanged sets one.
	''' </summary>
	Private Sub InitData(ByVal oIni As CIni, ByVal oDefaultAccount As IAccount)
		' Array bounds are upper indexes, so these hold 9 and 12 key columns, matching the
		' assignments below.
		Dim aNotificationsPrimaryKey(8) As DataColumn
		Dim aConfirmationsPrimaryKey(11) As DataColumn
		
		mdtNotifications = New DataTable("Notifications")
		'this is the notifications table
		mdtNotifications.Columns.Add("AccountName", GetType(String))
		mdtNotifications.Columns.Add("Symbol", GetType(String))
		mdtNotifications.Columns.Add("Country", GetType(String))
		mdtNotifications.Columns.Add("Exchange", GetType(String))
		mdtNotifications.Columns.Add("SymbolType", GetType(enuSymbolType))
		mdtNotifications.Columns.Add("Periodicity", GetType(enuPeriodicity))
		mdtNotifications.Columns.Add("Compression", GetType(Short))
		mdtNotifications.Columns.Add("Date", GetType(Date))
		mdtNotifications.Columns.Add("ProfitStopLevel", GetType(Double))
		mdtNotifications.Columns.Add("LossStopLevel", GetType(Double))
		mdtNotifications.Columns.Add("Acknowledged", GetType(Boolean))
		mdtNotifications.Columns.Add("Open", GetType(Boolean))
		aNotificationsPrimaryKey(0) = mdtNotifications.Columns("AccountName")
		'this is the primary key
		aNotificationsPrimaryKey(1) = mdtNotifications.Columns("Symbol")
		'primary key
		aNotificationsPrimaryKey(2) = mdtNotifications.Columns("Country")
		'primary key
		aNotificationsPrimaryKey(3) = mdtNotifications.Columns("Exchange")
		'primary key
		aNotificationsPrimaryKey(4) = mdtNotifications.Columns("SymbolType")
		'primary key
		aNotificationsPrimaryKey(5) = mdtNotifications.Columns("Periodicity")
		'primary key
		aNotificationsPrimaryKey(6) = mdtNotifications.Columns("Compression")
		'primary key
		aNotificationsPrimaryKey(7) = mdtNotifications.Columns("Date")
		'primary key
		aNotificationsPrimaryKey(8) = mdtNotifications.Columns("Open")
		'primary key
		mdtNotifications.PrimaryKey = aNotificationsPrimaryKey
		' Both views wrap the same table, so rows added through either view land in
		' mdtNotifications, and the RowFilter decides which grid shows them.
		mdvOpenNotifications = New DataView(mdtNotifications)
		mdvHistNotifications = New DataView(mdtNotifications)
		If Not oDefaultAccount Is Nothing Then
			' Account names go through modDBUtils.SQLFixup before being placed inside quotes in
			' the filter expression. Notifications use the column name AccountName, but
			' confirmations use "Account Name", so the filters must differ.
			mdvOpenNotifications.RowFilter = "[Open] = True And [AccountName] = '" & modDBUtils.SQLFixup(oDefaultAccount.AccountName) & "'"
			mdvHistNotifications.RowFilter = "[Open] = False And [AccountName] = '" & modDBUtils.SQLFixup(oDefaultAccount.AccountName) & "'"
		End If
		mdtConfirmations = New DataTable("Confirmations")
		'this is the confirmations table
		mdtConfirmations.Columns.Add("Account Name", GetType(String))
		mdtConfirmations.Columns.Add("Symbol", GetType(String))
		mdtConfirmations.Columns.Add("Country", GetType(String))
		mdtConfirmations.Columns.Add("Exchange", GetType(String))
		mdtConfirmations.Columns.Add("SymbolType", GetType(enuSymbolType))
		mdtConfirmations.Columns.Add("Date", GetType(Date))
		mdtConfirmations.Columns.Add("Quantity", GetType(Single))
		mdtConfirmations.Columns.Add("Order Action", GetType(IOrder.enuOrderAction))
		mdtConfirmations.Columns.Add("Order Type", GetType(IOrder.enuOrderType))
		mdtConfirmations.Columns.Add("Last Price", System.Type.GetType("System.Double"))
		mdtConfirmations.Columns.Add("Limit Price", System.Type.GetType("System.Double"))
		mdtConfirmations.Columns.Add("Stop Price", System.Type.GetType("System.Double"))
		mdtConfirmations.Columns.Add("Open", GetType(Boolean))
		mdtConfirmations.Columns.Add("Periodicity", GetType(enuPeriodicity))
		mdtConfirmations.Columns.Add("Compression", GetType(Short))
		mdtConfirmations.Columns.Add("Order Number", GetType(String))
		' The 12-column key covers every identifying field, including Order Action, Order Type and
		' Open. The same order number can therefore appear once open and once historical.
		aConfirmationsPrimaryKey(0) = mdtConfirmations.Columns("Account Name")
		'this is the primary key
		aConfirmationsPrimaryKey(1) = mdtConfirmations.Columns("Order Number")
		'primary key
		aConfirmationsPrimaryKey(2) = mdtConfirmations.Columns("Date")
		'primary key
		aConfirmationsPrimaryKey(3) = mdtConfirmations.Columns("Symbol")
		'primary key
		aConfirmationsPrimaryKey(4) = mdtConfirmations.Columns("Country")
		'primary key
		aConfirmationsPrimaryKey(5) = mdtConfirmations.Columns("Exchange")
		'primary key
		aConfirmationsPrimaryKey(6) = mdtConfirmations.Columns("SymbolType")
		'primary key
		aConfirmationsPrimaryKey(7) = mdtConfirmations.Columns("Periodicity")
		'primary key
		aConfirmationsPrimaryKey(8) = mdtConfirmations.Columns("Compression")
		'primary key
		aConfirmationsPrimaryKey(9) = mdtConfirmations.Columns("Order Action")
		'primary key
		aConfirmationsPrimaryKey(10) = mdtConfirmations.Columns("Order Type")
		'primary key
		aConfirmationsPrimaryKey(11) = mdtConfirmations.Columns("Open")
		'primary key
		mdtConfirmations.PrimaryKey = aConfirmationsPrimaryKey
		mdvOpenConfirmations = New DataView(mdtConfirmations)
		mdvHistConfirmations = New DataView(mdtConfirmations)
		If Not oDefaultAccount Is Nothing Then
			mdvOpenConfirmations.RowFilter = "[Open] = True And [Account Name] = '" & modDBUtils.SQLFixup(oDefaultAccount.AccountName) & "'"
			mdvHistConfirmations.RowFilter = "[Open] = False And [Account Name] = '" & modDBUtils.SQLFixup(oDefaultAccount.AccountName) & "'"
		End If
	End Sub
	
	''' <summary>
	''' Prepares the four grids. It applies CGrid defaults, loads saved layouts with the given width
	''' lists (six entries for notifications, nine for confirmations), and wraps each grid in a
	''' CGrid. It also limits editing to the open notifications grid, hands certain columns to the
	''' FormatText handlers, and finally binds each grid to its view.
	''' </summary>
	Private Sub InitGrids(ByVal oIni As CIni)
		Dim anNotificationsWidths() As Integer
		Dim anConfirmationsWidths() As Integer
		
		anNotificationsWidths = New Integer() {130, 65, 156, 136, 130, 80}
		anConfirmationsWidths = New Integer() {100, 60, 130, 60, 80, 80, 60, 60, 60}
		CGrid.InitGrid(tdbOpenNotifications)
		CGrid.InitGrid(tdbHistNotifications)
		CGrid.InitGrid(tdbOpenConfirmations)
		CGrid.InitGrid(tdbHistConfirmations)
		CGrid.LoadGrid(oIni, tdbOpenNotifications, anNotificationsWidths)
		CGrid.LoadGrid(oIni, tdbHistNotifications, anNotificationsWidths)
		CGrid.LoadGrid(oIni, tdbOpenConfirmations, anConfirmationsWidths)
		CGrid.LoadGrid(oIni, tdbHistConfirmations, anConfirmationsWidths)
		oIni.Dispose()
		moGridOpenNotifications = New CGrid(tdbOpenNotifications, CGrid.enuMultiSelect.Simple, True)
		moGridHistNotifications = New CGrid(tdbHistNotifications, CGrid.enuMultiSelect.Extended, True)
		moGridOpenConfirmations = New CGrid(tdbOpenConfirmations, CGrid.enuMultiSelect.Simple, True)
		moGridHistConfirmations = New CGrid(tdbHistConfirmations, CGrid.enuMultiSelect.Extended, True)
		tdbOpenNotifications.MarqueeStyle = MarqueeEnum.NoMarquee
		tdbHistNotifications.MarqueeStyle = MarqueeEnum.NoMarquee
		tdbOpenConfirmations.MarqueeStyle = MarqueeEnum.NoMarquee
		tdbHistConfirmations.MarqueeStyle = MarqueeEnum.NoMarquee
		tdbOpenNotifications.AllowUpdate = True
		tdbHistNotifications.AllowUpdate = False
		tdbOpenConfirmations.AllowUpdate = False
		tdbHistConfirmations.AllowUpdate = False
		' NumberFormat "FormatText Event" makes the grid raise FormatText for these columns. That
		' is how stop levels, order actions and order types get the text built in the handlers
		' above.
		tdbOpenNotifications.Splits(0).DisplayColumns("Closest Loss Stop Level").DataColumn.NumberFormat = "FormatText Event"
		tdbOpenNotifications.Splits(0).DisplayColumns("Closest Profit Stop Level").DataColumn.NumberFormat = "FormatText Event"
		tdbHistNotifications.Splits(0).DisplayColumns("Closest Loss Stop Level").DataColumn.NumberFormat = "FormatText Event"
		tdbHistNotifications.Splits(0).DisplayColumns("Closest Profit Stop Level").DataColumn.NumberFormat = "FormatText Event"
		tdbOpenConfirmations.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
		tdbHistConfirmations.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
		tdbOpenConfirmations.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
		tdbHistConfirmations.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
		tdbOpenConfirmations.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "Currency"
		tdbOpenConfirmations.Splits(0).DisplayColumns("Limit Price").DataColumn.NumberFormat = "Currency"
		tdbOpenConfirmations.Splits(0).DisplayColumns("Stop Price").DataColumn.NumberFormat = "Currency"
		tdbHistConfirmations.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "Currency"
		tdbHistConfirmations.Splits(0).DisplayColumns("Limit Price").DataColumn.NumberFormat = "Currency"
		tdbHistConfirmations.Splits(0).DisplayColumns("Stop Price").DataColumn.NumberFormat = "Currency"
		' These columns are locked and Acknowledged is unlocked, so an edit in the open
		' notifications grid is meant to be the Acknowledged check, which then triggers
		' tdbOpenNotifications_AfterColUpdate.
		tdbOpenNotifications.Splits(0).DisplayColumns("Account Name").Locked = True
		tdbOpenNotifications.Splits(0).DisplayColumns("Symbol").Locked = True
		tdbOpenNotifications.Splits(0).DisplayColumns("Date").Locked = True
		tdbOpenNotifications.Splits(0).DisplayColumns("Closest Profit Stop Level").Locked = True
		tdbOpenNotifications.Splits(0).DisplayColumns("Closest Loss Stop Level").Locked = True
		tdbOpenNotifications.Splits(0).DisplayColumns("Acknowledged").Locked = False
		' Binding comes after the column setup so the grids show the views with the layout already
		' applied. CGrid.SetSort then reflects each view's current Sort in its grid.
		tdbOpenNotifications.SetDataBinding(mdvOpenNotifications, "", True)
		tdbHistNotifications.SetDataBinding(mdvHistNotifications, "", True)
		tdbOpenConfirmations.SetDataBinding(mdvOpenConfirmations, "", True)
		tdbHistConfirmations.SetDataBinding(mdvHistConfirmations, "", True)
		CGrid.SetSort(mdvOpenNotifications, tdbOpenNotifications)
		CGrid.SetSort(mdvHistNotifications, tdbHistNotifications)
		CGrid.SetSort(mdvOpenConfirmations, tdbOpenConfirmations)
		CGrid.SetSort(mdvHistConfirmations, tdbHistConfirmations)
	End Sub
	
	''' <summary>
	''' Saves grid layouts and sort strings to the caller's ini, then disposes and clears
	''' everything. Since the views end up Nothing, the guard makes a second call, or a call before
	''' Initialize, return without doing anything.
	''' </summary>
	Friend Sub Terminate(ByVal oIni As CIni)
		If mdvOpenNotifications Is Nothing OrElse mdvOpenConfirmations Is Nothing Then
			Exit Sub
		End If
		CGrid.SaveGrid(oIni, tdbOpenNotifications)
		CGrid.SaveGrid(oIni, tdbHistNotifications)
		CGrid.SaveGrid(oIni, tdbOpenConfirmations)
		CGrid.SaveGrid(oIni, tdbHistConfirmations)
		oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_NOTIFICATIONS_SORT, mdvOpenNotifications.Sort)
		oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_NOTIFICATIONS_SORT, mdvHistNotifications.Sort)
		oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_CONFIRMATIONS_SORT, mdvOpenConfirmations.Sort)
		oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_CONFIRMATIONS_SORT, mdvHistConfirmations.Sort)
		moOpenNotificationsCustomSort.Dispose()
		moHistNotificationsCustomSort.Dispose()
		moOpenConfirmationsCustomSort.Dispose()
		moHistConfirmationsCustomSort.Dispose()
		mdtNotifications.Dispose()
		mdtConfirmations.Dispose()
		mdvOpenNotifications.Dispose()
		mdvHistNotifications.Dispose()
		mdvOpenConfirmations.Dispose()
		mdvHistConfirmations.Dispose()
		moOpenNotificationsCustomSort = Nothing
		moHistNotificationsCustomSort = Nothing
		moOpenConfirmationsCustomSort = Nothing
		moHistConfirmationsCustomSort = Nothing
		mdtNotifications = Nothing
		mdtConfirmations = Nothing
		mdvOpenNotifications = Nothing
		mdvHistNotifications = Nothing
		mdvOpenConfirmations = Nothing
		mdvHistConfirmations = Nothing
	End Sub
	
	''' <summary>
	''' Refilters all four views to the new account. It assumes Initialize has run and oAccount is
	''' not Nothing, unlike InitData, which skips filtering when no account is given.
	''' </summary>
	Friend Sub DefaultAccountChanged(ByVal oAccount As IAccount)
		mdvOpenNotifications.RowFilter = "[Open] = True And [AccountName] = '" & modDBUtils.SQLFixup(oAccount.AccountName) & "'"
		mdvHistNotifications.RowFilter = "[Open] = False And [AccountName] = '" & modDBUtils.SQLFixup(oAccount.AccountName) & "'"
		mdvOpenConfirmations.RowFilter = "[Open] = True And [Account Name] = '" & modDBUtils.SQLFixup(oAccount.AccountName) & "'"
		mdvHistConfirmations.RowFilter = "[Open] = False And [Account Name] = '" & modDBUtils.SQLFixup(oAccount.AccountName) & "'"
	End Sub
	
	''' <summary>
	''' Adds or replaces a notification. The matching row is removed first because inserting a
	''' second row with the same nine-column key would break the table's primary key. The view
	''' chosen only decides where AddNew creates the row; the Open column set below decides which
	''' grid shows it.
	''' </summary>
	Friend Sub AddNotification(ByVal oNotification As IOrderNotification, ByVal bOpen As Boolean)
		Dim drAdd As DataRowView
		
		RemoveNotification(oNotification, bOpen)
		If bOpen Then
			drAdd = mdvOpenNotifications.AddNew
		Else
			drAdd = mdvHistNotifications.AddNew
		End If
		drAdd("AccountName") = oNotification.AccountName
		drAdd("Symbol") = oNotification.Symbol
		drAdd("Country") = oNotification.Country
		drAdd("Exchange") = oNotification.Exchange
		drAdd("SymbolType") = oNotification.SymbolType
		drAdd("Periodicity") = oNotification.Periodicity
		drAdd("Compression") = oNotification.Compression
		drAdd("Date") = oNotification.Date
		drAdd("LossStopLevel") = oNotification.LossStopLevel
		drAdd("ProfitStopLevel") = oNotification.ProfitStopLevel
		drAdd("Acknowledged") = oNotification.Acknowledged
		drAdd("Open") = bOpen
		' EndEdit commits the pending AddNew row to the table, and AcceptChanges then marks every
		' row as unchanged.
		drAdd.EndEdit()
		mdtNotifications.AcceptChanges()
	End Sub
	
	''' <summary>
	''' Adds or replaces a confirmation. Its existing copy, matched on all twelve key columns with
	''' the same Open value, is removed first so the new row cannot clash with the primary key.
	''' </summary>
	Friend Sub AddConfirmation(ByVal oConfirmation As IOrder, ByVal bOpen As Boolean)
		Dim drAdd As DataRowView
		
		RemoveConfirmation(oConfirmation, bOpen)
		If bOpen Then
			drAdd = mdvOpenConfirmations.AddNew
		Else
			drAdd = mdvHistConfirmations.AddNew
		End If
		drAdd("Date") = oConfirmation.OrderDate
		drAdd("Account Name") = oConfirmation.AccountName
		drAdd("Order Number") = oConfirmation.OrderNumber
		drAdd("Symbol") = oConfirmation.Symbol
		drAdd("Country") = oConfirmation.Country
		drAdd("Exchange") = oConfirmation.Exchange
		drAdd("SymbolType") = oConfirmation.SymbolType
		drAdd("Periodicity") = oConfirmation.Periodicity
		drAdd("Compression") = oConfirmation.Compression
		drAdd("Quantity") = oConfirmation.Quantity
		drAdd("Order Action") = oConfirmation.OrderAction
		drAdd("Order Type") = oConfirmation.OrderType
		drAdd("Last Price") = oConfirmation.LastPrice
		drAdd("Limit Price") = oConfirmation.LimitPrice
		drAdd("Stop Price") = oConfirmation.StopPrice
		drAdd("Open") = bOpen
		drAdd.EndEdit()
		mdtConfirmations.AcceptChanges()
	End Sub
	
	''' <summary>
	''' Deletes the one row, if any, whose nine key columns all match. Dates are written in
	''' round-trip "o" form with the table's Locale so the comparison includes the full time. Enum
	''' values go in through CStr as numbers, and Open as True or False.
	''' </summary>
	Friend Sub RemoveNotification(ByVal oNotification As IOrderNotification, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtNotifications)
		dvRemove.RowFilter = "[AccountName] = '" & modDBUtils.SQLFixup(oNotification.AccountName) & "' AND " & "[Symbol] = '" & modDBUtils.SQLFixup(oNotification.Symbol) & "' AND " & "[Country] = '" & modDBUtils.SQLFixup(oNotification.Country) & "' AND " & "[Exchange] = '" & modDBUtils.SQLFixup(oNotification.Exchange) & "' AND " & "[SymbolType] = " & CStr(oNotification.SymbolType) & " AND " & "[Periodicity] = " & CStr(oNotification.Periodicity) & " AND " & "[Compression] = " & CStr(oNotification.Compression) & " AND " & "[Date] = '" & String.Format(mdtNotifications.Locale, "{0:o}", oNotification.Date) & "' AND " & "[Open] = " & CStr(bOpen)
		' Deleting through the view drops each row out of it, so Count shrinks until the loop
		' ends. AcceptChanges then removes the deleted rows from the table for good.
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtNotifications.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Removes the confirmation whose twelve key columns all match, using the same
	''' delete-until-empty loop. At most one row can match because every key column is in the
	''' filter.
	''' </summary>
	Friend Sub RemoveConfirmation(ByVal oConfirmation As IOrder, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtConfirmations)
		dvRemove.RowFilter = "[Date] = '" & String.Format(mdtConfirmations.Locale, "{0:o}", oConfirmation.OrderDate) & "' AND " & "[Account Name] = '" & modDBUtils.SQLFixup(oConfirmation.AccountName) & "' AND " & "[Order Number] = '" & modDBUtils.SQLFixup(oConfirmation.OrderNumber) & "' AND " & "[Symbol] = '" & modDBUtils.SQLFixup(oConfirmation.Symbol) & "' AND " & "[Country] = '" & modDBUtils.SQLFixup(oConfirmation.Country) & "' AND " & "[Exchange] = '" & modDBUtils.SQLFixup(oConfirmation.Exchange) & "' AND " & "[SymbolType] = " & CStr(oConfirmation.SymbolType) & " AND " & "[Periodicity] = " & CStr(oConfirmation.Periodicity) & " AND " & "[Compression] = " & CStr(oConfirmation.Compression) & " AND " & "[Order Action] = " & CStr(oConfirmation.OrderAction) & " AND " & "[Order Type] = " & CStr(oConfirmation.OrderType) & " AND " & "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtConfirmations.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Removes every notification for this account, symbol, country, exchange and symbol type with
	''' the given Open value, whatever its periodicity, compression or date. Several rows can go at
	''' once.
	''' </summary>
	Friend Sub RemoveNotifications(ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtNotifications)
		dvRemove.RowFilter = "[AccountName] = '" & modDBUtils.SQLFixup(sAccountName) & "' AND " & "[Symbol] = '" & modDBUtils.SQLFixup(sSymbol) & "' AND " & "[Country] = '" & modDBUtils.SQLFixup(sCountry) & "' AND " & "[Exchange] = '" & modDBUtils.SQLFixup(sExchange) & "' AND " & "[SymbolType] = " & CStr(nSymbolType) & " AND " & "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtNotifications.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Removes confirmations that match the account, order number, instrument, periodicity,
	''' compression and Open value, across every date, order action and order type.
	''' </summary>
	Friend Sub RemoveConfirmations(ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtConfirmations)
		dvRemove.RowFilter = "[Account Name] = '" & modDBUtils.SQLFixup(sAccountName) & "' AND " & "[Order Number] = '" & modDBUtils.SQLFixup(sOrderNumber) & "' AND " & "[Symbol] = '" & modDBUtils.SQLFixup(sSymbol) & "' AND " & "[Country] = '" & modDBUtils.SQLFixup(sCountry) & "' AND " & "[Exchange] = '" & modDBUtils.SQLFixup(sExchange) & "' AND " & "[SymbolType] = " & CStr(nSymbolType) & " AND " & "[Periodicity] = " & CStr(nPeriodicity) & " AND " & "[Compression] = " & CStr(nCompression) & " AND " & "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtConfirmations.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Clears every notification on one side: open rows when bOpen is True, historical rows when it
	''' is False. This is done for all accounts, not just the filtered one.
	''' </summary>
	Friend Sub RemoveAllNotifications(ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtNotifications)
		dvRemove.RowFilter = "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtNotifications.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Clears every open or every historical confirmation, regardless of account, leaving the other
	''' side of the table untouched.
	''' </summary>
	Friend Sub RemoveAllConfirmations(ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtConfirmations)
		dvRemove.RowFilter = "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtConfirmations.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Removes one account's open or historical notifications, for example when that account's
	''' records are reloaded, without touching the other accounts' rows.
	''' </summary>
	Friend Sub RemoveNotificationsByAccount(ByVal sAccountName As String, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtNotifications)
		dvRemove.RowFilter = "[AccountName] = '" & modDBUtils.SQLFixup(sAccountName) & "' AND " & "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtNotifications.AcceptChanges()
		dvRemove.Dispose()
	End Sub
	
	''' <summary>
	''' Removes one account's open or historical confirmations. The confirmations table spells the
	''' column "[Account Name]" with a space, unlike the notifications table.
	''' </summary>
	Friend Sub RemoveConfirmationsByAccount(ByVal sAccountName As String, ByVal bOpen As Boolean)
		Dim dvRemove As DataView
		
		dvRemove = New DataView(mdtConfirmations)
		dvRemove.RowFilter = "[Account Name] = '" & modDBUtils.SQLFixup(sAccountName) & "' AND " & "[Open] = " & CStr(bOpen)
		While dvRemove.Count > 0
			dvRemove.Delete(0)
		End While
		mdtConfirmations.AcceptChanges()
		dvRemove.Dispose()
	End Sub
End Class
