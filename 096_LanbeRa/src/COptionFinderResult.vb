''' <summary>
''' Holds one result as a set of separate values that other code in the same assembly sets and
''' reads: a template reference, a list of positions, an array of points, two flags, and numeric and
''' date fields. Every property except Positions is a plain get/set pair over its own private field,
''' with no checks and no derived values. Nothing here keeps the fields consistent with each other,
''' so the caller must set each one. Positions has no setter, and its list is created with the
''' object, so callers fill that list in place rather than replace it.
''' </summary>
Public Class COptionFinderResult
#Region "Class Options and Members"
  ''' <summary>
  ''' Stays Nothing until Template is set, and no property here checks it before use.
  ''' </summary>
  Private moTemplate As CallaRo.ITradePlanTemplate
  ''' <summary>
  ''' The only field initialised at its declaration, so Positions never returns Nothing on a new
  ''' object.
  ''' </summary>
  Private mlistPositions As New List(Of CallaRo.CPositionInfo)
  ''' <summary>
  ''' Stays Nothing until TargetPoints is set, so readers must check for Nothing before indexing it.
  ''' </summary>
  Private maoTargetPoints() As PointF
  Private mbLongBias As Boolean
  Private mbLongPlan As Boolean
  Private mfCalculatorQuantity As Single
  Private mdMargin As Double
  Private mdValueAtEntry As Double
  Private mdTotalValue As Double
  Private mdGainDollar As Double
  Private mdGainPercent As Double
  Private mdRiskDollar As Double
  Private mdRiskPercent As Double
  Private mdRewardRisk As Double
  Private mnDailyRecord As Integer
  Private mnCurrentRec As Integer
  Private mfProfitLevel As Single
  Private mfLossLevel As Single
  Private mfTheta As Single
  Private mfVega As Single
  Private mfGamma As Single
  Private mfDelta As Single
  Private mfTheoreticalLast As Single
  ''' <summary>
  ''' Until it is set, this holds the default Date value (midnight, 1 January of year 1), which
  ''' callers can test for to tell an unset date.
  ''' </summary>
  Private mdMultiplierDate As Date
#End Region

  ''' <summary>
  ''' Friend, so only code in this assembly creates results. All fields start at their type defaults
  ''' (0, False, Nothing), except the positions list.
  ''' </summary>
  Friend Sub New()
  End Sub

#Region "Accessors"
  Friend Property Template() As CallaRo.ITradePlanTemplate
    Set(ByVal Value As CallaRo.ITradePlanTemplate)
      moTemplate = Value
    End Set
    Get
      Return moTemplate
    End Get
  End Property
  Friend Property IsLongBias() As Boolean
    Set(ByVal Value As Boolean)
      mbLongBias = Value
    End Set
    Get
      Return mbLongBias
    End Get
  End Property
  Friend Property LongPlan() As Boolean
    Set(ByVal Value As Boolean)
      mbLongPlan = Value
    End Set
    Get
      Return mbLongPlan
    End Get
  End Property
  ''' <summary>
  ''' Like the other setters, this stores the value exactly as given. GainPercent, RiskPercent and
  ''' RewardRisk are not recomputed from the dollar values, so callers must set each one themselves.
  ''' </summary>
  Friend Property Margin() As Double
    Set(ByVal Value As Double)
      mdMargin = Value
    End Set
    Get
      Return mdMargin
    End Get
  End Property
  Friend Property CalculatorQuantity() As Single
    Set(ByVal Value As Single)
      mfCalculatorQuantity = Value
    End Set
    Get
      Return mfCalculatorQuantity
    End Get
  End Property
  Friend Property TotalValue() As Double
    Set(value As Double)
      mdTotalValue = value
    End Set
    Get
      Return mdTotalValue
    End Get
  End Property
  Friend Property ValueAtEntry() As Double
    Set(value As Double)
      mdValueAtEntry = value
    End Set
    Get
      Return mdValueAtEntry
    End Get
  End Property
  Friend Property GainDollar() As Double
    Set(ByVal Value As Double)
      mdGainDollar = Value
    End Set
    Get
      Return mdGainDollar
    End Get
  End Property
  Friend Property GainPercent() As Double
    Set(ByVal Value As Double)
      mdGainPercent = Value
    End Set
    Get
      Return mdGainPercent
    End Get
  End Property
  Friend Property RiskDollar() As Double
    Set(ByVal Value As Double)
      mdRiskDollar = Value
    End Set
    Get
      Return mdRiskDollar
    End Get
  End Property
  Friend Property RiskPercent() As Double
    Set(ByVal Value As Double)
      mdRiskPercent = Value
    End Set
    Get
      Return mdRiskPercent
    End Get
  End Property
  Friend Property RewardRisk() As Double
    Set(ByVal Value As Double)
      mdRewardRisk = Value
    End Set
    Get
      Return mdRewardRisk
    End Get
  End Property
  Friend Property DailyRecord() As Integer
    Set(ByVal Value As Integer)
      mnDailyRecord = Value
    End Set
    Get
      Return mnDailyRecord
    End Get
  End Property
  Friend Property CurrentRec() As Integer
    Set(ByVal Value As Integer)
      mnCurrentRec = Value
    End Set
    Get
      Return mnCurrentRec
    End Get
  End Property
  Friend Property ProfitLevel() As Single
    Set(ByVal Value As Single)
      mfProfitLevel = Value
    End Set
    Get
      Return mfProfitLevel
    End Get
  End Property
  Friend Property LossLevel() As Single
    Set(ByVal Value As Single)
      mfLossLevel = Value
    End Set
    Get
      Return mfLossLevel
    End Get
  End Property
  ''' <summary>
  ''' Stores and returns the array reference itself, so changing an element through the getter also
  ''' changes the stored points.
  ''' </summary>
  Friend Property TargetPoints() As PointF()
    Set(ByVal Value() As PointF)
      maoTargetPoints = Value
    End Set
    Get
      Return maoTargetPoints
    End Get
  End Property
  ''' <summary>
  ''' ReadOnly only stops the list from being replaced. Callers can still add, remove and clear
  ''' positions through the returned reference, and those changes are seen by every holder of this
  ''' result.
  ''' </summary>
  Friend ReadOnly Property Positions() As List(Of CallaRo.CPositionInfo)
    Get
      Return mlistPositions
    End Get
  End Property
  Friend Property Theta() As Single
    Set(ByVal Value As Single)
      mfTheta = Value
    End Set
    Get
      Return mfTheta
    End Get
  End Property
  Friend Property Vega() As Single
    Set(ByVal Value As Single)
      mfVega = Value
    End Set
    Get
      Return mfVega
    End Get
  End Property
  Friend Property Gamma() As Single
    Set(ByVal Value As Single)
      mfGamma = Value
    End Set
    Get
      Return mfGamma
    End Get
  End Property
  Friend Property Delta() As Single
    Set(ByVal Value As Single)
      mfDelta = Value
    End Set
    Get
      Return mfDelta
    End Get
  End Property
  Friend Property TheoreticalLast() As Single
    Set(ByVal Value As Single)
      mfTheoreticalLast = Value
    End Set
    Get
      Return mfTheoreticalLast
    End Get
  End Property
  'psedt- multiplier adjustment - 08/18/2021
  Friend Property MultiplierDate() As Date
    Set(Value As Date)
      mdMultiplierDate = Value
    End Set
    Get
      Return mdMultiplierDate
    End Get
  End Property
  'eedt
#End Region

#Region "Public functions"
#End Region
End Class
