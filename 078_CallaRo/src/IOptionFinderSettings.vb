''' <summary>
''' Declares a settings contract made of a nested label-placement enum and read/write properties for
''' a symbol, its underlying and option chain, a set of reference dates, the option strategy, four
''' strategy weights, a commission, percentage factors, a vertical-spread switch and calendar and
''' condor date pairs. The enum puts a no-label member at 0, then nine positions valued 1 through 9:
''' top, center and bottom rows, each with left, center and right.
''' </summary>
Public Interface IOptionFinderSettings

#Region "Enum"
    Enum enuOptionLabelJustify

        enuOptionLabelNone

        enuOptionLabelTopLeft

        enuOptionLabelTopCenter

        enuOptionLabelTopRight

        enuOptionLabelCenterLeft

        enuOptionLabelCenterCenter

        enuOptionLabelCenterRight

        enuOptionLabelBottomLeft

        enuOptionLabelBottomCenter

        enuOptionLabelBottomRight

    End Enum

#End Region

#Region "Properties"

    Property RiskIndicated() As Boolean
    Property Symbol() As String
    Property Underlying() As String
    Property OptionChain() As String
    Property RefDate() As Date
    Property DateMilliM() As Date
    Property DateMilliZ() As Date
    Property MultDate() As Date
    Property DateATMa() As Date
    Property DateATMb() As Date
    Property OptionStrategy() As enuOptionStrategy

    '  Properties for assigning weights to systems and forces.
    Property StrategyWtCCB() As Double
    Property StrategyWtLC() As Double
    Property StrategyWtLCS() As Double
    Property StrategyWtLCE() As Double
    Property CommissionPerContract() As Single
    Property ExpectationOrParam() As ExpectationOrParameter
    Property PctPriceAppreciation() As Double
    Property PctTimeBackAtFD() As Double
    Property PctMarketCyclePhase() As Double
    Property PctVolatilitySkew() As Double
    Property VertActiveSpreads() As Boolean    ' determines if vertical spreads are active.
    Property CalendarFarDateTime() As Date
    Property CalendarNearDateTime() As Date
    Property CondorFarDateTime() As Date
    Property CondorNearDateTime() As Date

#End Region


End Interface
