''' <summary>
''' Lets the user build or edit one position, with its symbol, memo and list of dated transactions,
''' as a modal dialog whose edits reach the caller only through GetValues. Callers set PaperClient,
''' then call Initialize, which works on the object returned by oPosition.Clone(), builds the
''' DataTable and its date-sorted DataView, and binds the grid. The Set Symbol, Add, Edit and Delete
''' handlers change that working position, and every change to the transaction list ends with
''' AddTransactions rebuilding the table from it. OK or Enter closes the form only after
''' ValidateInput passes. After that, GetValues copies symbol data, re-added transactions,
''' entry/exit values and totals into the caller's position.
''' </summary>
Public Class frmNewPosition
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Symbol lookup service used by cmdSetSymbol. It is only assigned in Initialize, so a symbol
    ''' cannot be validated before Initialize runs.
    ''' </summary>
    Private moOTUtility As CallaRo.IOTUtility

    ''' <summary>
    ''' Rows mirror the working position's transactions. AddTransactions rebuilds them from scratch,
    ''' and the column names here must match those used by the grid setup and event handlers.
    ''' </summary>
    Private mdtTransactions As DataTable
    ''' <summary>
    ''' Date-sorted view bound to the grid. Grid row indexes in the event handlers and SelectedRows
    ''' refer to this view, not to the table or the Transactions array.
    ''' </summary>
    Private mdvTransactions As DataView

    ''' <summary>
    ''' Declared WithEvents so that moGridTransactions_SelectionChanged can keep Edit and Delete
    ''' enabled only while a row is selected.
    ''' </summary>
    Private WithEvents moGridTransactions As PelviLix.CGrid

    ''' <summary>
    ''' True when an existing position is edited, which locks the symbol and preloads transactions
    ''' and memo.
    ''' </summary>
    Private mbEdit As Boolean
    ''' <summary>
    ''' Chooses the validation rules and the P/L handling in GetValues: a historical position must
    ''' net to zero quantity, while an open one must not.
    ''' </summary>
    Private mbHistorical As Boolean
    ''' <summary>
    ''' Working position from oPosition.Clone(). Set Symbol and the transaction buttons change only
    ''' this object until GetValues.
    ''' </summary>
    Private moPosition As CallaRo.IPosition
    Private moDataManager As CallaRo.IDataManager

    ''' <summary>
    ''' Connection to the ExchangeInfo database. It is opened in the constructor so that
    ''' InitializeCountry can query it.
    ''' </summary>
    Private mConnExchange As PelviLix.CADOConnection
    ''' <summary>
    ''' Set through PaperClient. When True, the country combo is shown and its text is used for
    ''' symbol lookup instead of the fixed "US".
    ''' </summary>
    Private mbPaper As Boolean

    ''' <summary>
    ''' Orders TypePositionTransaction items by dTransDate ascending, so that the first and last
    ''' transactions are the entry and exit in GetValues.
    ''' </summary>
    Private Class CTransactionSorter
        Implements IComparer

        'Compare: IComparer interface implementation to sort the transactions arrays.
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim oOne As CallaRo.IPosition.TypePositionTransaction
            Dim oTwo As CallaRo.IPosition.TypePositionTransaction

            ' Exit Function returns the default 0, so any item that is not a
            ' TypePositionTransaction compares as equal to the other item.
            If (TypeOf x Is CallaRo.IPosition.TypePositionTransaction) = False Then
                Exit Function
            End If
            If (TypeOf y Is CallaRo.IPosition.TypePositionTransaction) = False Then
                Exit Function
            End If

            oOne = CType(x, CallaRo.IPosition.TypePositionTransaction)
            oTwo = CType(y, CallaRo.IPosition.TypePositionTransaction)

            ' Date.CompareTo gives a negative, zero or positive result, so earlier transactions
            ' sort first.
            Return oOne.dTransDate.CompareTo(oTwo.dTransDate)
        End Function
    End Class

    ''' <summary>
    ''' Builds the designer controls first, then opens the exchange database, so the connection is
    ''' ready before Initialize may call InitializeCountry.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        '### Step: Open connection to Exchanger Info database ### '
        mConnExchange = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & PelviLix.modAppUtils.UserAppPath() & "\Database\ExchangeInfo.otd")
        mConnExchange.Open()

    End Sub

#Region "Private Code"

#Region "UI Handlers"

    ''' <summary>
    ''' Edit and Delete act on the first selected row, so they are enabled only while at least one
    ''' row is selected.
    ''' </summary>
    Private Sub moGridTransactions_SelectionChanged() Handles moGridTransactions.SelectionChanged
        Me.cmdEdit.Enabled = (Me.tdbHPTransactions.SelectedRows.Count <> 0)
        Me.cmdDelete.Enabled = (Me.tdbHPTransactions.SelectedRows.Count <> 0)
    End Sub

    ''' <summary>
    ''' Replaces the raw numbers in the Order Action and Order Type columns with text, and trims
    ''' times from dates. It fires for these columns because InitializeGrids sets their NumberFormat
    ''' to "FormatText Event".
    ''' </summary>
    Private Sub tdbHPTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHPTransactions.FormatText
        Dim sColumnMap As String
        Dim nAction As CallaRo.IOrder.enuOrderAction
        Dim nOrderType As CallaRo.IOrder.enuOrderType
        Dim dTransDate As Date

        sColumnMap = e.Column.DataField
        ' e.Row indexes the sorted view, so rows outside its range are ignored before it is
        ' indexed.
        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub
        If StrComp(sColumnMap, "Order Action", CompareMethod.Text) = 0 Then
            nAction = CType(mdvTransactions.Item(e.Row).Item(sColumnMap), CallaRo.IOrder.enuOrderAction)
            e.Value = PelviLix.COrderUtils.OrderActionToString(nAction)
        ElseIf StrComp(sColumnMap, "Order Type", CompareMethod.Text) = 0 Then
            nOrderType = CType(mdvTransactions.Item(e.Row).Item(sColumnMap), CallaRo.IOrder.enuOrderType)
            e.Value = PelviLix.COrderUtils.OrderTypeToString(nOrderType)
        ElseIf StrComp(sColumnMap, "Transaction Date", CompareMethod.Text) = 0 Then
            dTransDate = CType(mdvTransactions.Item(e.Row).Item(sColumnMap), Date)
            ' Only a value at exactly 00:00:00 is shortened to its date part. A value at 09:30:00
            ' keeps the grid's default date and time text.
            If DateAndTime.Hour(dTransDate).CompareTo(0) = 0 And DateAndTime.Minute(dTransDate).CompareTo(0) = 0 And DateAndTime.Second(dTransDate).CompareTo(0) = 0 Then
                e.Value = CStr(dTransDate.Date)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours the Transaction Amount cell by its sign. This works because InitializeGrids sets
    ''' FetchStyle on that column.
    ''' </summary>
    Private Sub tdbHPTransactions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbHPTransactions.FetchCellStyle
        Dim dAmount As Double
        Dim sDataField As String

        sDataField = e.Column.DataColumn.DataField
        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub
        ' The column name is compared without regard to case, so "TRANSACTION AMOUNT" matches as
        ' well.
        If sDataField.ToUpper.CompareTo("Transaction Amount".ToUpper) = 0 Then
            dAmount = mdvTransactions.Item(e.Row).Item(sDataField)
            ' Positive amounts show green, negative amounts red, and zero black.
            If dAmount > 0 Then
                e.CellStyle.ForeColor = Color.Green
            ElseIf dAmount < 0 Then
                e.CellStyle.ForeColor = Color.Red
            Else
                e.CellStyle.ForeColor = Color.Black
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog closes with OK only after validation passes. Otherwise ValidateInput has already
    ''' shown its message and the form stays open.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If ValidateInput() = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter works the same as the OK button, with the same validation gate.
    ''' </summary>
    Private Sub frmNewPosition_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            If ValidateInput() = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs frmNewTransaction in add mode with the position's symbol type. On OK, it appends the
    ''' result to the working position, sorts the transactions by date and rebuilds the grid.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim bOk As Boolean
        Dim oInitProperty As CallaRo.IPosition.TypePositionTransaction
        Dim oForm As New frmNewTransaction

        oForm.Initialize(New CallaRo.IPosition.TypePositionTransaction, True, moPosition.SymbolType)
        ' The dialog is owned by Me.Parent, and only an OK result changes the position.
        bOk = oForm.ShowDialog(Me.Parent) = Windows.Forms.DialogResult.OK
        If bOk Then
            ' GetValues fills oInitProperty from the dialog, passing the position, utility and
            ' data manager it may need to derive values.
            oForm.GetValues(moPosition, moOTUtility, moDataManager, oInitProperty)
            moPosition.AddTransaction("", oInitProperty.dTransDate, oInitProperty.nOrderAction, oInitProperty.nOrderType, oInitProperty.bMultiLeg, oInitProperty.fQuantity, oInitProperty.dPrice, oInitProperty.dCommission, oInitProperty.dFees, oInitProperty.dAmount)
            Array.Sort(moPosition.Transactions, New CTransactionSorter())
            AddTransactions(moPosition)
        End If
        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the selected grid row into frmNewTransaction in edit mode. On OK, it writes the values
    ''' back to the transaction found through its Transaction Number, then sorts and rebuilds.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim nRowSelected As Integer
        Dim bOk As Boolean
        Dim nTransNum As Integer
        Dim oInitProperty As CallaRo.IPosition.TypePositionTransaction
        Dim oForm As New frmNewTransaction

        If Me.tdbHPTransactions.SelectedRows.Count > 0 Then
            ' The first selected row is a view index, so the values are read from mdvTransactions
            ' rather than from the Transactions array.
            nRowSelected = Me.tdbHPTransactions.SelectedRows.Item(0)
            ' Only the fields that the grid shows are loaded into oInitProperty; its other members
            ' keep their default values.
            oInitProperty.dTransDate = Me.mdvTransactions.Item(nRowSelected).Item("Transaction Date")
            oInitProperty.nOrderAction = Me.mdvTransactions.Item(nRowSelected).Item("Order Action")
            oInitProperty.nOrderType = Me.mdvTransactions.Item(nRowSelected).Item("Order Type")
            oInitProperty.fQuantity = Me.mdvTransactions.Item(nRowSelected).Item("Quantity")
            oInitProperty.dPrice = Me.mdvTransactions.Item(nRowSelected).Item("Price")
            oInitProperty.dCommission = Me.mdvTransactions.Item(nRowSelected).Item("Commission")
            oInitProperty.dAmount = Me.mdvTransactions.Item(nRowSelected).Item("Transaction Amount")

            ' Transaction Number is the transaction's index in the array at the last rebuild. It
            ' maps a date-sorted grid row back to the index that EditTransaction expects. For
            ' example, if index 0 has a later date than index 1, the top grid row carries number
            ' 1.
            nTransNum = Me.mdvTransactions.Item(nRowSelected).Item("Transaction Number")

            oForm.Initialize(oInitProperty, False, moPosition.SymbolType)

            bOk = oForm.ShowDialog(Me.Parent) = Windows.Forms.DialogResult.OK
            If bOk Then
                oForm.GetValues(moPosition, moOTUtility, moDataManager, oInitProperty)
                moPosition.EditTransaction(nTransNum, "", oInitProperty.dTransDate, oInitProperty.nOrderAction, oInitProperty.nOrderType, oInitProperty.fQuantity, oInitProperty.dPrice, oInitProperty.dCommission, oInitProperty.dAmount)
                Array.Sort(moPosition.Transactions, New CTransactionSorter())
                AddTransactions(moPosition)
            End If
        Else
            MsgBox(CallaRo.modLocalize.TL("Select a transaction to edit."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Edit Transaction"))
        End If
        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes the selected transaction by its Transaction Number after a Yes/No confirmation, then
    ''' rebuilds the grid from the working position.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim nRowSelected As Integer
        Dim nTransNum As Integer

        If Me.tdbHPTransactions.SelectedRows.Count > 0 Then
            nRowSelected = Me.tdbHPTransactions.SelectedRows.Item(0)
            nTransNum = Me.mdvTransactions.Item(nRowSelected).Item("Transaction Number")
            If MsgBox(CallaRo.modLocalize.TL("Are you sure you want to delete the selected transaction?"), MsgBoxStyle.YesNo, CallaRo.modLocalize.TL("Confirm Transaction Removal")) = MsgBoxResult.Yes Then
                moPosition.DeleteTransaction(nTransNum)
                AddTransactions(moPosition)
            End If
        Else
            MsgBox(CallaRo.modLocalize.TL("Select a transaction to delete."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Delete Transaction"))
        End If
    End Sub

    ''' <summary>
    ''' Validates the typed symbol through moOTUtility and copies its details into the working
    ''' position. On success it locks the symbol input and enables the memo, Add and OK.
    ''' </summary>
    Private Sub cmdSetSymbol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetSymbol.Click
        Dim bFound As Boolean
        Dim oInfo As CallaRo.LandeBex
        Dim sCountry As String
        Dim sUnderlyerSymbol As String
        Dim bIsCall As Boolean
        Dim dtExpiration As Date
        Dim fStrikePrice As Single
        Dim oDP As CallaRo.CNSDPBase

        If Me.txtSymbol.Text.Length = 0 Then
            MsgBox(CallaRo.modLocalize.TL("Please give a symbol before creating a position."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("No Symbol Given"))
            Exit Sub
        End If

        bFound = False
        ' bFound stays False when there is no utility or the lookup fails, which produces the
        ' not-found message below.
        If moOTUtility IsNot Nothing Then
            'Obtain symbol information.
            sCountry = "US"
            ' Paper mode uses the chosen country; otherwise the lookup always uses "US".
            If mbPaper Then
                sCountry = Me.cmbCountry.Text
            End If
            If moOTUtility.GetSymbolInfo(Me.txtSymbol.Text, sCountry.ToUpper, oInfo) Then
                ' Composite, spread and basket symbols are refused with their own message, and the
                ' sub exits before the not-found message.
                If oInfo.SymbolType = CallaRo.enuSymbolType.Composite Or oInfo.SymbolType = CallaRo.enuSymbolType.Spread Or oInfo.SymbolType = CallaRo.enuSymbolType.Basket Then
                    'Cannot validate symbol.
                    MsgBox(CallaRo.modLocalize.TL("Could not obtain symbol information for the symbol. " & vbNewLine & "Ensure this is not a composite chart or custom symbol of some kind."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Symbol Validation"))
                    Exit Sub
                End If
                Me.moPosition.Symbol = oInfo.Symbol.ToUpper
                Me.moPosition.Country = oInfo.Country
                Me.moPosition.Exchange = oInfo.Exchange
                Me.moPosition.SymbolType = oInfo.SymbolType
                Me.moPosition.PriceFactor = oInfo.PriceFactor
                Me.moPosition.Margin = oInfo.Margin
                ' Currency prices get five decimals, the same format InitializeGrids applies when
                ' the type is already known.
                If Me.moPosition.SymbolType = CallaRo.enuSymbolType.Currency Then
                    Me.tdbHPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "0.00000"
                End If
                ' For options, the symbol is split into underlyer, call/put flag, expiration and
                ' strike. The underlyer is then looked up, the contract is taken from an existing
                ' data provider if there is one, and the symbol is rebuilt in OSI form.
                If oInfo.SymbolType = CallaRo.enuSymbolType.Option Then
                    'Obtain the option structure in order to populate the core option contract.
                    Me.moPosition.OptionContract = New CallaRo.COption()
                    'If so far so good, then try to grab the option definition to populate full option contract.
                    PelviLix.modOptionsUtils.ParseOptionSymbol(Me.moPosition.Symbol, bIsCall, sUnderlyerSymbol, dtExpiration, fStrikePrice)
                    Me.moPosition.UnderlyerSymbol = sUnderlyerSymbol
                    ' From here on, oInfo holds the underlyer's information, so the data provider
                    ' lookup and the Underlyer fields use the underlyer's country, exchange and
                    ' type.
                    Call moOTUtility.GetSymbolInfo(sUnderlyerSymbol, sCountry.ToUpper, oInfo)

                    oDP = moDataManager.GetDP(Me.moPosition.Symbol, oInfo.Country, oInfo.Exchange, oInfo.SymbolType, PelviLix.modUtilityMain.goGlobals.MainPeriodicity, PelviLix.modUtilityMain.goGlobals.MainCompression)
                    If oDP IsNot Nothing Then
                        'Use the info from the existing data provider.
                        Me.moPosition.OptionContract = oDP.OptionData.GetHistOptionContract(Me.moPosition.Symbol).Contract
                    End If

                    'Alter the symbol.
                    Me.moPosition.Symbol = PelviLix.modOptionsUtils.BuildOptionSymbolOSI(bIsCall, sUnderlyerSymbol, dtExpiration, fStrikePrice)
                    ' The contract's symbol is kept equal to the rebuilt position symbol.
                    Me.moPosition.OptionContract.Symbol = Me.moPosition.Symbol

                    Me.moPosition.UnderlyerExchange = oInfo.Exchange
                    Me.moPosition.UnderlyerCountry = oInfo.Country
                    Me.moPosition.UnderlyerSymbolType = oInfo.SymbolType
                End If
                ' Once a symbol is set it cannot be changed in this dialog, which stops
                ' transactions from being entered against another symbol.
                Me.txtSymbol.Enabled = False
                Me.cmbCountry.Enabled = False
                Me.cmdSetSymbol.Enabled = False
                Me.cmdSetSymbol.Visible = False
                Me.txtMemo.Enabled = True
                Me.cmdAdd.Enabled = True
                Me.cmdSave.Enabled = True
                bFound = True
            End If
        End If
        If bFound = False Then
            MsgBox(CallaRo.modLocalize.TL("The given symbol could not be found in the symbols database.") & vbNewLine & CallaRo.modLocalize.TL("Please add the symbol to the symbols database before trying to create a position for it."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Symbol Validation"))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sets localized captions through modLocalize.TL. The OK button's caption is "&amp;OK" even
    ''' though its handler is cmdSave_Click.
    ''' </summary>
    Protected Overloads Overrides Sub TranslateForm()

        Me.fraPositionDetails.Text = CallaRo.modLocalize.TL("Position Details")
        lblSymbol.Text = CallaRo.modLocalize.TL("Symbol:")
        lblMemo.Text = CallaRo.modLocalize.TL("Memo:")
        cmdAdd.Text = CallaRo.modLocalize.TL("&Add")
        cmdEdit.Text = CallaRo.modLocalize.TL("&Edit")
        cmdDelete.Text = CallaRo.modLocalize.TL("&Delete")
        cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")
        cmdSave.Text = CallaRo.modLocalize.TL("&OK")

        Me.ttMain.SetToolTip(Me.tdbHPTransactions, CallaRo.modLocalize.TL("Position Transactions"))
    End Sub

    ''' <summary>
    ''' Must run before the form is shown and after PaperClient has been set, because it reads
    ''' mbPaper. It sets up the working position, table, view and grid, then adjusts the controls
    ''' for edit or insert mode.
    ''' </summary>
    Public Sub Initialize(ByVal oPosition As CallaRo.IPosition, ByVal oOTUtility As CallaRo.IOTUtility, ByVal oDataManager As CallaRo.IDataManager, ByVal bHistorical As Boolean, ByVal bEdit As Boolean)

        'Set the values of the local form variables.
        mbEdit = bEdit
        mbHistorical = bHistorical

        ' The clone must be set before InitializeGrids, which reads moPosition.SymbolType to
        ' choose the price format.
        Me.moPosition = oPosition.Clone()

        '### Initialize data tables & grids ### '
        Call InitializeDataTable()
        ' The view is created after the table exists and before InitializeGrids binds the grid to
        ' it.
        Me.mdvTransactions = New DataView(mdtTransactions)
        Call InitializeGrids()

        If mbEdit = True Then
            Me.txtSymbol.Text = oPosition.Symbol
            Me.txtSymbol.Enabled = False
            Me.cmdSetSymbol.Enabled = False
            Me.cmdSetSymbol.Visible = False
            ' Rows are built from the oPosition argument here, while later rebuilds use the
            ' working moPosition.
            Call AddTransactions(oPosition)
            Me.txtMemo.Text = oPosition.Memo
            Me.Text = CallaRo.modLocalize.TL("Edit " & CStr(IIf(bHistorical = True, "Historical", "Open")) & " Position")
        Else 'new position
            ' A new position starts with memo, Add and OK disabled; cmdSetSymbol_Click enables
            ' them.
            Me.Text = CallaRo.modLocalize.TL("Insert " & CStr(IIf(bHistorical = True, "Historical", "Open")) & " Position")
            Me.txtMemo.Enabled = False
            Me.cmdAdd.Enabled = False
            Me.cmdSave.Enabled = False
            Me.txtSymbol.Focus()
        End If

        Me.moOTUtility = oOTUtility
        Me.moDataManager = oDataManager

        '++ These are added just to making the button reflect their state when initialized.
        Me.cmdEdit.Enabled = (Me.tdbHPTransactions.SelectedRows.Count <> 0)
        Me.cmdDelete.Enabled = (Me.tdbHPTransactions.SelectedRows.Count <> 0)

        '' To check necessity of EXCHANGER/COUNTRY option in the window.
        If Not mbPaper Then
            Me.lblCountry.Visible = False
            Me.cmbCountry.Visible = False
        Else
            If mbEdit = True Then
                Me.cmbCountry.Items.Add(moPosition.Country)
                Me.cmbCountry.Text = moPosition.Country
                Me.cmbCountry.Enabled = False
            Else
                Call InitializeCountry()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the country combo with the distinct countries in ExchangeInfo, in ascending order, and
    ''' defaults the text to "US".
    ''' </summary>
    Private Sub InitializeCountry()

        Dim nCounter As Integer
        Dim sSql As String
        Dim oDT As DataTable
        Dim oDR As DataRowCollection

        sSql = "SELECT DISTINCT COUNTRY FROM ExchangeInfo ORDER BY Country ASC"
        oDT = mConnExchange.GetDataTable(sSql, "ExchangeInfo")
        oDR = oDT.Rows

        Me.cmbCountry.Items.Clear()
        For nCounter = 0 To oDR.Count - 1
            Me.cmbCountry.Items.Add(CStr(oDR(nCounter).Item(0)))
        Next
        Me.cmbCountry.Text = "US"

    End Sub

    ''' <summary>
    ''' Defines the table's schema. Only the transaction columns are filled by AddTransactions;
    ''' Account Name, Symbol, Country, Exchange, SymbolType, Entry Date and Exit Date stay empty.
    ''' Enum values are stored as Int16.
    ''' </summary>
    Private Sub InitializeDataTable()

        Me.mdtTransactions = New DataTable("Transactions")
        Me.mdtTransactions.Columns.Add("Account Name", Type.GetType("System.String"))
        Me.mdtTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        Me.mdtTransactions.Columns.Add("Country", Type.GetType("System.String"))
        Me.mdtTransactions.Columns.Add("Exchange", Type.GetType("System.String"))
        Me.mdtTransactions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        Me.mdtTransactions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        Me.mdtTransactions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        Me.mdtTransactions.Columns.Add("Transaction Date", Type.GetType("System.DateTime"))
        Me.mdtTransactions.Columns.Add("Order Action", Type.GetType("System.Int16"))
        Me.mdtTransactions.Columns.Add("Order Type", Type.GetType("System.Int16"))
        Me.mdtTransactions.Columns.Add("Quantity", Type.GetType("System.Single"))
        Me.mdtTransactions.Columns.Add("Price", Type.GetType("System.Double"))
        Me.mdtTransactions.Columns.Add("Commission", Type.GetType("System.Double"))
        Me.mdtTransactions.Columns.Add("Transaction Amount", Type.GetType("System.Double"))
        Me.mdtTransactions.Columns.Add("Transaction Number", Type.GetType("System.Int16"))

    End Sub

    ''' <summary>
    ''' Configures the grid with extended multi-select, hides the Transaction Number column and sets
    ''' number formats. Binding happens before the view sort is applied.
    ''' </summary>
    Private Sub InitializeGrids()
        Call PelviLix.CGrid.InitGrid(Me.tdbHPTransactions)
        Me.moGridTransactions = New PelviLix.CGrid(Me.tdbHPTransactions, PelviLix.CGrid.enuMultiSelect.ExtendedSelect, False)
        Me.moGridTransactions.PageOneRow = True
        Me.tdbHPTransactions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbHPTransactions.AllowColSelect = False
        ' Transaction Number stays in the data for Edit and Delete but is not shown.
        Me.tdbHPTransactions.Splits(0).DisplayColumns("Transaction Number").Visible = False
        'Set up the formatting for all the numbers within the grid.
        Me.tdbHPTransactions.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbHPTransactions.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        If moPosition.SymbolType = CallaRo.enuSymbolType.Currency Then
            Me.tdbHPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "0.00000"
        Else
            Me.tdbHPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "Currency"
        End If

        Me.tdbHPTransactions.Splits(0).DisplayColumns("Commission").DataColumn.NumberFormat = "Currency"
        Me.tdbHPTransactions.Splits(0).DisplayColumns("Transaction Amount").DataColumn.NumberFormat = "Currency"
        Me.tdbHPTransactions.Splits(0).DisplayColumns("Transaction Amount").FetchStyle = True
        Me.tdbHPTransactions.FetchRowStyles = False
        Me.tdbHPTransactions.SetDataBinding(Me.mdvTransactions, "", True)
        ' Sorting the view by date means grid rows follow date order, whatever order the
        ' Transactions array is in.
        Me.mdvTransactions.Sort = "[Transaction Date] Asc"
    End Sub

    ''' <summary>
    ''' Empties mdtTransactions and refills it with one row per transaction of oPosition, numbering
    ''' them from 0 in array order. These numbers are what Edit and Delete pass back to the
    ''' position.
    ''' </summary>
    Private Sub AddTransactions(ByVal oPosition As CallaRo.IPosition)
        Dim oRow As DataRow
        Dim oTemp As DataView
        Dim oTransaction As CallaRo.IPosition.TypePositionTransaction
        Dim nCounter As Integer

        ' Rows are removed through a temporary view, always deleting index 0, until the view is
        ' empty.
        oTemp = New DataView(Me.mdtTransactions)
        While oTemp.Count > 0
            oTemp.Delete(0)
        End While

        With oPosition
            For Each oTransaction In .Transactions
                oRow = Me.mdtTransactions.NewRow()
                oRow.Item("Transaction Date") = oTransaction.dTransDate
                oRow.Item("Order Action") = oTransaction.nOrderAction
                oRow.Item("Order Type") = oTransaction.nOrderType
                ' Quantity is shown without its sign, while ValidateInput and GetValues use the
                ' signed values. For example, +100 and -100 both display as 100.
                oRow.Item("Quantity") = System.Math.Abs(oTransaction.fQuantity)
                oRow.Item("Price") = oTransaction.dPrice
                oRow.Item("Commission") = oTransaction.dCommission
                oRow.Item("Transaction Amount") = oTransaction.dAmount
                oRow.Item("Transaction Number") = nCounter
                nCounter += 1
                Me.mdtTransactions.Rows.Add(oRow)
            Next
        End With
        oTemp.Dispose()
    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Writes the dialog's result into the caller's position. It copies the symbol data, clears and
    ''' re-adds the transactions in date order, and sets entry/exit values and totals.
    ''' </summary>
    Public Sub GetValues(ByRef oPosition As CallaRo.IPosition)
        Dim oTransaction As CallaRo.IPosition.TypePositionTransaction
        Dim nCounter As Integer
        Dim dTotalComm As Double
        Dim dAggregatePL As Double
        Dim fAggregateQty As Single

        oPosition.Symbol = Me.moPosition.Symbol.ToUpper
        oPosition.Country = Me.moPosition.Country
        oPosition.Exchange = Me.moPosition.Exchange
        oPosition.SymbolType = Me.moPosition.SymbolType
        oPosition.PriceFactor = Me.moPosition.PriceFactor
        oPosition.Margin = Me.moPosition.Margin

        ' A non-option position uses its own symbol, country, exchange and type as its underlyer.
        If oPosition.SymbolType = CallaRo.enuSymbolType.Option Then
            oPosition.OptionContract = Me.moPosition.OptionContract
            oPosition.UnderlyerSymbol = Me.moPosition.UnderlyerSymbol
            oPosition.UnderlyerCountry = Me.moPosition.UnderlyerCountry
            oPosition.UnderlyerExchange = Me.moPosition.UnderlyerExchange
            oPosition.UnderlyerSymbolType = Me.moPosition.UnderlyerSymbolType
        Else
            oPosition.UnderlyerSymbol = oPosition.Symbol
            oPosition.UnderlyerCountry = oPosition.Country
            oPosition.UnderlyerExchange = oPosition.Exchange
            oPosition.UnderlyerSymbolType = oPosition.SymbolType
        End If

        'Reset the transactions.
        While oPosition.Transactions.Length > 0
            ' Deleting index 0 until Length is 0 clears every transaction, whatever their count.
            oPosition.DeleteTransaction(0)
        End While

        'Aggregate from the local Position the Transactions.
        Array.Sort(Me.moPosition.Transactions, New CTransactionSorter())
        With Me.moPosition
            For nCounter = 0 To .Transactions.Length - 1
                oTransaction = .Transactions(nCounter)

                If nCounter = 0 Then
                    oPosition.EntryDate = oTransaction.dTransDate
                    oPosition.EntryPrice = oTransaction.dPrice
                End If
                If nCounter = Me.moPosition.Transactions.Length - 1 Then
                    oPosition.ExitDate = oTransaction.dTransDate
                    oPosition.ExitPrice = oTransaction.dPrice
                End If

                'Save the transaction to the position.
                oPosition.AddTransaction("", oTransaction.dTransDate, oTransaction.nOrderAction, oTransaction.nOrderType, oTransaction.bMultiLeg, oTransaction.fQuantity, oTransaction.dPrice, oTransaction.dCommission, oTransaction.dFees, oTransaction.dAmount)

                ' The totals add up signed values. For example, commissions of 5 and 5 give 10,
                ' and amounts of -1000 and +1100 give 100.
                dTotalComm += CDbl(oTransaction.dCommission)
                dAggregatePL += CDbl(oTransaction.dAmount)
                fAggregateQty += oTransaction.fQuantity
            Next
        End With

        'Calculate the quantity and price information.
        oPosition.CurrentCommission = dTotalComm
        oPosition.AggregateQuantity = fAggregateQty
        ' CloseableQuantity is set to the aggregate quantity just stored.
        oPosition.CloseableQuantity = oPosition.AggregateQuantity()
        ' Historical positions record the summed amounts as realized P/L. Open positions have both
        ' realized and current P/L reset to 0.
        If mbHistorical = True Then
            'Store aggregate realized P/L.
            oPosition.RealizedPL = dAggregatePL
        Else
            oPosition.RealizedPL = 0
            oPosition.CurrentPL = 0
        End If
        oPosition.Memo = Me.txtMemo.Text
    End Sub

    ''' <summary>
    ''' Checks the working position's signed quantities. A historical position needs at least two
    ''' transactions netting to 0; an open one needs at least one with a nonzero net. For example,
    ''' +100 and -100 pass as historical but fail as open.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim nCounter As Integer
        Dim fTransactionAggregate As Single

        'Aggregate the quantities from all the transactions and check against aggregate quantity.
        With Me.moPosition
            For nCounter = 0 To .Transactions.Length - 1
                fTransactionAggregate += Me.moPosition.Transactions(nCounter).fQuantity
            Next
        End With

        If mbHistorical = True Then
            If Me.moPosition.Transactions.Length < 2 Then
                MsgBox(CallaRo.modLocalize.TL("You must enter at least two transactions."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Invalid Transactions"))
                Return False
            End If
            If fTransactionAggregate <> 0 Then
                MsgBox(CallaRo.modLocalize.TL("The sum of buy transactions must be equal to the sum of sell transactions."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Invalid Transactions"))
                Return False
            End If
        Else
            If Me.moPosition.Transactions.Length < 1 Then
                MsgBox(CallaRo.modLocalize.TL("You must enter at least one transaction."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Invalid Transactions"))
                Return False
            End If
            If fTransactionAggregate = 0 Then
                MsgBox(CallaRo.modLocalize.TL("The sum of buy transactions must be different from the sum of sell transactions."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Invalid Transactions"))
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Must be set before Initialize, which reads mbPaper to decide whether the country selector is
    ''' shown and filled.
    ''' </summary>
    Public WriteOnly Property PaperClient() As Boolean
        Set(ByVal value As Boolean)
            mbPaper = value
        End Set
    End Property

#End Region

End Class
