' Holds commission and slippage settings for several instrument classes and turns them into a
' commission amount for one fill. Settings arrive through the properties, by copying another
' ICommissions with SetCommissions, or from FromBinary; CalculateCommissions then chooses a
' formula by symbol type, using the stock block with its tier, cap and floor rules, the fund,
' option or futures blocks, or a forex helper. The binary form covers only the commission
' settings, while SetCommissions also copies slippage; CalculateCommissions reads no slippage
' field.
Imports CallaRo

Public Class CCommissions
  Implements ICommissions

  ''' <summary>
  ''' Stock settings: base rate, whether it is an amount or a percentage of price, and whether it
  ''' applies per unit or per transaction.
  ''' </summary>
  Private mdCommissionStocks As Double
  Private mnCommissionTypeStocks As enuCalculationMethod
  Private mnCommissionReferenceStocks As enuCommissionReference
  ''' <summary>
  ''' Optional cap on the stock commission; its type decides whether mdMaxCommission is an amount or
  ''' a percentage of trade value.
  ''' </summary>
  Private mbMaxCommissionEnabled As Boolean
  Private mdMaxCommission As Double
  Private mnMaxCommissionType As enuCalculationMethod
  ''' <summary>
  ''' Optional floor, an absolute amount with no type, applied after the cap.
  ''' </summary>
  Private mbMinCommissionEnabled As Boolean
  Private mdMinCommission As Double
  ''' <summary>
  ''' Tiered stock pricing: units up to the limit pay the base rate and units beyond it pay
  ''' mdIncrementalCommission; it applies only when the stock reference is Unit.
  ''' </summary>
  Private mbIncrementalCommissionEnabled As Boolean
  Private mdIncrementalCommission As Double
  Private mnIncrementalCommissionType As enuCalculationMethod
  Private mnIncrementalCommissionLimit As Integer
  ''' <summary>
  ''' Funds take a rate and type but no reference, tier, cap or floor.
  ''' </summary>
  Private mdCommissionFunds As Double
  Private mnCommissionTypeFunds As enuCalculationMethod
  ''' <summary>
  ''' Options use an amount per contract plus a flat amount per trade, with no type setting.
  ''' </summary>
  Private mdCommissionOptionsPerContract As Double
  Private mdCommissionOptionsPerTrade As Double
  ''' <summary>
  ''' Futures use rate, type and reference like stocks, but without tiers, cap or floor.
  ''' </summary>
  Private mdCommissionFutures As Double
  Private mnCommissionTypeFutures As enuCalculationMethod
  Private mnCommissionReferenceFutures As enuCommissionReference
  ''' <summary>
  ''' Slippage per class; the properties and SetCommissions carry these, but neither the binary form
  ''' nor CalculateCommissions reads them.
  ''' </summary>
  Private mdSlippageStocks As Double
  Private mnSlippageTypeStocks As enuCalculationMethod
  Private mdSlippageFunds As Double
  Private mnSlippageTypeFunds As enuCalculationMethod
  Private mdSlippageoptions As Double
  Private mnSlippageTypeOptions As enuCalculationMethod
  Private mdSlippageFutures As Double
  Private mnSlippageTypeFutures As enuCalculationMethod

  Private Const SECTION As String = "Profit Calculation"

  ' -------------------------------------------------------------------------------
  Public Sub New()


  End Sub

  ' -------------------------------------------------------------------------------
  ' ----- Commission Properties
  ' ----- The underlying variables for these properties should be named md...
  Public Property CommissionStocks() As Double Implements ICommissions.CommissionStocks
    Get
      Return mdCommissionStocks
    End Get
    Set(ByVal dCommissionStocks As Double)
      mdCommissionStocks = dCommissionStocks
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property CommissionTypeStocks() As enuCalculationMethod Implements ICommissions.CommissionTypeStocks
    Get
      Return mnCommissionTypeStocks
    End Get
    Set(ByVal nCommissionTypeStocks As enuCalculationMethod)
      mnCommissionTypeStocks = nCommissionTypeStocks
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property CommissionReferenceStocks() As enuCommissionReference Implements ICommissions.CommissionReferenceStocks
    Get
      Return mnCommissionReferenceStocks
    End Get
    Set(ByVal nCommissionReferenceStocks As enuCommissionReference)
      ' Unit multiplies the stock rate by the absolute quantity; Transaction charges it once per
      ' fill.
      mnCommissionReferenceStocks = nCommissionReferenceStocks
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mb...
  Public Property MaxCommissionEnabled() As Boolean Implements ICommissions.MaxCommissionEnabled
    Get
      Return mbMaxCommissionEnabled
    End Get
    Set(ByVal bMaxCommissionEnabled As Boolean)
      mbMaxCommissionEnabled = bMaxCommissionEnabled
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property MaxCommission() As Double Implements ICommissions.MaxCommission
    Get
      Return mdMaxCommission
    End Get
    Set(ByVal dMaxCommission As Double)
      ' With MaxCommissionType Percentage this is a percent of price times quantity, otherwise an
      ' absolute ceiling.
      mdMaxCommission = dMaxCommission
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property MaxCommissionType() As enuCalculationMethod Implements ICommissions.MaxCommissionType
    Get
      Return mnMaxCommissionType
    End Get
    Set(ByVal nMaxCommissionType As enuCalculationMethod)
      mnMaxCommissionType = nMaxCommissionType
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mb...
  Public Property MinCommissionEnabled() As Boolean Implements ICommissions.MinCommissionEnabled
    Get
      Return mbMinCommissionEnabled
    End Get
    Set(ByVal bMinCommissionEnabled As Boolean)
      mbMinCommissionEnabled = bMinCommissionEnabled
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property MinCommission() As Double Implements ICommissions.MinCommission
    Get
      ' Used as an absolute amount whatever the other types are.
      Return mdMinCommission
    End Get
    Set(ByVal dMinCommission As Double)
      mdMinCommission = dMinCommission
    End Set
  End Property


  ' ----- The underlying variables for these properties should be named mb...
  Public Property IncrementalCommissionEnabled() As Boolean Implements ICommissions.IncrementalCommissionEnabled
    Get
      Return mbIncrementalCommissionEnabled
    End Get
    Set(ByVal bIncrementalCommissionEnabled As Boolean)
      mbIncrementalCommissionEnabled = bIncrementalCommissionEnabled
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property IncrementalCommission() As Double Implements ICommissions.IncrementalCommission
    Get
      Return mdIncrementalCommission
    End Get
    Set(ByVal dIncrementalCommission As Double)
      mdIncrementalCommission = dIncrementalCommission
    End Set
  End Property


  ' ----- The underlying variables for these properties should be named mn...
  Public Property IncrementalCommissionType() As enuCalculationMethod Implements ICommissions.IncrementalCommissionType
    Get
      Return mnIncrementalCommissionType
    End Get
    Set(ByVal nIncrementalCommissionType As enuCalculationMethod)
      mnIncrementalCommissionType = nIncrementalCommissionType
    End Set
  End Property


  ''' <summary>
  ''' Unit count where tiering starts; compared with the absolute quantity and also used as the
  ''' multiplier for the base rate.
  ''' </summary>
  Public Property IncrementalCommissionLimit() As Integer Implements ICommissions.IncrementalCommissionLimit
    Get
      Return mnIncrementalCommissionLimit
    End Get
    Set(ByVal nIncrementalCommissionLimit As Integer)
      mnIncrementalCommissionLimit = nIncrementalCommissionLimit
    End Set
  End Property


  ' ----- The underlying variables for these properties should be named md...
  Public Property CommissionFunds() As Double Implements ICommissions.CommissionFunds
    Get
      Return mdCommissionFunds
    End Get
    Set(ByVal dCommissionFunds As Double)
      mdCommissionFunds = dCommissionFunds
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property CommissionTypeFunds() As enuCalculationMethod Implements ICommissions.CommissionTypeFunds
    Get
      Return mnCommissionTypeFunds
    End Get
    Set(ByVal nCommissionTypeFunds As enuCalculationMethod)
      mnCommissionTypeFunds = nCommissionTypeFunds
    End Set
  End Property

  ''' <summary>
  ''' Multiplied by the absolute contract count.
  ''' </summary>
  Public Property CommissionOptionsPerContract() As Double Implements ICommissions.CommissionOptionsPerContract
    Get
      Return mdCommissionOptionsPerContract
    End Get
    Set(ByVal Value As Double)
      mdCommissionOptionsPerContract = Value
    End Set
  End Property

  ''' <summary>
  ''' Added once per option fill regardless of quantity.
  ''' </summary>
  Public Property CommissionOptionsPerTrade() As Double Implements ICommissions.CommissionOptionsPerTrade
    Get
      Return mdCommissionOptionsPerTrade
    End Get
    Set(ByVal Value As Double)
      mdCommissionOptionsPerTrade = Value
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property CommissionFutures() As Double Implements ICommissions.CommissionFutures
    Get
      Return mdCommissionFutures
    End Get
    Set(ByVal dCommissionFutures As Double)
      mdCommissionFutures = dCommissionFutures
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property CommissionTypeFutures() As enuCalculationMethod Implements ICommissions.CommissionTypeFutures
    Get
      Return mnCommissionTypeFutures
    End Get
    Set(ByVal nCommissionTypeFutures As enuCalculationMethod)
      mnCommissionTypeFutures = nCommissionTypeFutures
    End Set
  End Property


  ' ----- The underlying variables for these properties should be named mn...
  Public Property CommissionReferenceFutures() As enuCommissionReference Implements ICommissions.CommissionReferenceFutures
    Get
      Return mnCommissionReferenceFutures
    End Get
    Set(ByVal nCommissionReferenceFutures As enuCommissionReference)
      mnCommissionReferenceFutures = nCommissionReferenceFutures
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property SlippageStocks() As Double Implements ICommissions.SlippageStocks
    Get
      Return mdSlippageStocks
    End Get
    Set(ByVal dSlippageStocks As Double)
      mdSlippageStocks = dSlippageStocks
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property SlippageTypeStocks() As enuCalculationMethod Implements ICommissions.SlippageTypeStocks
    Get
      Return mnSlippageTypeStocks
    End Get
    Set(ByVal nSlippageTypeStocks As enuCalculationMethod)
      mnSlippageTypeStocks = nSlippageTypeStocks
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property SlippageFunds() As Double Implements ICommissions.SlippageFunds
    Get
      Return mdSlippageFunds
    End Get
    Set(ByVal dSlippageFunds As Double)
      mdSlippageFunds = dSlippageFunds
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property SlippageTypeFunds() As enuCalculationMethod Implements ICommissions.SlippageTypeFunds
    Get
      Return mnSlippageTypeFunds
    End Get
    Set(ByVal nSlippageTypeFunds As enuCalculationMethod)
      mnSlippageTypeFunds = nSlippageTypeFunds
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property SlippageOptions() As Double Implements ICommissions.SlippageOptions
    Get
      ' The field name differs in case from the property; VB is case-insensitive, so both refer to
      ' mdSlippageoptions.
      Return mdSlippageoptions
    End Get
    Set(ByVal dSlippageOptions As Double)
      mdSlippageoptions = dSlippageOptions
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property SlippageTypeOptions() As enuCalculationMethod Implements ICommissions.SlippageTypeOptions
    Get
      Return mnSlippageTypeOptions
    End Get
    Set(ByVal nSlippageTypeOptions As enuCalculationMethod)
      mnSlippageTypeOptions = nSlippageTypeOptions
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named md...
  Public Property SlippageFutures() As Double Implements ICommissions.SlippageFutures
    Get
      Return mdSlippageFutures
    End Get
    Set(ByVal dSlippageFutures As Double)
      mdSlippageFutures = dSlippageFutures
    End Set
  End Property

  ' ----- The underlying variables for these properties should be named mn...
  Public Property SlippageTypeFutures() As enuCalculationMethod Implements ICommissions.SlippageTypeFutures
    Get
      Return mnSlippageTypeFutures
    End Get
    Set(ByVal nSlippageTypeFutures As enuCalculationMethod)
      mnSlippageTypeFutures = nSlippageTypeFutures
    End Set
  End Property

  ' -------------------------------------------------------------------------------
  Private Sub ICommissions_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements ICommissions.FromBinary
    ' Reads the 85-byte layout from ICommissions_ToBinary: eight Doubles (64 bytes), seven enums
    ' as Int16 (14), the tier limit as Int32 (4) and three one-byte Booleans (3). Order must match
    ' the writer exactly; here the incremental block comes before the cap and floor blocks, unlike
    ' the field declarations. Slippage fields keep their values.
    mdCommissionStocks = oReader.ReadDouble
    ' Enum values travel as Int16 and are converted back to the enum on assignment.
    mnCommissionTypeStocks = oReader.ReadInt16
    mnCommissionReferenceStocks = oReader.ReadInt16
    mbIncrementalCommissionEnabled = oReader.ReadBoolean
    mdIncrementalCommission = oReader.ReadDouble
    mnIncrementalCommissionType = oReader.ReadInt16
    mnIncrementalCommissionLimit = oReader.ReadInt32
    mbMaxCommissionEnabled = oReader.ReadBoolean
    mdMaxCommission = oReader.ReadDouble
    mnMaxCommissionType = oReader.ReadInt16
    mbMinCommissionEnabled = oReader.ReadBoolean
    mdMinCommission = oReader.ReadDouble
    mdCommissionFunds = oReader.ReadDouble
    mnCommissionTypeFunds = oReader.ReadInt16
    mdCommissionFutures = oReader.ReadDouble
    mnCommissionTypeFutures = oReader.ReadInt16
    mnCommissionReferenceFutures = oReader.ReadInt16
    mdCommissionOptionsPerContract = oReader.ReadDouble
    mdCommissionOptionsPerTrade = oReader.ReadDouble
  End Sub

  ' -------------------------------------------------------------------------------
  Private Sub ICommissions_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ICommissions.ToBinary
    ' Writes the layout that ICommissions_FromBinary reads, in the same order and widths.
    oWriter.Write(mdCommissionStocks) : oWriter.Write(CShort(mnCommissionTypeStocks)) : oWriter.Write(CShort(mnCommissionReferenceStocks))
    ' The limit is written without a cast so it takes four bytes, matching ReadInt32.
    oWriter.Write(mbIncrementalCommissionEnabled) : oWriter.Write(mdIncrementalCommission) : oWriter.Write(CShort(mnIncrementalCommissionType)) : oWriter.Write(mnIncrementalCommissionLimit)
    oWriter.Write(mbMaxCommissionEnabled) : oWriter.Write(mdMaxCommission) : oWriter.Write(CShort(mnMaxCommissionType))
    ' The floor has no type, so no Int16 follows it.
    oWriter.Write(mbMinCommissionEnabled) : oWriter.Write(mdMinCommission)
    oWriter.Write(mdCommissionFunds) : oWriter.Write(CShort(mnCommissionTypeFunds))
    oWriter.Write(mdCommissionFutures) : oWriter.Write(CShort(mnCommissionTypeFutures)) : oWriter.Write(CShort(mnCommissionReferenceFutures))
    oWriter.Write(mdCommissionOptionsPerContract) : oWriter.Write(mdCommissionOptionsPerTrade)
  End Sub

  ' -------------------------------------------------------------------------------
  Public Sub SetCommissions(ByVal oCommissions As ICommissions) Implements ICommissions.SetCommissions

    ' Copies all 27 settings, slippage included; the source is only read. A Nothing source fails
    ' on the first property read, before any field changes.
    Dim oSrc As ICommissions

    oSrc = oCommissions

    mdCommissionStocks = oSrc.CommissionStocks
    mnCommissionTypeStocks = oSrc.CommissionTypeStocks
    mnCommissionReferenceStocks = oSrc.CommissionReferenceStocks
    mbMaxCommissionEnabled = oSrc.MaxCommissionEnabled
    mdMaxCommission = oSrc.MaxCommission
    mnMaxCommissionType = oSrc.MaxCommissionType
    mbMinCommissionEnabled = oSrc.MinCommissionEnabled
    mdMinCommission = oSrc.MinCommission
    mbIncrementalCommissionEnabled = oSrc.IncrementalCommissionEnabled
    mdIncrementalCommission = oSrc.IncrementalCommission
    mnIncrementalCommissionType = oSrc.IncrementalCommissionType
    mnIncrementalCommissionLimit = oSrc.IncrementalCommissionLimit
    mdCommissionFunds = oSrc.CommissionFunds
    mnCommissionTypeFunds = oSrc.CommissionTypeFunds
    mdCommissionOptionsPerContract = oSrc.CommissionOptionsPerContract
    mdCommissionOptionsPerTrade = oSrc.CommissionOptionsPerTrade
    mdCommissionFutures = oSrc.CommissionFutures
    mnCommissionTypeFutures = oSrc.CommissionTypeFutures
    mnCommissionReferenceFutures = oSrc.CommissionReferenceFutures
    mdSlippageStocks = oSrc.SlippageStocks
    mnSlippageTypeStocks = oSrc.SlippageTypeStocks
    mdSlippageFunds = oSrc.SlippageFunds
    mnSlippageTypeFunds = oSrc.SlippageTypeFunds
    mdSlippageoptions = oSrc.SlippageOptions
    mnSlippageTypeOptions = oSrc.SlippageTypeOptions
    mdSlippageFutures = oSrc.SlippageFutures
    mnSlippageTypeFutures = oSrc.SlippageTypeFutures
    oSrc = Nothing

  End Sub

  ' -------------------------------------------------------------------------------
  Public Function CalculateCommissions(ByVal oProfitData As IProfitData,
                                       ByVal nSymbolType As enuSymbolType,
                                       ByVal dQuantity As Double,
                                       ByVal dPrice As Double,
                                       ByVal bEntry As Boolean) As Double Implements ICommissions.CalculateCommissions
    ' Returns the commission for one fill. Quantity is used as an absolute value, so buys and
    ' sells of equal size cost the same. Unknown and any type without a branch below return 0, and
    ' oProfitData is read only for forex.
    Dim dCommission As Double
    Dim dCommissionIncremental As Double

    If (nSymbolType = enuSymbolType.Unknown) Then Return 0

    Select Case nSymbolType

      Case enuSymbolType.Index,
           enuSymbolType.Warrant,
           enuSymbolType.Stock,
           enuSymbolType.Bond,
           enuSymbolType.DirectInvestment,
           enuSymbolType.Notes_Receivable

        ' ----- Get commissions based on type
        Select Case mnCommissionTypeStocks
          ' Fixed uses the rate as is; Percentage takes that percent of price, so 0.1 at price 50
          ' gives 0.05 per unit. Any other method leaves 0.
          Case enuCalculationMethod.Fixed
            dCommission = mdCommissionStocks
          Case enuCalculationMethod.Percentage
            dCommission = mdCommissionStocks / 100 * dPrice
          Case Else

        End Select

        ' ----- Get commissions based on unit
        Select Case mnCommissionReferenceStocks
          Case enuCommissionReference.Unit
            ' Example with limit 500, base 0.01 fixed, tier 0.005 fixed and quantity 1000:
            ' 0.01×500 = 5 plus 0.005×500 = 2.5 gives 7.5. A quantity equal to the limit takes the
            ' plain branch with the same result.
            If (mbIncrementalCommissionEnabled And Math.Abs(dQuantity) > mnIncrementalCommissionLimit) Then
              dCommission *= mnIncrementalCommissionLimit
              Select Case mnIncrementalCommissionType
                Case enuCalculationMethod.Fixed
                  dCommissionIncremental = mdIncrementalCommission * (Math.Abs(dQuantity) - mnIncrementalCommissionLimit)
                Case enuCalculationMethod.Percentage
                  ' Percentage tier: the rate percent of price for each unit above the limit.
                  dCommissionIncremental = mdIncrementalCommission * (Math.Abs(dQuantity) - mnIncrementalCommissionLimit) / 100 * dPrice
              End Select
              dCommission += dCommissionIncremental
            Else
              dCommission *= Math.Abs(dQuantity)
            End If

          ' Transaction keeps the single amount; tiers do not apply.
          Case enuCommissionReference.Transaction
        End Select

        ' ----- Get consider maximum commission
        If (mbMaxCommissionEnabled) Then
          ' A fixed cap of 5 lowers the 7.5 from the tier example to 5; a Percentage cap is that
          ' percent of price times quantity.
          Select Case mnMaxCommissionType
            Case enuCalculationMethod.Fixed
              dCommission = Math.Min(dCommission, mdMaxCommission)
            Case enuCalculationMethod.Percentage
              dCommission = Math.Min(dCommission, mdMaxCommission * dPrice * Math.Abs(dQuantity) / 100)
          End Select
        End If

        ' ----- Consider minimum commission
        If (mbMinCommissionEnabled) Then
          ' The floor comes after the cap, so a floor above the cap wins; a floor of 1 leaves the
          ' 5 unchanged.
          dCommission = Math.Max(dCommission, mdMinCommission)
        End If

      Case enuSymbolType.Mutual_Fund
        ' ----- Get commissions based on type
        Select Case mnCommissionTypeFunds
          Case enuCalculationMethod.Fixed
            ' Funds charge one amount per fill, not scaled by quantity.
            dCommission = mdCommissionFunds
          Case enuCalculationMethod.Percentage
            dCommission = mdCommissionFunds / 100 * dPrice
          Case Else

        End Select


      Case enuSymbolType.Option_
        ' Example: 0.65 per contract, 10 contracts and 1 per trade give 7.5; -10 contracts cost
        ' the same.
        dCommission = mdCommissionOptionsPerContract * Math.Abs(dQuantity) + mdCommissionOptionsPerTrade

      Case enuSymbolType.Future,
           enuSymbolType.Option_on_a_future,
           enuSymbolType.Spread

        ' ----- Get commissions based on type
        Select Case mnCommissionTypeFutures
          ' Futures repeat the stock rate and reference steps without tiers, cap or floor.
          Case enuCalculationMethod.Fixed
            dCommission = mdCommissionFutures
          Case enuCalculationMethod.Percentage
            dCommission = mdCommissionFutures / 100 * dPrice
          Case Else

        End Select

        Select Case mnCommissionReferenceFutures
          Case enuCommissionReference.Unit
            dCommission *= Math.Abs(dQuantity)
          Case enuCommissionReference.Transaction
            ' ----- No change to the value
        End Select

      Case enuSymbolType.Forex
        ' Forex is charged on entry only, so an exit returns 0. The helper's result is scaled by
        ' |quantity / PriceFactor|; quantity 200 with PriceFactor 100 doubles it.
        If bEntry Then
          dCommission = CalculateForexCommissions(oProfitData, dPrice) * Math.Abs(dQuantity / oProfitData.PriceFactor)
        End If

    End Select

    Return dCommission
  End Function

End Class
