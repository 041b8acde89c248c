' Holds one trading account's identity, permissions, commission settings, balances, morning
' snapshot, backtest statistics and a growable ledger of dated transactions, and exposes them
' through IAccount. The ledger array is the only state that several methods reshape:
' AddTransaction, DeleteTransaction, ClearTransactions, FromBinary and CopyProperties each replace
' it, while EditTransaction and the Transaction and Transactions properties read or change it in
' place. ToBinary and FromBinary must write and read the same fields in the same order, or every
' value after the first mismatch is misread. Clone and CopyProperties copy a subset of fields and
' then rebuild the ledger entry by entry through AddTransaction. CompareTo chains field
' comparisons and returns at the first difference.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix


''' <summary>
''' Inheriting MarshalByRefObject means that callers in another application domain reach an instance
''' through a proxy instead of receiving a copy. The CompareTo clause names IComparable.CompareTo,
''' so IAccount must itself include IComparable for this class to compile.
''' </summary>
Public Class CAccount
    Inherits MarshalByRefObject
    Implements IAccount

    ''' <summary>
    ''' The string fields start as "" rather than Nothing, and their setters turn Nothing into "",
    ''' so CompareTo and ToBinary can call into them without a null check.
    ''' </summary>
    Dim msAccountName As String = ""
    Dim msAccountNumber As String = ""
    Dim msCustomerInfo As String = ""
    Dim mnAccountType As enuAccountType
    Dim mbDefaultAccount As Boolean
    Dim mbLoaded As Boolean
    Dim mbPermedForEquities As Boolean
    Dim mbPermedForFutures As Boolean
    Dim mbPermedForForex As Boolean
    Dim mbPermedForOptions As Boolean
    Dim msBank As String = ""
    Dim msBranch As String = ""
    ''' <summary>
    ''' Created with the account so that FromBinary, ToBinary, CompareTo, Clone and CopyProperties
    ''' can use it at once; those members call into it without checking for Nothing.
    ''' </summary>
    Dim moCommissions As ICommissions = New CCommissions

    Dim mdOpeningBalance As Double
    Dim mdCredit As Double
    Dim mdDayTradingBuyingPower As Double
    ''' <summary>
    ''' The SOD buying-power fields sit beside the live values and are set only through their
    ''' properties; no method here reads, copies, compares or serializes them.
    ''' </summary>
    Dim mdDayTradingBuyingPowerSOD As Double
    Dim mdStockBuyingPower As Double
    Dim mdStockBuyingPowerSOD As Double
    Dim mdOptionBuyingPower As Double
    Dim mdOptionBuyingPowerSOD As Double
    Dim mdCurrentBP As Double
    Dim mdCurrentCash As Double
    Dim mdCurrentEquity As Double
    Dim mdCurrentTotalValue As Double
    Dim mdLongPositionsValue As Double
    Dim mdUnsettledFunds As Double
    Dim mdFundsFOrWithDrawal As Double
    Dim mdShortPositionsValue As Double
    Dim mdLongStocksPositionsValue As Double
    Dim mdShortStocksPositionsValue As Double
    Dim mdLongOptionsPositionsValue As Double
    Dim mdShortOptionsPositionsValue As Double
    ''' <summary>
    ''' Derived field: FromBinary recomputes it from the long and short values, and the setter can
    ''' overwrite it; ToBinary does not write it.
    ''' </summary>
    Dim mdTotalPositionsValue As Double
    Dim mdCurrentExcess As Double
    Dim mdExchangeRate As Double
    Dim mdRealizedPL As Double
    Dim mdUnrealizedPL As Double
    Dim mdMargin As Double
    Dim mdMarginBalance As Double
    Dim mdMorningBP As Double
    Dim mdMorningCash As Double
    Dim mdMorningEquity As Double
    Dim mdMorningExcess As Double
    Dim mdMorningOvernightBP As Double
    Dim mfQuantityToday As Single
    Dim mbRequireNotificationConfirmation As Boolean
    Dim mnTradesToday As Integer
    Dim mnTaxType As enuTaxType

    ''' <summary>
    ''' Starts as an empty array, not Nothing, so Length, For Each and ReDim Preserve work on a new
    ''' account before any transaction is added.
    ''' </summary>
    Dim matTransactions() As TypeAccountTransaction = New TypeAccountTransaction() {}

    ' Equity and drawdown variables
    Dim madEquityDates() As Date
    ''' <summary>
    ''' EquityDates and EquityValues are stored independently with no length check between them;
    ''' both stay Nothing until a caller assigns them.
    ''' </summary>
    Dim madEquityValues() As Double
    Dim mdStartingBalance As Double
    Dim mdEndingBalance As Double
    Dim mdNetProfit As Double
    Dim mfAveragePercentInvested As Single
    Dim mfAnnualPercentReturn As Single
    Dim mfMaxDrawdown As Single
    Dim mfMaxDrawdownPercent As Single
    Dim mfPercentReturn As Single
    Dim mnNumberOfTrades As Integer
    Dim mfHitRate As Single
    Dim mfReturnvsDrawdown As Single
    Dim mfProfitPerTrade As Single

    ''' <summary>
    ''' Compares accounts field by field in a fixed order (names, numbers, type, bank, branch,
    ''' commission settings, balances, flags, morning values, counts) and returns the first nonzero
    ''' result. The transaction ledger, buying-power fields, position breakdowns and backtest
    ''' statistics are never examined, so two accounts with different ledgers can still compare as
    ''' 0.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim nBuffer As Integer
        ' Nothing always sorts as smaller than any account, following the usual IComparable
        ' convention.
        If (oObject Is Nothing) Then Return 1
        ' Any object that is not an IAccount raises ArgumentException instead of returning a
        ' value.
        If Not (TypeOf oObject Is IAccount) Then
            Throw (New ArgumentException("Object is not a valid account"))
        Else
            Dim oAccountIn As IAccount
            oAccountIn = CType(oObject, IAccount)
            ' Each step calls CompareTo on the argument's value and passes this instance's value.
            ' With the argument named "B" and this account named "A", the result is positive and
            ' the chain stops here. A Nothing AccountName on the argument would throw before any
            ' comparison; this class's own setters never store Nothing.
            nBuffer = oAccountIn.AccountName.CompareTo(Me.msAccountName)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.AccountNumber.CompareTo(Me.msAccountNumber)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.AccountType.CompareTo(Me.mnAccountType)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Bank.CompareTo(Me.msBank)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Branch.CompareTo(Me.msBranch)
            If nBuffer <> 0 Then Return nBuffer
            ' The commission block compares the enable flags first, then amounts, references and
            ' types. Both accounts must have a non-Nothing Commissions object, because each getter
            ' is called directly.
            nBuffer = oAccountIn.Commissions.IncrementalCommissionEnabled.CompareTo(Me.moCommissions.IncrementalCommissionEnabled)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.MaxCommissionEnabled.CompareTo(Me.moCommissions.MaxCommissionEnabled)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.MinCommissionEnabled.CompareTo(Me.moCommissions.MinCommissionEnabled)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionFunds.CompareTo(Me.moCommissions.CommissionFunds)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionFutures.CompareTo(Me.moCommissions.CommissionFutures)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionOptionsPerContract.CompareTo(Me.moCommissions.CommissionOptionsPerContract)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionOptionsPerTrade.CompareTo(Me.moCommissions.CommissionOptionsPerTrade)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionStocks.CompareTo(Me.moCommissions.CommissionStocks)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.IncrementalCommission.CompareTo(Me.moCommissions.IncrementalCommission)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.MaxCommission.CompareTo(Me.moCommissions.MaxCommission)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.MinCommission.CompareTo(Me.moCommissions.MinCommission)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionReferenceFutures.CompareTo(Me.moCommissions.CommissionReferenceFutures)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionReferenceStocks.CompareTo(Me.moCommissions.CommissionReferenceStocks)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionTypeFunds.CompareTo(Me.moCommissions.CommissionTypeFunds)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionTypeFutures.CompareTo(Me.moCommissions.CommissionTypeFutures)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.CommissionTypeStocks.CompareTo(Me.moCommissions.CommissionTypeStocks)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.IncrementalCommissionLimit.CompareTo(Me.moCommissions.IncrementalCommissionLimit)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.IncrementalCommissionType.CompareTo(Me.moCommissions.IncrementalCommissionType)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Commissions.MaxCommissionType.CompareTo(Me.moCommissions.MaxCommissionType)
            If nBuffer <> 0 Then Return nBuffer
            ' From here on, Double, Single, Boolean, enum and Integer CompareTo do the work. False
            ' sorts before True, and Double.CompareTo treats two NaN values as equal, so NaN
            ' balances do not end the chain early.
            nBuffer = oAccountIn.Credit.CompareTo(Me.mdCredit)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.CurrentBP.CompareTo(Me.mdCurrentBP)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.CurrentCash.CompareTo(Me.mdCurrentCash)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.CurrentEquity.CompareTo(Me.mdCurrentEquity)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.CurrentExcess.CompareTo(Me.mdCurrentExcess)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.ExchangeRate.CompareTo(Me.mdExchangeRate)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.CustomerInfo.CompareTo(Me.msCustomerInfo)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.DefaultAccount.CompareTo(Me.mbDefaultAccount)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.PermedForEquities.CompareTo(Me.mbPermedForEquities)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.PermedForFutures.CompareTo(Me.mbPermedForFutures)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.PermedForForex.CompareTo(Me.mbPermedForForex)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.PermedForOptions.CompareTo(Me.mbPermedForOptions)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.Margin.CompareTo(Me.mdMargin)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.MorningBP.CompareTo(Me.mdMorningBP)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.MorningCash.CompareTo(Me.mdMorningCash)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.MorningEquity.CompareTo(Me.mdMorningEquity)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.MorningExcess.CompareTo(Me.mdMorningExcess)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.MorningOvernightBP.CompareTo(Me.mdMorningOvernightBP)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.QuantityToday.CompareTo(Me.mfQuantityToday)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.RealizedPL.CompareTo(Me.mdRealizedPL)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.UnrealizedPL.CompareTo(Me.mdUnrealizedPL)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.OpeningBalance.CompareTo(Me.mdOpeningBalance)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.LongPositionsValue.CompareTo(Me.mdLongPositionsValue)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.ShortPositionsValue.CompareTo(Me.mdShortPositionsValue)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.TaxType.CompareTo(Me.mnTaxType)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.RequireNotificationConfirmation.CompareTo(Me.mbRequireNotificationConfirmation)
            If nBuffer <> 0 Then Return nBuffer
            nBuffer = oAccountIn.TradesToday.CompareTo(Me.mnTradesToday)
            If nBuffer <> 0 Then Return nBuffer
            ' Loaded is the last key, so its result is returned directly, whether it is zero or
            ' not.
            nBuffer = oAccountIn.Loaded.CompareTo(Me.mbLoaded)
            Return nBuffer
        End If

    End Function

    ''' <summary>
    ''' Builds a new CAccount through the public setters and returns it as IAccount. Only the fields
    ''' listed below are carried over. Buying-power values, unsettled and withdrawable funds, the
    ''' stock and option position breakdowns, TotalPositionsValue, MarginBalance, and the equity and
    ''' backtest statistics keep their defaults in the copy.
    ''' </summary>
    Public Function Clone() As IAccount Implements IAccount.Clone
        Dim oAccount As CAccount
        Dim oTransaction As TypeAccountTransaction

        ' The new account creates its own Commissions object and empty ledger through its field
        ' initializers, so the steps below fill those in rather than sharing this instance's.
        oAccount = New CAccount
        oAccount.AccountName = msAccountName
        oAccount.AccountNumber = msAccountNumber
        oAccount.AccountType = mnAccountType
        oAccount.Bank = msBank
        oAccount.Branch = msBranch
        oAccount.Credit = mdCredit
        oAccount.OpeningBalance = mdOpeningBalance
        oAccount.CurrentBP = mdCurrentBP
        oAccount.CurrentCash = mdCurrentCash
        oAccount.CurrentEquity = mdCurrentEquity
        oAccount.CurrentExcess = mdCurrentExcess
        oAccount.ExchangeRate = mdExchangeRate
        oAccount.CustomerInfo = msCustomerInfo
        oAccount.DefaultAccount = mbDefaultAccount
        oAccount.Loaded = mbLoaded
        oAccount.PermedForEquities = mbPermedForEquities
        oAccount.PermedForFutures = mbPermedForFutures
        oAccount.PermedForForex = mbPermedForForex
        oAccount.PermedForOptions = mbPermedForOptions
        oAccount.Margin = mdMargin
        oAccount.MorningBP = mdMorningBP
        oAccount.MorningCash = mdMorningCash
        oAccount.MorningEquity = mdMorningEquity
        oAccount.LongPositionsValue = mdLongPositionsValue
        oAccount.ShortPositionsValue = mdShortPositionsValue
        oAccount.MorningExcess = mdMorningExcess
        oAccount.MorningOvernightBP = mdMorningOvernightBP
        oAccount.OpeningBalance = mdOpeningBalance
        oAccount.QuantityToday = mfQuantityToday
        oAccount.RealizedPL = mdRealizedPL
        oAccount.UnrealizedPL = mdUnrealizedPL
        oAccount.RequireNotificationConfirmation = mbRequireNotificationConfirmation
        oAccount.TaxType = mnTaxType
        oAccount.TradesToday = mnTradesToday
        ' Passes this account's commissions object to the copy's SetCommissions, so the copy keeps
        ' its own Commissions instance rather than holding a reference to this one.
        oAccount.Commissions.SetCommissions(moCommissions)
        ' Each entry is rebuilt from its four fields through AddTransaction, so the copy gets a
        ' new array with the same order. A later AddTransaction or DeleteTransaction on one
        ' account does not change the other's ledger.
        If Not (matTransactions Is Nothing) Then
            If (matTransactions.Length > 0) Then
                For Each oTransaction In matTransactions
                    oAccount.AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
                Next

            End If

        End If
        Return oAccount
    End Function

    ''' <summary>
    ''' Overwrites this account with the same subset of fields that Clone copies, reading them from
    ''' any IAccount implementation. Fields that Clone leaves out keep their current values here, so
    ''' they are not reset. The ledger is replaced in full rather than merged.
    ''' </summary>
    Public Sub CopyProperties(ByVal oAccountSource As IAccount) Implements IAccount.CopyProperties
        Dim oTransaction As TypeAccountTransaction

        Me.msAccountName = oAccountSource.AccountName
        Me.msAccountNumber = oAccountSource.AccountNumber
        Me.mnAccountType = oAccountSource.AccountType
        Me.msBank = oAccountSource.Bank
        Me.msBranch = oAccountSource.Branch
        Me.mdCredit = oAccountSource.Credit
        Me.mdOpeningBalance = oAccountSource.OpeningBalance
        Me.mdCurrentBP = oAccountSource.CurrentBP
        Me.mdCurrentCash = oAccountSource.CurrentCash
        Me.mdCurrentEquity = oAccountSource.CurrentEquity
        Me.mdLongPositionsValue = oAccountSource.LongPositionsValue
        Me.mdShortPositionsValue = oAccountSource.ShortPositionsValue
        Me.mdCurrentExcess = oAccountSource.CurrentExcess
        Me.mdExchangeRate = oAccountSource.ExchangeRate
        Me.msCustomerInfo = oAccountSource.CustomerInfo
        Me.mbDefaultAccount = oAccountSource.DefaultAccount
        Me.mbLoaded = oAccountSource.Loaded
        Me.mbPermedForEquities = oAccountSource.PermedForEquities
        Me.mbPermedForFutures = oAccountSource.PermedForFutures
        Me.mbPermedForForex = oAccountSource.PermedForForex
        Me.mbPermedForOptions = oAccountSource.PermedForOptions
        Me.mdMargin = oAccountSource.Margin
        Me.mdMorningBP = oAccountSource.MorningBP
        Me.mdMorningCash = oAccountSource.MorningCash
        Me.mdMorningEquity = oAccountSource.MorningEquity
        Me.mdMorningExcess = oAccountSource.MorningExcess
        Me.mdMorningOvernightBP = oAccountSource.MorningOvernightBP
        Me.mdOpeningBalance = oAccountSource.OpeningBalance
        Me.mfQuantityToday = oAccountSource.QuantityToday
        Me.mdRealizedPL = oAccountSource.RealizedPL
        Me.mdUnrealizedPL = oAccountSource.UnrealizedPL
        Me.mbRequireNotificationConfirmation = oAccountSource.RequireNotificationConfirmation
        Me.mnTaxType = oAccountSource.TaxType
        Me.mnTradesToday = oAccountSource.TradesToday
        ' Commission settings go through SetCommissions on the existing object, so this account
        ' keeps its own Commissions instance.
        Me.moCommissions.SetCommissions(oAccountSource.Commissions)
        ' The old ledger is dropped before copying so the source's entries are not appended to
        ' stale ones. With zero source transactions, the result is an empty ledger.
        Me.matTransactions = New TypeAccountTransaction() {}
        ' Source entries are appended in enumeration order, one ReDim Preserve per entry, so the
        ' index order matches the source.
        If oAccountSource.NumTransactions > 0 Then
            For Each oTransaction In oAccountSource.Transactions
                Me.AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Reads one account in exactly the order ToBinary writes it: five strings, the account type,
    ''' the default flag, the commission block, the balances, the morning values, the opening
    ''' balance, quantity, tax type, trade count, the notification flag, and then the ledger. Fields
    ''' that the stream does not carry, such as UnrealizedPL, ExchangeRate, Loaded, the Permed flags
    ''' and the buying powers, keep whatever values this instance already had.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IAccount.FromBinary
        Dim nPosition As Integer
        Dim nNumTransactions As Integer
        Dim oTransaction As TypeAccountTransaction

        ' The string format belongs to CBinaryUtils; StringFromBinary and StringToBinary must stay
        ' paired, or the following fields read from the wrong offsets.
        Me.msAccountName = CBinaryUtils.StringFromBinary(oReader)
        Me.msAccountNumber = CBinaryUtils.StringFromBinary(oReader)
        Me.msBank = CBinaryUtils.StringFromBinary(oReader)
        Me.msBranch = CBinaryUtils.StringFromBinary(oReader)
        Me.msCustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        ' Enums are stored as Int16, so an enum value outside the Int16 range would not survive a
        ' write and read cycle.
        Me.mnAccountType = CType(oReader.ReadInt16(), IAccount.enuAccountType)
        Me.mbDefaultAccount = oReader.ReadBoolean
        ' The commission block is read in place between the default flag and Credit, and its
        ' length is decided entirely by ICommissions.FromBinary.
        moCommissions.FromBinary(oReader)
        Me.mdCredit = oReader.ReadDouble
        Me.mdCurrentCash = oReader.ReadDouble
        Me.mdCurrentBP = oReader.ReadDouble
        Me.mdCurrentEquity = oReader.ReadDouble
        Me.mdLongPositionsValue = oReader.ReadDouble
        Me.mdShortPositionsValue = oReader.ReadDouble
        ' Recomputed rather than read: the sum of the absolute long and short values. For example,
        ' long 5000 and short -3000 give 8000. The reason is that ToBinary never writes this
        ' field.
        Me.mdTotalPositionsValue = System.Math.Abs(Me.mdLongPositionsValue) + System.Math.Abs(Me.mdShortPositionsValue)
        Me.mdCurrentExcess = oReader.ReadDouble
        Me.mdRealizedPL = oReader.ReadDouble
        Me.mdMargin = oReader.ReadDouble
        Me.mdMorningBP = oReader.ReadDouble
        Me.mdMorningCash = oReader.ReadDouble
        Me.mdMorningEquity = oReader.ReadDouble
        Me.mdMorningExcess = oReader.ReadDouble
        Me.mdMorningOvernightBP = oReader.ReadDouble
        Me.mdOpeningBalance = oReader.ReadDouble
        Me.mfQuantityToday = oReader.ReadSingle
        Me.mnTaxType = CType(oReader.ReadInt16, enuTaxType)
        Me.mnTradesToday = oReader.ReadInt32
        Me.mbRequireNotificationConfirmation = oReader.ReadBoolean()
        ' A four-byte count precedes the entries, matching the Integer Length that ToBinary
        ' writes.
        nNumTransactions = oReader.ReadInt32()
        ' When the count is zero or negative, the existing transactions are cleared and the ledger
        ' stays empty. A positive count replaces them, because ReDim without Preserve discards the
        ' old entries.
        Me.matTransactions = New TypeAccountTransaction() {}
        If nNumTransactions > 0 Then
            ' Sizes the array once to the exact count. For a count of 3, this gives upper bound 2
            ' and indices 0 to 2, which the loop then fills.
            ReDim Me.matTransactions(nNumTransactions - 1)
            For nPosition = 0 To nNumTransactions - 1
                oTransaction = CType(New TypeAccountTransaction(), TypeAccountTransaction)
                ' Dates travel as OLE Automation doubles, the inverse of ToOADate in ToBinary, so
                ' a whole number of days with a fractional time of day round-trips through one
                ' Double.
                oTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble())
                oTransaction.nTransType = CType(oReader.ReadInt16(), enuTransactionType)
                oTransaction.dAmount = oReader.ReadDouble()
                oTransaction.sMemo = CBinaryUtils.StringFromBinary(oReader)
                matTransactions(nPosition) = oTransaction
            Next

        End If

    End Sub

    ''' <summary>
    ''' Serializes the account in the order FromBinary expects; any field added here must be added
    ''' at the same position there. Backtest statistics, equity arrays, buying powers, UnrealizedPL,
    ''' ExchangeRate, Loaded and the Permed flags are not written.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IAccount.ToBinary
        Dim oTransaction As TypeAccountTransaction

        ' Each string goes through the shared helper so that FromBinary can read it back with
        ' StringFromBinary.
        CBinaryUtils.StringToBinary(Me.msAccountName, oWriter)
        CBinaryUtils.StringToBinary(Me.msAccountNumber, oWriter)
        CBinaryUtils.StringToBinary(Me.msBank, oWriter)
        CBinaryUtils.StringToBinary(Me.msBranch, oWriter)
        CBinaryUtils.StringToBinary(Me.msCustomerInfo, oWriter)
        ' Enums are narrowed to Short to match ReadInt16 on the read side; CShort throws
        ' OverflowException if a value exceeds the Int16 range.
        oWriter.Write(CShort(Me.mnAccountType))
        oWriter.Write(Me.mbDefaultAccount)
        ' The commission block is written between the default flag and Credit, and this position
        ' must match the FromBinary call.
        moCommissions.ToBinary(oWriter)
        oWriter.Write(Me.mdCredit)
        oWriter.Write(Me.mdCurrentCash)
        oWriter.Write(Me.mdCurrentBP)
        oWriter.Write(Me.mdCurrentEquity)
        oWriter.Write(Me.mdLongPositionsValue)
        oWriter.Write(Me.mdShortPositionsValue)
        oWriter.Write(Me.mdCurrentExcess)
        oWriter.Write(Me.mdRealizedPL)
        oWriter.Write(Me.mdMargin)
        oWriter.Write(Me.mdMorningBP)
        oWriter.Write(Me.mdMorningCash)
        oWriter.Write(Me.mdMorningEquity)
        oWriter.Write(Me.mdMorningExcess)
        oWriter.Write(Me.mdMorningOvernightBP)
        oWriter.Write(Me.mdOpeningBalance)
        ' Single writes four bytes, matching ReadSingle; widening this field to Double would need
        ' the same change on the read side.
        oWriter.Write(Me.mfQuantityToday)
        oWriter.Write(CShort(Me.mnTaxType))
        oWriter.Write(Me.mnTradesToday)
        oWriter.Write(Me.mbRequireNotificationConfirmation)
        ' Length is an Integer, so the count is four bytes, which ReadInt32 expects. An empty
        ' ledger writes 0 and no entries.
        oWriter.Write(Me.matTransactions.Length)
        For Each oTransaction In Me.matTransactions
            ' Each entry is date, type, amount, memo, in that order, mirroring the loop in
            ' FromBinary.
            oWriter.Write(oTransaction.dTransDate.ToOADate())
            oWriter.Write(CShort(oTransaction.nTransType))
            oWriter.Write(oTransaction.dAmount)
            CBinaryUtils.StringToBinary(oTransaction.sMemo, oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Appends one entry to the end of the ledger, so existing indices used by EditTransaction and
    ''' Transaction stay valid.
    ''' </summary>
    Public Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.AddTransaction
        Dim oTransaction As TypeAccountTransaction

        oTransaction = New TypeAccountTransaction()
        oTransaction.dTransDate = dTransDate
        oTransaction.nTransType = nTransType
        oTransaction.dAmount = dAmount
        oTransaction.sMemo = sMemo
        ' Growing to upper bound Length adds exactly one slot. With 3 entries (indices 0 to 2),
        ' the array gets upper bound 3, and the new entry lands at index 3. On an empty ledger,
        ' the upper bound becomes 0, giving one slot. Each call allocates a new array and copies
        ' the old entries.
        ReDim Preserve Me.matTransactions(Me.matTransactions.Length)
        ' Length has already grown by one here, so Length - 1 is the new slot.
        Me.matTransactions(Me.matTransactions.Length - 1) = oTransaction


    End Sub

    ''' <summary>
    ''' Replaces all four fields of an existing entry in place, keeping its position.
    ''' nTransactionNumber must lie between 0 and NumTransactions - 1, or the array access throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.EditTransaction
        Me.matTransactions(nTransactionNumber).dTransDate = dTransDate
        Me.matTransactions(nTransactionNumber).nTransType = nTransType
        Me.matTransactions(nTransactionNumber).dAmount = dAmount
        Me.matTransactions(nTransactionNumber).sMemo = sMemo
    End Sub

    ''' <summary>
    ''' Removes one entry and closes the gap while keeping the order of the rest. The index must
    ''' refer to an existing entry.
    ''' </summary>
    Public Sub DeleteTransaction(ByVal nTransactionNumber As Integer) Implements IAccount.DeleteTransaction
        Dim nCounter As Integer

        ' Shifts each later entry down one slot. With 4 entries and index 1, entry 2 moves to 1
        ' and entry 3 moves to 2. Deleting the last entry skips the loop.
        For nCounter = nTransactionNumber + 1 To Me.matTransactions.Length - 1
            Me.matTransactions(nCounter - 1) = Me.matTransactions(nCounter)
        Next
        ' Truncation drops the now-duplicated last slot. From 4 entries, the upper bound becomes
        ' 2, leaving 3 entries.
        ReDim Preserve Me.matTransactions(Me.matTransactions.Length - 2)


    End Sub

    ''' <summary>
    ''' Empties the ledger while keeping a usable array.
    ''' </summary>
    Public Sub ClearTransactions() Implements IAccount.ClearTransactions
        ' An upper bound of -1 creates a zero-length array, not Nothing, so NumTransactions
        ' returns 0 and AddTransaction can grow it again.
        ReDim Me.matTransactions(-1)
    End Sub

    Public Property AccountType() As enuAccountType Implements IAccount.AccountType
        Get
            Return Me.mnAccountType

        End Get
        Set(ByVal nAccountType As enuAccountType)
            Me.mnAccountType = nAccountType

        End Set

    End Property

    Public Property DefaultAccount() As Boolean Implements IAccount.DefaultAccount
        Get
            Return Me.mbDefaultAccount

        End Get
        Set(ByVal bDefault As Boolean)
            Me.mbDefaultAccount = bDefault

        End Set

    End Property

    ''' <summary>
    ''' Bank, Branch, CustomerInfo, AccountName and AccountNumber all store "" in place of Nothing.
    ''' This keeps CompareTo and ToBinary free of null checks for these fields.
    ''' </summary>
    Public Property Bank() As String Implements IAccount.Bank
        Get
            Return Me.msBank

        End Get
        Set(ByVal sBank As String)
            If (sBank Is Nothing) Then
                Me.msBank = ""
            Else
                Me.msBank = sBank
            End If


        End Set

    End Property

    Public Property Branch() As String Implements IAccount.Branch
        Get
            Return Me.msBranch

        End Get
        Set(ByVal sBranch As String)
            If (sBranch Is Nothing) Then
                Me.msBranch = ""
            Else
                Me.msBranch = sBranch
            End If


        End Set

    End Property

    Public Property Credit() As Double Implements IAccount.Credit
        Get
            Return Me.mdCredit

        End Get
        Set(ByVal dCredit As Double)
            Me.mdCredit = dCredit

        End Set

    End Property
    Public Property OpeningBalance() As Double Implements IAccount.OpeningBalance
        Get
            Return Me.mdOpeningBalance

        End Get
        Set(ByVal dOpeningBalance As Double)
            Me.mdOpeningBalance = dOpeningBalance

        End Set

    End Property

    ''' <summary>
    ''' The buying-power, unsettled-funds, withdrawal and stock or option position properties are
    ''' plain storage. Nothing in this class derives, serializes, compares or clones them.
    ''' </summary>
    Public Property StockBuyingPower() As Double Implements IAccount.StockBuyingPower
        Get
            Return Me.mdStockBuyingPower

        End Get
        Set(ByVal dStockBuyingPower As Double)
            Me.mdStockBuyingPower = dStockBuyingPower

        End Set

    End Property

    Public Property StockBuyingPowerSOD() As Double Implements IAccount.StockBuyingPowerSOD
        Get
            Return Me.mdStockBuyingPowerSOD

        End Get
        Set(ByVal dStockBuyingPowerSOD As Double)
            Me.mdStockBuyingPowerSOD = dStockBuyingPowerSOD

        End Set

    End Property


    Public Property OptionBuyingPower() As Double Implements IAccount.OptionBuyingPower
        Get
            Return Me.mdOptionBuyingPower

        End Get
        Set(ByVal dOptionBuyingPower As Double)
            Me.mdOptionBuyingPower = dOptionBuyingPower

        End Set

    End Property

    Public Property OptionBuyingPowerSOD() As Double Implements IAccount.OptionBuyingPowerSOD
        Get
            Return Me.mdOptionBuyingPowerSOD

        End Get
        Set(ByVal dOptionBuyingPowerSOD As Double)
            Me.mdOptionBuyingPowerSOD = dOptionBuyingPowerSOD

        End Set

    End Property

    Public Property DayTradingBuyingPower() As Double Implements IAccount.DayTradingBuyingPower
        Get
            Return Me.mdDayTradingBuyingPower

        End Get
        Set(ByVal dTradingBuyingPower As Double)
            Me.mdDayTradingBuyingPower = dTradingBuyingPower

        End Set

    End Property

    Public Property DayTradingBuyingPowerSOD() As Double Implements IAccount.DayTradingBuyingPowerSOD
        Get
            Return Me.mdDayTradingBuyingPowerSOD

        End Get
        Set(ByVal dTradingBuyingPowerSOD As Double)
            Me.mdDayTradingBuyingPowerSOD = dTradingBuyingPowerSOD

        End Set

    End Property

    Public Property CurrentBP() As Double Implements IAccount.CurrentBP
        Get
            Return Me.mdCurrentBP

        End Get
        Set(ByVal dCurrentBP As Double)
            Me.mdCurrentBP = dCurrentBP

        End Set

    End Property

    Public Property CurrentCash() As Double Implements IAccount.CurrentCash
        Get
            Return Me.mdCurrentCash

        End Get
        Set(ByVal dCurrentCash As Double)
            Me.mdCurrentCash = dCurrentCash

        End Set

    End Property

    Public Property CurrentEquity() As Double Implements IAccount.CurrentEquity
        Get
            Return Me.mdCurrentEquity

        End Get
        Set(ByVal dCurrentEquity As Double)
            Me.mdCurrentEquity = dCurrentEquity

        End Set

    End Property

    Public Property UnsettledFunds() As Double Implements IAccount.UnsettledFunds
        Get
            Return Me.mdUnsettledFunds

        End Get
        Set(ByVal dUnsettledFunds As Double)
            Me.mdUnsettledFunds = dUnsettledFunds

        End Set

    End Property
    Public Property FundsForWithdrawal() As Double Implements IAccount.FundsForWithdrawal
        Get
            Return Me.mdFundsFOrWithDrawal

        End Get
        Set(ByVal dFundsForWithdrawal As Double)
            Me.mdFundsFOrWithDrawal = dFundsForWithdrawal

        End Set

    End Property
    Public Property LongStocksPositionsValue() As Double Implements IAccount.LongStocksPositionsValue
        Get
            Return Me.mdLongStocksPositionsValue

        End Get
        Set(ByVal dLongStocksPositionsValue As Double)
            Me.mdLongStocksPositionsValue = dLongStocksPositionsValue

        End Set

    End Property

    Public Property ShortStocksPositionsValue() As Double Implements IAccount.ShortStocksPositionsValue
        Get
            Return Me.mdShortStocksPositionsValue

        End Get
        Set(ByVal dShortStocksPositionsValue As Double)
            Me.mdShortStocksPositionsValue = dShortStocksPositionsValue

        End Set

    End Property

    Public Property LongOptionsPositionsValue() As Double Implements IAccount.LongOptionsPositionsValue
        Get
            Return Me.mdLongOptionsPositionsValue

        End Get
        Set(ByVal dLongOptionsPositionsValue As Double)
            Me.mdLongOptionsPositionsValue = dLongOptionsPositionsValue

        End Set

    End Property

    Public Property ShortOptionsPositionsValue() As Double Implements IAccount.ShortOptionsPositionsValue
        Get
            Return Me.mdShortOptionsPositionsValue

        End Get
        Set(ByVal dShortOptionsPositionsValue As Double)
            Me.mdShortOptionsPositionsValue = dShortOptionsPositionsValue

        End Set

    End Property

    Public Property LongPositionsValue() As Double Implements IAccount.LongPositionsValue
        Get
            Return Me.mdLongPositionsValue

        End Get
        Set(ByVal dLongPositionsValue As Double)
            Me.mdLongPositionsValue = dLongPositionsValue

        End Set

    End Property

    Public Property ShortPositionsValue() As Double Implements IAccount.ShortPositionsValue
        Get
            Return Me.mdShortPositionsValue

        End Get
        Set(ByVal dShortPositionsValue As Double)
            Me.mdShortPositionsValue = dShortPositionsValue

        End Set

    End Property

    ''' <summary>
    ''' Unlike most fields, this one is also written by FromBinary from the long and short values,
    ''' so a value set here is replaced on the next read.
    ''' </summary>
    Public Property TotalPositionsValue() As Double Implements IAccount.TotalPositionsValue
        Get
            Return Me.mdTotalPositionsValue

        End Get
        Set(ByVal dTotalPositionsValue As Double)
            Me.mdTotalPositionsValue = dTotalPositionsValue

        End Set

    End Property
    Public Property CurrentExcess() As Double Implements IAccount.CurrentExcess
        Get
            Return Me.mdCurrentExcess

        End Get
        Set(ByVal dCurrentExcess As Double)
            Me.mdCurrentExcess = dCurrentExcess

        End Set

    End Property

    ''' <summary>
    ''' The getter may return "" but never Nothing, since the field starts as "" and the setter
    ''' converts Nothing.
    ''' </summary>
    Public Property CustomerInfo() As String Implements IAccount.CustomerInfo
        Get
            Return msCustomerInfo

        End Get
        Set(ByVal sCustomerInfo As String)
            If (sCustomerInfo Is Nothing) Then
                Me.msCustomerInfo = ""
            Else
                Me.msCustomerInfo = sCustomerInfo
            End If

        End Set

    End Property

    Public Property ExchangeRate() As Double Implements IAccount.ExchangeRate
        Get
            Return mdExchangeRate

        End Get
        Set(ByVal dExchangeRate As Double)
            mdExchangeRate = dExchangeRate

        End Set

    End Property

    ''' <summary>
    ''' Loaded is copied by Clone and CopyProperties and used as the last CompareTo key, but it is
    ''' not serialized, so FromBinary leaves it unchanged.
    ''' </summary>
    Public Property Loaded() As Boolean Implements IAccount.Loaded
        Get
            Return Me.mbLoaded

        End Get
        Set(ByVal bLoaded As Boolean)
            Me.mbLoaded = bLoaded

        End Set

    End Property

    Public Property RealizedPL() As Double Implements IAccount.RealizedPL
        Get
            Return Me.mdRealizedPL

        End Get
        Set(ByVal dRealizedPL As Double)
            Me.mdRealizedPL = dRealizedPL

        End Set

    End Property

    Public Property UnrealizedPL() As Double Implements IAccount.UnrealizedPL
        Get
            Return mdUnrealizedPL

        End Get
        Set(ByVal dUnrealizedPL As Double)
            mdUnrealizedPL = dUnrealizedPL

        End Set

    End Property

    Public Property RequireNotificationConfirmation() As Boolean Implements IAccount.RequireNotificationConfirmation
        Get
            Return Me.mbRequireNotificationConfirmation

        End Get
        Set(ByVal bRequireNotificationConfirmation As Boolean)
            Me.mbRequireNotificationConfirmation = bRequireNotificationConfirmation

        End Set

    End Property

    Public Property TaxType() As enuTaxType Implements IAccount.TaxType
        Get
            Return Me.mnTaxType

        End Get
        Set(ByVal nTaxType As enuTaxType)
            Me.mnTaxType = nTaxType

        End Set

    End Property

    Public Property Margin() As Double Implements IAccount.Margin
        Get
            Return Me.mdMargin

        End Get
        Set(ByVal dMargin As Double)
            Me.mdMargin = dMargin

        End Set

    End Property

    Public Property MarginBalance() As Double Implements IAccount.MarginBalance
        Get
            Return Me.mdMarginBalance

        End Get
        Set(ByVal dMarginBalance As Double)
            Me.mdMarginBalance = dMarginBalance

        End Set

    End Property
    Public Property MorningBP() As Double Implements IAccount.MorningBP
        Get
            Return Me.mdMorningBP

        End Get
        Set(ByVal dMorningBP As Double)
            Me.mdMorningBP = dMorningBP

        End Set

    End Property

    Public Property MorningCash() As Double Implements IAccount.MorningCash
        Get
            Return Me.mdMorningCash

        End Get
        Set(ByVal dMorningCash As Double)
            Me.mdMorningCash = dMorningCash

        End Set

    End Property

    Public Property MorningEquity() As Double Implements IAccount.MorningEquity
        Get
            Return Me.mdMorningEquity

        End Get
        Set(ByVal dMorningEquity As Double)
            Me.mdMorningEquity = dMorningEquity

        End Set

    End Property

    Public Property MorningExcess() As Double Implements IAccount.MorningExcess
        Get
            Return Me.mdMorningExcess

        End Get
        Set(ByVal dMorningExcess As Double)
            Me.mdMorningExcess = dMorningExcess

        End Set

    End Property

    Public Property MorningOvernightBP() As Double Implements IAccount.MorningOvernightBP
        Get
            Return Me.mdMorningOvernightBP

        End Get
        Set(ByVal dMorningOvernightBP As Double)
            Me.mdMorningOvernightBP = dMorningOvernightBP

        End Set

    End Property

    Public Property AccountName() As String Implements IAccount.AccountName
        Get
            Return Me.msAccountName

        End Get
        Set(ByVal sAccountName As String)
            If (sAccountName Is Nothing) Then
                Me.msAccountName = ""
            Else
                Me.msAccountName = sAccountName
            End If

        End Set

    End Property

    Public Property AccountNumber() As String Implements IAccount.AccountNumber
        Get
            Return Me.msAccountNumber

        End Get
        Set(ByVal sAccountNumber As String)
            If (sAccountNumber Is Nothing) Then
                Me.msAccountNumber = ""
            Else
                Me.msAccountNumber = sAccountNumber
            End If

        End Set

    End Property

    Public Property QuantityToday() As Single Implements IAccount.QuantityToday
        Get
            Return Me.mfQuantityToday

        End Get
        Set(ByVal fQuantityToday As Single)
            Me.mfQuantityToday = fQuantityToday

        End Set

    End Property

    Public Property TradesToday() As Integer Implements IAccount.TradesToday
        Get
            Return Me.mnTradesToday

        End Get
        Set(ByVal nTradesToday As Integer)
            Me.mnTradesToday = nTradesToday

        End Set

    End Property

    Public Property PermedForEquities() As Boolean Implements IAccount.PermedForEquities
        Get
            Return Me.mbPermedForEquities

        End Get
        Set(ByVal bPermedForEquities As Boolean)
            Me.mbPermedForEquities = bPermedForEquities

        End Set

    End Property

    Public Property PermedForFutures() As Boolean Implements IAccount.PermedForFutures
        Get
            Return Me.mbPermedForFutures

        End Get
        Set(ByVal bPermedForFutures As Boolean)
            Me.mbPermedForFutures = bPermedForFutures

        End Set

    End Property

    Public Property PermedForForex() As Boolean Implements IAccount.PermedForForex
        Get
            Return Me.mbPermedForForex

        End Get
        Set(ByVal bPermedForForex As Boolean)
            Me.mbPermedForForex = bPermedForForex

        End Set

    End Property
    Public Property PermedForOptions() As Boolean Implements IAccount.PermedForOptions
        Get
            Return Me.mbPermedForOptions

        End Get
        Set(ByVal bPermedForOptions As Boolean)
            Me.mbPermedForOptions = bPermedForOptions

        End Set

    End Property

    ''' <summary>
    ''' Exposes the live commissions object itself, so changes made through the getter affect this
    ''' account directly.
    ''' </summary>
    Public Property Commissions() As ICommissions Implements IAccount.Commissions
        Get
            Return Me.moCommissions

        End Get
        Set(ByVal oCommissions As ICommissions)
            ' Replaces the whole object. Clone, CompareTo, ToBinary, FromBinary and CopyProperties
            ' call into it without checking, so it must not be set to Nothing.
            Me.moCommissions = oCommissions

        End Set

    End Property

    ''' <summary>
    ''' Never throws on a fresh or cleared account, because the ledger array is never left as
    ''' Nothing by the methods shown.
    ''' </summary>
    Public ReadOnly Property NumTransactions() As Integer Implements IAccount.NumTransactions
        Get
            Return Me.matTransactions.Length

        End Get

    End Property

    ''' <summary>
    ''' nIndex is zero-based and must be below NumTransactions, or the array access throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction Implements IAccount.Transaction
        Get
            Return Me.matTransactions(nIndex)

        End Get

    End Property

    ''' <summary>
    ''' Returns the internal array itself, not a copy, so writes through it change the ledger. A
    ''' later AddTransaction or DeleteTransaction swaps in a new array, which leaves a previously
    ''' returned array stale.
    ''' </summary>
    Public ReadOnly Property Transactions() As TypeAccountTransaction() Implements IAccount.Transactions
        Get
            Return Me.matTransactions

        End Get

    End Property

    ''' <summary>
    ''' The array is stored by reference, so later changes the caller makes to its elements show
    ''' through this property.
    ''' </summary>
    Public Property EquityDates() As Date() Implements IAccount.EquityDates
        Get
            Return Me.madEquityDates

        End Get
        Set(ByVal dEquityDates() As Date)
            Me.madEquityDates = dEquityDates

        End Set

    End Property

    ''' <summary>
    ''' No check ties this array to EquityDates; a caller pairing them by index must keep their
    ''' lengths equal.
    ''' </summary>
    Public Property EquityValues() As Double() Implements IAccount.EquityValues
        Get
            Return Me.madEquityValues

        End Get
        Set(ByVal dEquityValues() As Double)
            Me.madEquityValues = dEquityValues

        End Set

    End Property
    ''' <summary>
    ''' The starting and ending balances, net profit, returns, drawdown and trade statistics are
    ''' stored as given. No method here computes, serializes, compares or clones them.
    ''' </summary>
    Public Property StartingBalance() As Double Implements IAccount.StartingBalance
        Get
            Return Me.mdStartingBalance

        End Get
        Set(ByVal dStartingBalance As Double)
            Me.mdStartingBalance = dStartingBalance

        End Set

    End Property
    Public Property EndingBalance() As Double Implements IAccount.EndingBalance
        Get
            Return Me.mdEndingBalance

        End Get
        Set(ByVal dEndingBalance As Double)
            Me.mdEndingBalance = dEndingBalance

        End Set

    End Property
    Public Property NetProfit() As Double Implements IAccount.NetProfit
        Get
            Return Me.mdNetProfit

        End Get
        Set(ByVal dNetProfit As Double)
            Me.mdNetProfit = dNetProfit

        End Set

    End Property
    Public Property PercentReturn() As Single Implements IAccount.PercentReturn
        Get
            Return Me.mfPercentReturn

        End Get
        Set(ByVal fPercentReturn As Single)
            Me.mfPercentReturn = fPercentReturn

        End Set

    End Property

    Public Property AnnualPercentReturn() As Single Implements IAccount.AnnualPercentReturn
        Get
            Return Me.mfAnnualPercentReturn

        End Get
        Set(ByVal fAnnualPercentReturn As Single)
            Me.mfAnnualPercentReturn = fAnnualPercentReturn

        End Set

    End Property
    Public Property AveragePercentInvested() As Single Implements IAccount.AveragePercentInvested
        Get
            Return Me.mfAveragePercentInvested

        End Get
        Set(ByVal fAveragePercentMargin As Single)
            Me.mfAveragePercentInvested = fAveragePercentMargin

        End Set

    End Property
    ''' <summary>
    ''' MaxDrawdown and MaxDrawdownPercent are separate fields, and setting one never updates the
    ''' other.
    ''' </summary>
    Public Property MaxDrawdown() As Single Implements IAccount.MaxDrawdown
        Get
            Return Me.mfMaxDrawdown

        End Get
        Set(ByVal fMaxDrawdown As Single)
            Me.mfMaxDrawdown = fMaxDrawdown

        End Set

    End Property
    Public Property MaxDrawdownPercent() As Single Implements IAccount.MaxDrawdownPercent
        Get
            Return Me.mfMaxDrawdownPercent

        End Get
        Set(ByVal fMaxDrawdown As Single)
            Me.mfMaxDrawdownPercent = fMaxDrawdown

        End Set

    End Property
    Public Property ReturnvsDrawdown() As Single Implements IAccount.ReturnvsDrawdown
        Get
            Return Me.mfReturnvsDrawdown

        End Get
        Set(ByVal fReturnvsDrawdown As Single)
            Me.mfReturnvsDrawdown = fReturnvsDrawdown

        End Set

    End Property
    Public Property NumberOfTrades() As Integer Implements IAccount.NumberOfTrades
        Get
            Return Me.mnNumberOfTrades

        End Get
        Set(ByVal nNumberOfTrades As Integer)
            Me.mnNumberOfTrades = nNumberOfTrades

        End Set

    End Property
    Public Property HitRate() As Single Implements IAccount.HitRate
        Get
            Return Me.mfHitRate

        End Get
        Set(ByVal fHitRate As Single)
            Me.mfHitRate = fHitRate

        End Set

    End Property
    Public Property ProfitPerTrade() As Single Implements IAccount.ProfitPerTrade
        Get
            Return Me.mfProfitPerTrade

        End Get
        Set(ByVal fProfitPerTrade As Single)
            Me.mfProfitPerTrade = fProfitPerTrade

        End Set

    End Property

End Class
