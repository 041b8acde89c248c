Imports System.Runtime.InteropServices

''' <summary>
''' The common information (margin and fees) required to calculate profit for a symbol across different accounts.
''' </summary>
<Guid("A844AA73-9838-4FF6-B96B-7492086EEA92")> _
Public Interface IProfitData

    ''' <summary>
    ''' Margin and ExchangeRate are read-only through this interface. Callers change them only
    ''' with SetCalculatedFields, Calculate, SetMargin or SetExchangeRate. DefaultMargin and
    ''' DefaultExchangeRate are used when no specific record or date is found. Calculate takes a
    ''' record number with each price, like the record overloads of SetMargin and
    ''' SetExchangeRate. SetMargin reports whether the margin changed. The date overload of
    ''' SetExchangeRate returns True only when it set the rate for an exact historical date. The
    ''' Guid gives this interface a fixed COM identity, and COM clients bound early to it depend
    ''' on its member layout. Inserting, removing or reordering members shifts that layout, so
    ''' new members go at the end and the Guid stays.
    ''' </summary>
    Property CurrencyIndicator() As enuGlobalCurrencyIndicator

    ''' <summary>
    ''' The default margin used if no specific historical record can be found.
    ''' </summary>
    Property DefaultMargin() As Double

    ''' <summary>
    ''' The default exchange rate used if no specific historical record can be found.
    ''' </summary>
    Property DefaultExchangeRate() As Double

    ''' <summary>
    ''' The priceFactor used to calculate future and option settlement value.
    ''' </summary>
    Property PriceFactor() As Double

    ''' <summary>
    ''' The lot size. For Forex, this adjusts for the lot size in calculation of equivalent currency amounts.
    ''' </summary>
    Property LotSize() As Double

    ''' <summary>
    ''' Adjusts for price at market close being a UTC date and time, requiring an offset to get the desired server time effective price.
    ''' </summary>
    ReadOnly Property PriceAdjustment() As Single

    ''' <summary>
    ''' Allows SELL to represent a margin transaction (and BUY only when margin is not used).
    ''' </summary>
    Property Leverage() As Double

    ''' <summary>
    ''' The pip used in forex calculations.
    ''' </summary>
    Property Pip() As Double

    ''' <summary>
    ''' The spread amount used in calculations.
    ''' </summary>
    Property Spread() As Double

    ''' <summary>
    ''' The symbol type to which this profit data pertains.
    ''' </summary>
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' The current margin, normally adjusted from the price table.
    ''' </summary>
    ReadOnly Property Margin() As Double

    ''' <summary>
    ''' The current exchange rate, normally adjusted from the price table.
    ''' </summary>
    ReadOnly Property ExchangeRate() As Double

    ''' <summary>
    ''' When true, the exchange rate is represented in terms of the USD.
    ''' </summary>
    ReadOnly Property ExchangeRateUSDBase() As Boolean

    ''' <summary>
    ''' Indicates that the object contains valid data ready for use.
    ''' </summary>
    Function IsValid() As Boolean

    ''' <summary>
    ''' Indicates that the object contains valid margin ready for use.
    ''' </summary>
    ReadOnly Property IsMarginValid() As Boolean

    ''' <summary>
    ''' Sets the calculated margin and exchange rate.
    ''' </summary>
    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)

    ''' <summary>
    ''' Recalculates the margin and exchange rate based on the new margin price and exchange price.
    ''' </summary>
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, _
                  ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ''' <summary>
    ''' Sets the margin for the specified record.
    ''' </summary>
    ''' <remarks>Returns true if new margin was changed.</remarks>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Sets the margin for the date.
    ''' </summary>
    ''' <remarks>Returns true if new margin was changed.</remarks>
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Sets the exchange rate for the specified record.
    ''' </summary>
    ''' <remarks>Returns true if the new exchange rate was set.</remarks>
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Sets the exchange rate for the date.
    ''' </summary>
    ''' <remarks>Returns true if the new exchange rate was set for the exact historical date.</remarks>
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Calculates the adjustments per unit based on the slippage, commision and entry/exit fee amounts.
    ''' </summary>
    Sub CalculateAdjustments(ByVal fClose As Single)
    Function CalculatePriceAdjustment(ByVal fTypicalPrice As Single, ByVal fClose As Single) As Single

    ''' <summary>
    ''' Indicates whether to use the margin on transactions.
    ''' </summary>
    Function UseMargin() As Boolean

End Interface
