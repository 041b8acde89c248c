''' <summary>
''' Holds commission and slippage settings for stocks, funds, options and futures. Each amount is
''' paired with an enuCalculationMethod, except options commissions, which come as separate
''' per-trade and per-contract amounts. Stock commissions can also carry maximum, minimum and
''' incremental rules, each with its own enable flag, and incremental commissions add an Integer
''' limit. The settings round-trip through ToBinary and FromBinary, which must read fields in
''' exactly the order they were written. SetCommissions accepts another ICommissions.
''' CalculateCommissions returns a Double charge for a symbol type, quantity and price, with bEntry
''' separating entry from exit.
''' </summary>
Public Interface ICommissions
  Property CommissionStocks() As Double
  Property CommissionTypeStocks() As enuCalculationMethod
  Property CommissionReferenceStocks() As enuCommissionReference

  Property MaxCommissionEnabled() As Boolean
  Property MaxCommission() As Double
  Property MaxCommissionType() As enuCalculationMethod

  Property MinCommissionEnabled() As Boolean
  Property MinCommission() As Double

  Property IncrementalCommissionEnabled() As Boolean
  Property IncrementalCommission() As Double
  Property IncrementalCommissionType() As enuCalculationMethod
  Property IncrementalCommissionLimit() As Integer

  Property CommissionFunds() As Double
  Property CommissionTypeFunds() As enuCalculationMethod

  Property CommissionOptionsPerTrade() As Double
  Property CommissionOptionsPerContract() As Double

  Property CommissionFutures() As Double
  Property CommissionTypeFutures() As enuCalculationMethod
  Property CommissionReferenceFutures() As enuCommissionReference

  Property SlippageStocks() As Double
  Property SlippageTypeStocks() As enuCalculationMethod

  Property SlippageFunds() As Double
  Property SlippageTypeFunds() As enuCalculationMethod

  Property SlippageOptions() As Double
  Property SlippageTypeOptions() As enuCalculationMethod

  Property SlippageFutures() As Double
  Property SlippageTypeFutures() As enuCalculationMethod

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

  Sub SetCommissions(ByVal oCommissions As ICommissions)
  Function CalculateCommissions(ByVal oProfitData As IProfitData, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByVal dQuantity As Double, _
                                ByVal dPrice As Double, _
                                ByVal bEntry As Boolean) As Double

End Interface
