' Defines a COM-visible contract for a trading account. It holds identity fields, cash and
' buying-power figures, permissions and performance statistics, plus a ledger of dated
' transactions. Callers change the ledger through AddTransaction, EditTransaction,
' DeleteTransaction and ClearTransactions, and read it back by index, as a count, or as a whole
' array. ToBinary and FromBinary save and load an account with a BinaryWriter and BinaryReader.
' Clone and CopyProperties duplicate or overwrite accounts. The Guid attributes fix the interface,
' structure and enum identities that COM clients see.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Inherits IComparable, so CompareTo(Object) decides how accounts order in List.Sort and
''' Array.Sort with the default comparer.
''' </summary>
<Guid("0D410527-AC4E-4EE4-9394-66D407B23E76")> _
Public Interface IAccount
    Inherits IComparable

    ''' <summary>
    ''' Clone returns a separate IAccount. CopyProperties instead overwrites this instance's
    ''' properties from oAccountSource.
    ''' </summary>
    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)

    <Guid("03C5E936-DCBB-45B8-AD97-DF10416B46B5")> _
    Structure TypeAccountTransaction
        Dim dTransDate As Date
        ''' <summary>
        ''' All enums in this interface start at 1, so a zero-initialized field such as nTransType
        ''' holds no named value.
        ''' </summary>
        Dim nTransType As enuTransactionType
        ''' <summary>
        ''' The amount is a binary floating-point Double, so summing decimal cents can leave small
        ''' rounding residue.
        ''' </summary>
        Dim dAmount As Double
        ''' <summary>
        ''' When the structure is marshalled to unmanaged code, sMemo crosses as a length-prefixed
        ''' COM BSTR rather than a raw character pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure

    ''' <summary>
    ''' FromBinary must read the fields in the same order ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    <Guid("ADF21D69-7A2F-4B3A-8517-46338481B348")> _
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
        ''' <summary>
        ''' AccountType_Simulation is an alias whose value is 3, the same as enuGame. Select Case
        ''' cannot tell the two apart, and ToString may return either name.
        ''' </summary>
        AccountType_Simulation = enuGame
    End Enum

    <Guid("B9FE6FDD-E067-4FAE-B1E5-F52D2EC5533A")> _
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
        kCashInterestEarned = 4
        kCashInterestPaid = 5
        ''' <summary>
        ''' Several names share the values 1, 2 and 3. For example, kTransferCredit and DEPOSIT both
        ''' equal enuDeposit (1), so a stored transfer reads back as a deposit. Only 4 and 5 carry a
        ''' single name each.
        ''' </summary>
        DEPOSIT = enuDeposit
        kCommission = enuFee
        kTransferCredit = enuDeposit
        kTransferDebit = enuWithdrawal
        trDeposit = enuDeposit
        trFee = enuFee
        trWithdraw = enuWithdrawal
        WITHDRAWAL = enuWithdrawal
    End Enum

    <Guid("857E34B3-7931-4EBF-A09E-D18B38BE8184")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
        enuTT123 = 4
        LongCapitalGain = 5
        Special = 6
        ''' <summary>
        ''' The TaxType_ names are aliases for values 1 to 3. Values 4, 5 and 6 each have just one
        ''' name.
        ''' </summary>
        TaxType_Paper = enuPaper
        TaxType_Taxable = enuTaxable
        TaxType_TaxDeferred = enuTaxDeferred
    End Enum


    ''' <summary>
    ''' Each argument fills the TypeAccountTransaction field of the same name.
    ''' </summary>
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()

    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property DayTradingBuyingPower() As Double
    Property DayTradingBuyingPowerSOD() As Double
    Property StockBuyingPower() As Double
    Property StockBuyingPowerSOD() As Double
    Property OptionBuyingPower() As Double
    Property OptionBuyingPowerSOD() As Double
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property UnsettledFunds() As Double
    Property FundsForWithdrawal() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property LongStocksPositionsValue() As Double
    Property LongOptionsPositionsValue() As Double
    Property ShortOptionsPositionsValue() As Double
    Property ShortStocksPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property ExchangeRate() As Double
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MarginBalance() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    ''' <summary>
    ''' Single holds whole numbers exactly only up to 16,777,216. A count above that, such as
    ''' 16,777,217, is stored as 16,777,216.
    ''' </summary>
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean
    Property Commissions() As ICommissions
    ''' <summary>
    ''' Gives the upper bound for looping over the default Transaction property.
    ''' </summary>
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Default property, so oAccount(i) reads one transaction. TypeAccountTransaction is a
    ''' structure, so the result is a copy; change a stored entry through EditTransaction.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()
    ''' <summary>
    ''' EquityDates and EquityValues are separate arrays, so a caller pairing them by position must
    ''' keep both the same length.
    ''' </summary>
    Property EquityDates() As Date()
    Property EquityValues() As Double()
    Property StartingBalance() As Double
    Property EndingBalance() As Double
    Property NetProfit() As Double
    ''' <summary>
    ''' The percentage and ratio statistics use Single, while the money totals above use Double.
    ''' </summary>
    Property PercentReturn() As Single
    Property AnnualPercentReturn() As Single
    Property AveragePercentInvested() As Single
    Property MaxDrawdown() As Single
    Property MaxDrawdownPercent() As Single
    Property ReturnvsDrawdown() As Single
    Property NumberOfTrades() As Integer
    Property HitRate() As Single
    Property ProfitPerTrade() As Single
End Interface
