' Declares the program's shared enumerations; nothing here has methods or state, and each type
' only names Integer values (Byte for enuTestPeriod, Short for enuTrendlineProp). Most carry a
' fixed Guid attribute from System.Runtime.InteropServices, which gives each type a stable
' identity when exposed to COM. enuPairRatioDateType, enuSpreadOperation and enuSymPairRatioMethod
' have no such attribute. Two numbering styles occur: sequential lists, where a member without a
' value takes the previous one plus one, and bit flags of powers of two meant to be joined with Or
' and tested with And. Many enums add aliases after their core members that reuse an earlier
' number, so several names compare equal and a Select Case can only tell distinct numbers apart.
' With Option Strict On, turning a stored Integer back into one of these types needs an explicit
' conversion such as CType, and that conversion does not reject a number that matches no member.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' A member without an explicit value takes the previous value plus one. Inserting or reordering a
''' member in any enum here shifts every later value.
''' </summary>
<Guid("AEC7D471-62C8-442C-99F8-FBD92964CF93")>
Public Enum enuPCDGraphMode
    enuGraphModeNone = 0 '  OBSOLETE*
    enuGraphModeLine
    enuGraphModeSupport
    enuGraphModeSegment
    enuGraphModeRay
    enuGraphModeText
    enuGraphModeAlert
    enuGraphModeEights
    enuGraphModeLongSignal
    enuGraphModeReinforcingLongSignal
    enuGraphModeShortSignal
    enuGraphModeReinforcingShortSignal
    enuGraphModeFibonacciRetracement
    enuGraphModeRewardRisk
    enuGraphModeDelete
    enuGraphModeFulcrum
    enuGraphModePitchfork
    enuGraphModeRegressionChannel
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
    enuGraphModeSineWave
    enuGraphModeSupResAlert
    enuGraphModeEightsAlert
    ''' <summary>
    ''' eztOneScreen is pinned at 35, which is exactly EightsAlert 34 plus one. If a member is added
    ''' anywhere above it, EightsAlert moves to 35 and the two names then share one number, because
    ''' this explicit value does not shift with the implicit run.
    ''' </summary>
    eztOneScreen = 35
End Enum

<Guid("C19DA019-D237-4FD7-A49F-5307BA714B10")>
Public Enum enuPCDPalette
    ''' <summary>
    ''' There are 31 indexes, 0 to 30, so a table indexed by this enum needs 31 slots.
    ''' </summary>
    enuPalPrice = 0
    enuPalVolume
    enuPalScale
    enuPalScaleText
    enuPalBackground
    enuPalGridlines
    enuPalAsstlines
    enuPalAsstbuytag
    enuPalAsstselltag
    enuPalOverlayplot
    ''' <summary>
    ''' Sysplot1 to Sysplot5 take 10 to 14 consecutively, so the Nth system plot slot is
    ''' enuPalSysplot1 + N - 1. For N = 3 that gives 12, enuPalSysplot3; under Option Strict the sum
    ''' must be converted back with CType.
    ''' </summary>
    enuPalSysplot1
    enuPalSysplot2
    enuPalSysplot3
    enuPalSysplot4
    enuPalSysplot5
    enuPalBorder
    enuPalSigLong
    enuPalSigShort
    enuPalSigExit
    enuPalSidTxt
    enuPalSidTxtSel
    enuPalPcdMarkBT
    enuPalGraphText
    enuPalGraphLine
    enuPalGraphAlert
    enuPalGraphEights
    enuPalSysGenEntry
    enuPalSysGenExit
    enuPalSysConfirmEntry
    enuPalSysConfirmExit
    enuPalSysBlue
    ''' <summary>
    ''' From here every member is an alias with an explicit value, so none extends the 0 to 30 run.
    ''' Most equal enuPalGridlines 5; the exceptions are enuPCDPaletteGreen 16, enuPCDPaletteRed 17
    ''' and SystemPlot 10. Because many names share 5, ToString or Enum.GetName on that value may
    ''' return any of them, since .NET does not define which one.
    ''' </summary>
    Analytic = enuPalGridlines
    Black_and_Gray = enuPalGridlines
    DarkBlue = enuPalGridlines
    [Default] = enuPalGridlines
    Description = enuPalGridlines
    ecsIndicatorPalette = enuPalGridlines
    enuDarkWhite = enuPalGridlines
    enuPCDPaletteGreen = enuPalSigLong
    enuPCDPaletteLightGray = enuPalGridlines
    enuPCDPaletteRed = enuPalSigShort
    Grid = enuPalGridlines
    Indicator = enuPalGridlines
    kFullScaleCustom = enuPalGridlines
    Light = enuPalGridlines
    mxdPCDPaletteColor = enuPalGridlines
    NEUTRAL = enuPalGridlines
    npalINDICATOR = enuPalGridlines
    Oscillator = enuPalGridlines
    PCD_PALETTE_INDICATORS = enuPalGridlines
    pcdGridLines = enuPalGridlines
    pcdStrategyDIRECTIONAL = enuPalGridlines
    RESISTANCE_SUPPORT = enuPalGridlines
    RSI = enuPalGridlines
    ScaleLine = enuPalGridlines
    Standard = enuPalGridlines
    SupportsResists = enuPalGridlines
    SystemPlot = enuPalSysplot1
    TSF_SHORT = enuPalGridlines
    UpDownStreams = enuPalGridlines
    White = enuPalGridlines
    xcSeparatePane = enuPalGridlines
End Enum

''' <summary>
''' Members count from 0, so BacketestEnd 0 is the default, followed by FloatDate 1, Current 2 and
''' Dynamic 3.
''' </summary>
Public Enum enuPairRatioDateType
    BacketestEnd
    FloatDate
    Current
    Dynamic
End Enum

<Guid("0A15E8E6-695B-487A-AE5F-62C3BA5FBBF8")>
Public Enum enuParamType
    ''' <summary>
    ''' The seven base kinds are Float 0, Integer 1, Boolean 2, String 3, Enum 4, Period 5 and Plot
    ''' 6, and every later member is an alias of one of them. The default 0 is therefore
    ''' enuParamTypeFloat, and Enum.IsDefined is true only for 0 to 6, whichever alias name is used.
    ''' </summary>
    enuParamTypeFloat
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
    ''' <summary>
    ''' Aliases are grouped by value, not by the wording of their names. gn_DOUBLE, etTimeSpan and
    ''' ptList all equal enuParamTypeString 3, and FixedPricePercentage, NSBContext and prmSystem
    ''' all equal enuParamTypePlot 6. In a Select Case the first matching clause wins, so a later
    ''' Case that names another alias of the same value is never reached.
    ''' </summary>
    am_EnumList = enuParamTypeEnum
    AnyValue = enuParamTypeFloat
    AnyValueNotZero = enuParamTypeFloat
    Bool = enuParamTypeBoolean
    [Boolean] = enuParamTypeBoolean
    Boxes = enuParamTypeFloat
    CCIPeriod = enuParamTypePeriod
    Choice = enuParamTypeEnum
    cndLength = enuParamTypeInteger
    cndPercent_1 = enuParamTypeFloat
    Custom = enuParamTypeFloat
    Def = enuParamTypeFloat
    [Default] = enuParamTypeFloat
    [Double] = enuParamTypeFloat
    eBar = enuParamTypeInteger
    eDisplayEnum = enuParamTypeString
    eFixed = enuParamTypeFloat
    eInteger = enuParamTypeInteger
    eLong = enuParamTypeInteger
    enuBackTestPeriod = enuParamTypePeriod
    enuBoolean = enuParamTypeBoolean
    enuDollar = enuParamTypeFloat
    enuFundamentalHistorical = enuParamTypeEnum
    enuInteger = enuParamTypeInteger
    Enumeration = enuParamTypeEnum
    Enumerator = enuParamTypeEnum
    enuNumPeriods = enuParamTypePeriod
    enuParamCombo = enuParamTypeEnum
    enuParamInt = enuParamTypeInteger
    enuParamLong = enuParamTypeInteger
    enuPeriod = enuParamTypePeriod
    enuShare = enuParamTypeFloat
    enuSingle = enuParamTypeFloat
    enuString = enuParamTypeString
    enuValue = enuParamTypeFloat
    enuWarmup = enuParamTypePeriod
    ePercent = enuParamTypeFloat
    ePPTInteger = enuParamTypeInteger
    ePPTList = enuParamTypeEnum
    ePPTString = enuParamTypeString
    ePrice = enuParamTypeFloat
    eptInteger = enuParamTypeInteger
    eptNumeric = enuParamTypeFloat
    ePTOptionList = enuParamTypeEnum
    eREAL = enuParamTypeFloat
    eSingle = enuParamTypeFloat
    etSingle = enuParamTypeFloat
    etTimeSpan = enuParamTypeString
    fAny = enuParamTypeFloat
    FixedPricePercentage = enuParamTypePlot
    FldNumeric = enuParamTypeFloat
    FldPercent = enuParamTypeFloat
    Float = enuParamTypeFloat
    Fractional = enuParamTypeFloat
    General = enuParamTypeFloat
    gn_DOUBLE = enuParamTypeString
    gn_LONG = enuParamTypeInteger
    gnPARAM_STRING = enuParamTypeString
    GreaterThanOne = enuParamTypeFloat
    GreaterThanOrEqualToZero = enuParamTypeFloat
    GreaterThanZero = enuParamTypeFloat
    Indicator = enuParamTypeFloat
    INDICATOR_PARAM = enuParamTypeFloat
    INPUT_TEXT_POSITIVE = enuParamTypeFloat
    Int = enuParamTypeInteger
    [Integer] = enuParamTypeInteger
    IntegerEnum = enuParamTypeEnum
    IntegerNumber = enuParamTypeInteger
    IntegerType = enuParamTypeInteger
    IntegerValue = enuParamTypeInteger
    ipInteger = enuParamTypeInteger
    kFlat = enuParamTypeFloat
    kPeriod = enuParamTypePeriod
    kTypeDaysToExpiration = enuParamTypeInteger
    LENGTH = enuParamTypeInteger
    Level = enuParamTypeFloat
    lInteger = enuParamTypeInteger
    List = enuParamTypeEnum
    list_value = enuParamTypeEnum
    [Long] = enuParamTypeInteger
    LONG_PARAM = enuParamTypeInteger
    LookBack = enuParamTypePeriod
    maximum_bars_value = enuParamTypeInteger
    mcFloat = enuParamTypeFloat
    mcInteger = enuParamTypeInteger
    metrLongIntervalATR = enuParamTypePeriod
    metrLongintervalOscillator = enuParamTypePeriod
    mxdParamTypeString = enuParamTypeString
    NATURALNUMBER = enuParamTypeInteger
    nCrossCheck = enuParamTypeBoolean
    nDualCheck = enuParamTypeBoolean
    None = enuParamTypeFloat
    NonNegativeInt = enuParamTypeInteger
    Normal = enuParamTypeFloat
    nptPERIOD = enuParamTypePeriod
    NSBContext = enuParamTypePlot
    nspEnum = enuParamTypeEnum
    ntBoolean = enuParamTypeBoolean
    ntInt = enuParamTypeInteger
    ntInteger = enuParamTypeInteger
    Number = enuParamTypeFloat
    Numeric = enuParamTypeFloat
    NumericBars = enuParamTypeInteger
    NumericInput = enuParamTypeFloat
    NumericTrends = enuParamTypeInteger
    OnOff = enuParamTypeBoolean
    Other = enuParamTypeFloat
    PARAM_INTEGER = enuParamTypeInteger
    PERCENT = enuParamTypeFloat
    Percentage = enuParamTypeFloat
    PERCENTOSC = enuParamTypeFloat
    PercentPd = enuParamTypePeriod
    Period = enuParamTypePeriod
    Period_Max = enuParamTypePeriod
    period_value = enuParamTypePeriod
    Periods = enuParamTypePeriod
    pmtBOOLEAN = enuParamTypeBoolean
    pmtDEPRECATED = enuParamTypeInteger
    pmtRANGE = enuParamTypeFloat
    pmtSELECT = enuParamTypeEnum
    pmtSELECT2 = enuParamTypePeriod
    pmtSELECT3 = enuParamTypeEnum
    pmtTEXT = enuParamTypeString
    Point = enuParamTypeFloat
    POSITIONS_PER_BAR = enuParamTypeInteger
    PositiveInteger = enuParamTypeInteger
    Price = enuParamTypeFloat
    PriceBasedParam = enuParamTypeFloat
    PriceUnits = enuParamTypeFloat
    prmBoolean = enuParamTypeBoolean
    prmSystem = enuParamTypePlot
    ptExchangeIntl = enuParamTypeEnum
    ptInteger = enuParamTypeInteger
    ptList = enuParamTypeString
    ptLookbackPeriods = enuParamTypePeriod
    ptNumber = enuParamTypeFloat
    ptSequence = enuParamTypePeriod
    ptString = enuParamTypeString
    Real = enuParamTypeFloat
    RealValue = enuParamTypeFloat
    Reversal = enuParamTypeFloat
    [Short] = enuParamTypeInteger
    SIGNAL_BOUNDARY = enuParamTypeFloat
    [Single] = enuParamTypeFloat
    SINGLE_PARAM = enuParamTypeFloat
    SingleType = enuParamTypeFloat
    SingleValue = enuParamTypeFloat
    Slope = enuParamTypeFloat
    standard = enuParamTypeFloat
    Str = enuParamTypeString
    [String] = enuParamTypeString
    Symbol = enuParamTypeString
    SYMBOL_REFERENCE = enuParamTypeString
    tEnumerated = enuParamTypeEnum
    TEXT = enuParamTypeString
    TrueFalse = enuParamTypeBoolean
    tString = enuParamTypeString
    TypeRealNumber = enuParamTypeFloat
    TypeWholeNumber = enuParamTypeInteger
    UDouble = enuParamTypeFloat
    UINT = enuParamTypeInteger
    Unused = enuParamTypeFloat
    Value = enuParamTypeFloat
    WholeNumber = enuParamTypeInteger
    WholeNumber_Positive = enuParamTypeInteger
    YesNo = enuParamTypeBoolean
End Enum
<Guid("19309B1E-87F5-4725-8E3B-DE5352B231A1")>
Public Enum enuPatternDirection
    ''' <summary>
    ''' All members are negative, from -1 to -8. No member is 0, so a default value matches none of
    ''' them.
    ''' </summary>
    enuLongCurrent = -1
    ''' <summary>
    ''' The long members take -1 to -3 and the short members -4 to -6. A value v is therefore long
    ''' when v &gt;= -3 and short when -6 &lt;= v &lt;= -4, while enuNone -7 and enuBoth -8 lie
    ''' below both runs.
    ''' </summary>
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7
    enuBoth = -8
    ''' <summary>
    ''' These aliases fold the direction kinds onto the Current members. Bearish and Short equal
    ''' enuShortCurrent -4, Bullish and Long equal enuLongCurrent -1, and enuPatternDirectionBoth
    ''' equals -8, so a Recent or Distant value never equals any of these names.
    ''' </summary>
    enuPatternDirectionBearish = enuShortCurrent
    enuPatternDirectionBoth = enuBoth
    enuPatternDirectionBullish = enuLongCurrent
    enuPatternDirectionLong = enuLongCurrent
    enuPatternDirectionShort = enuShortCurrent
End Enum

<Guid("998A7440-CBBF-4D51-BBC2-C96E2BAEF0D7")>
Public Enum enuPatternPower
    ''' <summary>
    ''' -1 is the toolbar-defined setting, 0 is off, and 1 to 5 are the power levels.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1 = 1
    enuPatternPower2 = 2
    enuPatternPower3 = 3
    enuPatternPower4 = 4
    enuPatternPower5 = 5
    ''' <summary>
    ''' The aliases map onto the levels above: enuOne and enuPriceStrong are 1, Two to Four are 2 to
    ''' 4, enuFive, Five and enuPriceReversalWeak are 5, and enuPatternPower_NONE and Unknown are 0.
    ''' A test of power &gt; 0 picks out exactly the five numbered levels and excludes the
    ''' toolbar-defined -1.
    ''' </summary>
    enuFive = enuPatternPower5
    enuOne = enuPatternPower1
    enuPatternPower_NONE = enuPatternPowerOff
    enuPriceReversalWeak = enuPatternPower5
    enuPriceStrong = enuPatternPower1
    Five = enuPatternPower5
    Four = enuPatternPower4
    Three = enuPatternPower3
    Two = enuPatternPower2
    Unknown = enuPatternPowerOff
End Enum

<Guid("F5EAD0BD-B925-4EAF-8736-5E6FC6F36E3D")>
Public Enum enuPeriodicity

    enuPeriodInvalid = -100 '  OBSOLETE
    ''' <summary>
    ''' The bar types not built from time run from -7 to -1, one apart. A range check -7 &lt;= v
    ''' &lt;= -1 covers HeikinAshi through Volume and leaves out enuPeriodInvalid -100, which sits
    ''' far below them.
    ''' </summary>
    enuPeriodHeikinAshi = -7
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5
    enuPeriodKagi = -4
    enuPeriodThreeLineBreak = -3
    enuPeriodRange = -2 '  Volume Block
    enuPeriodVolume = -1
    ''' <summary>
    ''' Bar types not based on time are negative. Time-based ones count up from Ticks 0, with
    ''' Minutes 1 through Yearly 6. enuPeriodAll is 255, outside that run.
    ''' </summary>
    enuPeriodTicks = 0
    enuPeriodMinutes
    enuPeriodDaily
    enuPeriodWeekly
    enuPeriodMonthly
    enuPeriodQuarterly
    enuPeriodYearly
    ''' <summary>
    ''' enuPeriodAll is fixed at 255 (&amp;HFF), clear of the time-based run 0 to 6, and Custom 256
    ''' and enuPeriodicity_Calculated 257 follow it. A new time-based kind inserted after
    ''' enuPeriodYearly would take 7 without touching these fixed numbers.
    ''' </summary>
    enuPeriodAll = &HFF
    Custom = 256
    enuPeriodicity_Calculated = 257
    ''' <summary>
    ''' All later members are aliases. The "none" names (enuNone, Unknown, Undefined, N_A, pcNone
    ''' and others) equal enuPeriodInvalid -100, not 0, so they do not match a default-initialised
    ''' variable, whose 0 is enuPeriodTicks. Names that suggest other spans still reduce to the base
    ''' kinds: enuHour is Minutes 1, Intraday15Second is Ticks 0, and FourMonth and TwoMonth are
    ''' Monthly 4.
    ''' </summary>
    BarDaily = enuPeriodDaily
    Block5min = enuPeriodMinutes
    cnsNPClosingData = enuPeriodDaily
    Daily = enuPeriodDaily
    timeDaily = enuPeriodDaily
    DailykEODIntraday = enuPeriodDaily
    day = enuPeriodDaily
    Day1 = enuPeriodDaily
    DAY_ = enuPeriodDaily
    DAY_1 = enuPeriodDaily
    Days = enuPeriodDaily
    dbIntraday = enuPeriodMinutes
    dbSecI = enuPeriodTicks
    ebcMinute = enuPeriodMinutes
    ebcTick = enuPeriodTicks
    eDaily = enuPeriodDaily
    eEndOfDay = enuPeriodDaily
    eMinute = enuPeriodMinutes
    enuAnnual = enuPeriodYearly
    enuDaily = enuPeriodDaily
    enuDailyPeriodicity = enuPeriodDaily
    enuEOD = enuPeriodDaily
    enuFDS_CONTINUOUS = enuPeriodDaily
    enuHour = enuPeriodMinutes
    enuIntraday = enuPeriodMinutes
    enuMinute = enuPeriodMinutes
    enuMinutes = enuPeriodMinutes
    enuMonthly = enuPeriodMonthly
    enuNone = enuPeriodInvalid
    enuPeriodicity_Day = enuPeriodDaily
    enuPeriodicity_Minute = enuPeriodMinutes
    enuPeriodicity_NotDefined = enuPeriodInvalid
    enuPeriodicity_Quarter = enuPeriodQuarterly
    enuPeriodicity_Week = enuPeriodWeekly
    enuPeriodicity_Year = enuPeriodYearly
    enuPeriodicityDaily = enuPeriodDaily
    enuPeriodicityEOD = enuPeriodDaily
    enuPeriodicityIntraday = enuPeriodMinutes
    enuPeriodicityMinutes = enuPeriodMinutes
    enuPeriodicityTick = enuPeriodTicks
    enuPeriodicityUnknown = enuPeriodInvalid
    enuQuarterly = enuPeriodQuarterly
    enuTradingPeriodDaily = enuPeriodDaily
    enuUnknown = enuPeriodInvalid
    enuv0PeriodicityInvalid = enuPeriodInvalid
    enuWeekly = enuPeriodWeekly
    enuYearly = enuPeriodYearly
    ePeriodicityHour1 = enuPeriodMinutes
    FourMonth = enuPeriodMonthly
    HEIKINASHI = enuPeriodHeikinAshi
    Intraday = enuPeriodMinutes
    Intraday15Second = enuPeriodTicks
    KAGI = enuPeriodKagi
    lIntraday = enuPeriodMinutes
    MinMaxAuto = enuPeriodAll
    Minute = enuPeriodMinutes
    MINUTELY = enuPeriodMinutes
    Minutes = enuPeriodMinutes
    MONTHLY = enuPeriodMonthly
    mxdPeriodicityIntraday = enuPeriodMinutes
    N_A = enuPeriodInvalid
    nCI = enuPeriodInvalid
    NOT_SPECIFIED = enuPeriodInvalid
    NTB_BREAK_EVEN = enuPeriodHeikinAshi
    nWeekly = enuPeriodWeekly
    ONE_MIN = enuPeriodMinutes
    ONE_MINUTE = enuPeriodMinutes
    pcDay = enuPeriodDaily
    pcInvalid = enuPeriodInvalid
    pcMinute = enuPeriodMinutes
    pcNone = enuPeriodInvalid
    PER_DAILY = enuPeriodDaily
    PER_I = enuPeriodMinutes
    PERIOD_UNDEFINED = enuPeriodInvalid
    PERIODICITY_DAILY = enuPeriodDaily
    POINTANDFIGURE = enuPeriodPointAndFigure
    PRICEBREAK = enuPeriodThreeLineBreak
    ptInvalid = enuPeriodInvalid
    Quarterly = enuPeriodQuarterly
    RANGEBAR = enuPeriodRange
    RENKO = enuPeriodRenko
    ''' <summary>
    ''' The rig-prefixed aliases name each base kind exactly once: rigAll 255, rigNone -100, one
    ''' name for each of -7 to -1 (for example rigS is Volume -1 and rigKg is Kagi -4) and one for
    ''' each of 0 to 6 (rigO is Monthly 4). Custom 256 and Calculated 257 have no rig name.
    ''' </summary>
    rigAll = enuPeriodAll
    rigD = enuPeriodDaily
    rigF = enuPeriodPointAndFigure
    rigH = enuPeriodHeikinAshi
    rigKg = enuPeriodKagi
    rigL3B = enuPeriodThreeLineBreak
    rigM = enuPeriodMinutes
    rigNone = enuPeriodInvalid
    rigO = enuPeriodMonthly
    rigQ = enuPeriodQuarterly
    rigR = enuPeriodRange
    rigRK = enuPeriodRenko
    rigS = enuPeriodVolume
    rigT = enuPeriodTicks
    rigW = enuPeriodWeekly
    rigY = enuPeriodYearly
    SingleDay = enuPeriodDaily
    T_DAILY = enuPeriodDaily
    T_INTRADAY_MINUTE = enuPeriodMinutes
    T_INTRADAY_TICK = enuPeriodTicks
    T_UNDEF = enuPeriodInvalid
    T_WEEKLY = enuPeriodWeekly
    ThreeMonth = enuPeriodQuarterly
    Tick = enuPeriodTicks
    TR_DAILY = enuPeriodDaily
    TR_MONTHLY = enuPeriodMonthly
    TR_QUARTERLY = enuPeriodQuarterly
    TR_TICK = enuPeriodTicks
    TR_WEEKLY = enuPeriodWeekly
    TR_YEARLY = enuPeriodYearly
    TwoMonth = enuPeriodMonthly
    Unassigned = enuPeriodInvalid
    Undefined = enuPeriodInvalid
    Unknown = enuPeriodInvalid
    VOLUMEBASED = enuPeriodVolume
    Week = enuPeriodWeekly
    Weekly = enuPeriodWeekly
    Weekly_ = enuPeriodWeekly
    WeeklyPeriod = enuPeriodWeekly
    Yearly = enuPeriodYearly

End Enum
<Guid("ADEF3F05-B4A7-4A1B-A63A-64A38B3FA7BC")>
Public Enum enuPitchforkProp
    ''' <summary>
    ''' The values are explicit and consecutive from 0 to 9, so each one can index a ten-slot
    ''' property table. The three anchor points use Date1 to Date3 at 3 to 5 and Price1 to Price3 at
    ''' 6 to 8, so PriceN is always DateN + 3; for the second point, Date2 4 pairs with Price2 7.
    ''' </summary>
    enuLinePropLineWidth = 0
    enuLinePropLineColor = 1
    enuLinePropLinetyle = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropDate3 = 5
    enuLinePropPrice1 = 6
    enuLinePropPrice2 = 7
    enuLinePropPrice3 = 8
    enuLinePropTag = 9
End Enum

<Guid("0324786D-C998-4951-8B44-DE655EE2EECC")>
Public Enum enuPivotPointType
    ''' <summary>
    ''' enuPeak 0, enuValley 1 and enuAny 2. The default 0 is enuPeak, and H4 and L4 are plain
    ''' aliases of 0 and 1.
    ''' </summary>
    enuPeak
    enuValley
    enuAny
    H4 = enuPeak
    L4 = enuValley
End Enum

<Guid("E5F627C3-25DE-43DC-910F-C59BCF3A2E57")>
Public Enum enuPlaceOrderResult
    ''' <summary>
    ''' Only 0 stands for success. PendingSubmit 8, PendingCancel 9 and PreSubmitted 10 are neither
    ''' 0 nor among the codes 1 to 7, so a check of result &lt;&gt; enuPlaceOrderResultSuccess also
    ''' catches these pending states.
    ''' </summary>
    enuPlaceOrderResultSuccess = 0
    enuPlaceOrderResultUnknownError = 1
    enuPlaceOrderResultUnknownSymbol = 2
    enuPlaceOrderResultNotEnoughMoney = 3
    enuPlaceOrderResultInvalidOrder = 4
    enuPlaceOrderResultCantShort = 5
    enuPlaceOrderResultNotUpTick = 6
    enuPlaceOrderResultRejected = 7
    enuPlaceOrderResultPendingSubmit = 8
    enuPlaceOrderResultPendingCancel = 9
    enuPlaceOrderResultPreSubmitted = 10
End Enum
<Guid("75C71AA0-A2DB-4AC5-B11C-7CE501C6B1CE")>
Public Enum enuPlotScale
    ''' <summary>
    ''' Custom 0 is the default scale; Price 1 and Volume 2 follow implicitly.
    ''' </summary>
    enuPlotScaleCustom = 0
    enuPlotScalePrice
    enuPlotScaleVolume
End Enum

<Guid("D283C984-EADA-4F91-8CAA-81A83D89B216")>
Public Enum enuPlotType
    ''' <summary>
    ''' None 0 is the default, and the seven real plot types run from 1 to 7. A loop from
    ''' enuPlotTypeSystem to enuPlotTypeMeasurement visits each real type once and skips None,
    ''' whereas a loop from 0 to enuNumPlotTypes - 1 starts at None.
    ''' </summary>
    enuPlotTypeNone = 0
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement
    ''' <summary>
    ''' This is the count of the members above it (8), not a plot type. It has to stay last so that
    ''' it keeps equalling that count.
    ''' </summary>
    enuNumPlotTypes
    ''' <summary>
    ''' The aliases cover 1 to 7 but never None 0 or the count 8. Booleans and enuCustom both equal
    ''' Filter 3, and five names (EnumSystemPlot, enuPlotPane, enuPricePlot, ePlotSystem,
    ''' enuPCDSysPlotSignal) all equal System 1.
    ''' </summary>
    Booleans = enuPlotTypeFilter
    enuCustom = enuPlotTypeFilter
    EnumIndicatorPlot = enuPlotTypeIndicator
    EnumMeasurementPlot = enuPlotTypeMeasurement
    EnumPatternPlot = enuPlotTypePatterns
    EnumStopPlot = enuPlotTypeStops
    EnumSystemPlot = enuPlotTypeSystem
    enuPCDPatterns = enuPlotTypePatterns
    enuPlotPane = enuPlotTypeSystem
    enuPlotPattern = enuPlotTypePatterns
    enuPricePlot = enuPlotTypeSystem
    ePlotSystem = enuPlotTypeSystem
    enuPCDSysPlotSignal = enuPlotTypeSystem
    PlotTypeOrders = enuPlotTypeTradePlans
    tradePlans = enuPlotTypeTradePlans
End Enum

<Guid("C59241B6-7839-4AD3-ABCC-C76A691A9EC1")>
Public Enum enuPortSimCompareField
    enuNone = 0
    ''' <summary>
    ''' Alias of enuNone, so a loop that starts at enuStart also visits the empty field at 0.
    ''' </summary>
    enuStart = enuNone ' 0
    ''' <summary>
    ''' The fields count up from enuLongShort 1 to enuStrategy 16 with no gaps: Symbol 2, Exchange
    ''' 3, Advisor 4, then the back-test statistics from BTHR 5 to BTNumDaysInTrade 15.
    ''' </summary>
    enuLongShort
    enuSymbol
    enuExchange
    enuAdvisor
    enuBTHR
    enuBTAPR
    enuBTNumLongs
    enuBTNumShorts
    enuBTNumTrades
    enuBTNumProfitableLongs
    enuBTNumProfitableShorts
    enuBTNumProfitableTrades
    enuBTNetProfit
    enuBTAvgProfitPerTrade
    enuBTNumDaysInTrade
    enuStrategy
    ''' <summary>
    ''' Alias of the last field, enuStrategy, which is 16. A field appended after enuStrategy stays
    ''' outside enuStart..enuEnd until enuEnd is moved to it.
    ''' </summary>
    enuEnd = enuStrategy
    ''' <summary>
    ''' NUM_ENUM_VALUES 17 equals enuEnd + 1, the number of values from 0 to 16. It is a literal, so
    ''' it stays 17 if enuEnd is moved. The e-prefixed members start at 18, leaving 17 to this count
    ''' alone, and run to eTradeId 22, all outside enuStart..enuEnd.
    ''' </summary>
    NUM_ENUM_VALUES = 17
    eEntryPriority = 18
    eExit = 19
    eExitPriority = 20
    eOrderCounter = 21
    eTradeId = 22
    ''' <summary>
    ''' These aliases point only into 1 to 16. GainLoss equals enuBTNetProfit 13, AvgGainLossPercent
    ''' and MovingAverageDollarGain both equal enuBTAvgProfitPerTrade 14, and ProfitPercent equals
    ''' enuBTAPR 6.
    ''' </summary>
    AvgGainLossPercent = enuBTAvgProfitPerTrade
    enuADV = enuAdvisor
    enuBTHitRate = enuBTHR
    enuBTTotalDaysInTrade = enuBTNumDaysInTrade
    enuSignalDirection = enuLongShort
    GainLoss = enuBTNetProfit
    MovingAverageDollarGain = enuBTAvgProfitPerTrade
    ProfitPercent = enuBTAPR
End Enum

<Guid("90A53942-5FD8-4651-8919-71A7938EE7E1")>
Public Enum enuPositionUnit
    ''' <summary>
    ''' enuDollars 0 is the default unit and enuShares is 1; the aliases only rename these two
    ''' values.
    ''' </summary>
    enuDollars
    enuShares
    Dollar = enuDollars
    DOLLARS = enuDollars
    Shares = enuShares
End Enum

<Guid("0462FA97-3A44-4FCB-AAB5-9906A0A08527")>
Public Enum enuPrice
    ''' <summary>
    ''' No member is 0, so an unassigned enuPrice variable (default 0) is neither a price field nor
    ''' enuInvalid. Open through AdjustedClose run from 1 to 7.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    ''' <summary>
    ''' Volume 5 and OpenInterest 6 follow the four prices. A loop from enuOpen to enuClose (1 to 4)
    ''' therefore visits only prices, and a loop to enuOpenInterest (1 to 6) adds volume and open
    ''' interest but not AdjustedClose 7.
    ''' </summary>
    enuVolume
    enuOpenInterest
    enuAdjustedClose '' used only for saving data to DTS  (enuPrice vs idPrice have different meanings !!!)
    Close = enuClose
    High = enuHigh
    HighPrice = enuHigh
    lClose = enuClose
    lOpen = enuOpen
    Low = enuLow
    LowPrice = enuLow
    Open = enuOpen
    OpenInt = enuOpenInterest
    Volume = enuVolume
End Enum
<Guid("F4FB3418-0BD5-48AA-BCFF-C8E0E0CA6B79")>
Public Enum enuPriceUnit
    ''' <summary>
    ''' None 0 is the default unit. ATR 1, Percent 2, Points 3 and Pip 4 are the only other distinct
    ''' values, and every alias below resolves to one of these five numbers.
    ''' </summary>
    enuPriceUnitNone = 0
    enuPriceUnitATR = 1
    enuPriceUnitPercent = 2
    enuPriceUnitPoints = 3
    enuPriceUnitPip = 4
    ''' <summary>
    ''' The money and tick names all land on enuPriceUnitPoints 3: Dollars, Currency, FixedValue,
    ''' Price, Tick and TICKS are the same number, and only the Pip names equal 4. Code that
    ''' branches on the value therefore treats Tick and Dollars identically.
    ''' </summary>
    ABSOLUTE = enuPriceUnitPoints
    AbsoluteCurrencyValue = enuPriceUnitPoints
    ATR = enuPriceUnitATR
    ATRMultiple = enuPriceUnitATR
    ATRUnit = enuPriceUnitATR
    cndDollars = enuPriceUnitPoints
    Currency = enuPriceUnitPoints
    CurrencyPrice = enuPriceUnitPoints
    DOLLAR = enuPriceUnitPoints
    Dollars = enuPriceUnitPoints
    eDollars = enuPriceUnitPoints
    eDollarsPerShare = enuPriceUnitPoints
    EntryUnitsFixed = enuPriceUnitPoints
    enuATR = enuPriceUnitATR
    enuPercent = enuPriceUnitPercent
    enuPips = enuPriceUnitPip
    enuPoints = enuPriceUnitPoints
    enuPriceUnitPercentage = enuPriceUnitPercent
    enuPriceUnits = enuPriceUnitPoints
    ePercent = enuPriceUnitPercent
    eptATR = enuPriceUnitATR
    eptDollar = enuPriceUnitPoints
    eptPercent = enuPriceUnitPercent
    eptPIP = enuPriceUnitPip
    eUnitPrice = enuPriceUnitPoints
    FixedValue = enuPriceUnitPoints
    mcATR = enuPriceUnitATR
    mcPercent = enuPriceUnitPercent
    mcPIP = enuPriceUnitPip
    mcPoints = enuPriceUnitPoints
    MonetaryUnit = enuPriceUnitPoints
    mxdPriceUnitAmount = enuPriceUnitPoints
    NA = enuPriceUnitNone
    None = enuPriceUnitNone
    Pct = enuPriceUnitPercent
    Perc = enuPriceUnitPercent
    Percent = enuPriceUnitPercent
    Percentage = enuPriceUnitPercent
    PercentUnit = enuPriceUnitPercent
    Pip = enuPriceUnitPip
    Pips = enuPriceUnitPip
    PIPUnit = enuPriceUnitPip
    Point = enuPriceUnitPoints
    Points = enuPriceUnitPoints
    PointUnit = enuPriceUnitPoints
    PointValue = enuPriceUnitPoints
    Price = enuPriceUnitPoints
    PRICE_UNIT = enuPriceUnitPoints
    PRICE_UNIT_ATR_MULTIPLE = enuPriceUnitATR
    PRICE_UNIT_PERCENTAGE = enuPriceUnitPercent
    PRICE_UNIT_PIPS = enuPriceUnitPip
    PRICEVAL_PCNT = enuPriceUnitPercent
    PRICEVAL_PCNT_ATR = enuPriceUnitATR
    PRICEVAL_UNITS = enuPriceUnitPoints
    primePoint = enuPriceUnitPoints
    Pts = enuPriceUnitPoints
    puOption = enuPriceUnitPoints
    Tick = enuPriceUnitPoints
    TICKS = enuPriceUnitPoints
    UNDEFINED = enuPriceUnitNone
End Enum

<Guid("D0010726-4FFE-4605-B4F1-A2B2A50B205C")>
Public Enum enuPriority
    ''' <summary>
    ''' High is 0 and System is 3, so sorting by value puts High first.
    ''' </summary>
    enuPriorityHigh = 0
    ''' <summary>
    ''' Normal 1 and Low 2 sit between High and System, so Low is still numerically below System 3,
    ''' and an ascending sort by value gives High, Normal, Low, System.
    ''' </summary>
    enuPriorityNormal
    enuPriorityLow
    enuPrioritySystem
End Enum
<Guid("A31B1A94-34EF-4468-93BC-06AD4F2617C6")>
Public Enum enuProcessRequire
    ''' <summary>
    ''' None is 0, so a test with And can never find it; compare with = None instead.
    ''' </summary>
    None = 0
    NotInDataEvent = 1
    NotInAnalysisEvent = 2
    SameProfile = 4
    SameMode = 8
    ''' <summary>
    ''' 15 is 1 Or 2 Or 4 Or 8 only. The flags from 16 upward are never part of ALL and must be
    ''' Or-ed in separately.
    ''' </summary>
    ALL = 15
    AllowDuringExiting = 16
    ''' <summary>
    ''' Flags combine by Or. For example, ALL Or AllowOnlyOnce is 15 Or 32 = 47, and (47 And
    ''' SameMode) &lt;&gt; 0 is true because 47 contains the bit 8.
    ''' </summary>
    AllowOnlyOnce = 32
    EmptyCallstack = 64
    NoUserInteraction = 128
    AlwaysRunThroughTheQueue = 256
End Enum
<Guid("332820AD-6240-4063-A080-FDB3D2895C22")>
Public Enum enuProfileMode
    ''' <summary>
    ''' The default 0 is enuEOD, not enuInvalid.
    ''' </summary>
    enuInvalid = -1
    ''' <summary>
    ''' After enuInvalid the members count up from 0: enuEOD 0, enuRT 1, enuTest 2. The real-time
    ''' aliases (RealTime, RealTimeAuto, RealTimeVisibleChartsOnly, Runtime, gnREALTIME_PROFILE) are
    ''' all 1, so they cannot be told apart by value.
    ''' </summary>
    enuEOD
    enuRT
    enuTest
    Analysis = enuEOD
    EndOfDay = enuEOD
    enuEndOfDay = enuEOD
    enuTestMode = enuTest
    gnENDOFDAY_PROFILE = enuEOD
    gnREALTIME_PROFILE = enuRT
    gnTEST_PROFILE = enuTest
    PM_DEBUG_MODE = enuTest
    PROFILE_MODE_OLD = enuEOD
    RealTime = enuRT
    RealTimeAuto = enuRT
    RealTimeVisibleChartsOnly = enuRT
    Runtime = enuRT
End Enum

<Guid("4005C3B8-0223-4CA4-A4C3-2637A6C76757")>
Public Enum enuProfileType
    ''' <summary>
    ''' The default 0 is enuStocks, not enuInvalid.
    ''' </summary>
    enuInvalid = -1
    enuStocks
    enuFutures
    enuFunds
    ''' <summary>
    ''' OmniMarket is given 3 explicitly, the number that would follow enuFunds 2 anyway; UNDEFINED
    ''' maps to enuInvalid -1.
    ''' </summary>
    OmniMarket = 3
    Futures = enuFutures
    PROFILE_TYPE_FUND = enuFunds
    PROFILE_TYPE_FUTURES = enuFutures
    PROFILE_TYPE_STOCK = enuStocks
    UNDEFINED = enuInvalid
    USFunds = enuFunds
    USStocks = enuStocks
End Enum


<Guid("2DE9A083-EF8E-48C3-B400-D0F14F4662CF")>
Public Enum enuRTStartup
    ''' <summary>
    ''' enuAlways 0 is the default, followed by enuRTProfile 1 and enuManual 2.
    ''' </summary>
    enuAlways
    enuRTProfile
    enuManual
End Enum

<Guid("3BE90A7A-5553-4D27-9BF1-735FDC132F96")>
Public Enum enuRTStatistic
    ''' <summary>
    ''' Numbering starts at 1 and 0 has no name. BidTime (21) and AskTime (22) come last, so every
    ''' earlier statistic keeps its number.
    ''' </summary>
    enuRTOpen = 1
    ''' <summary>
    ''' The statistics are numbered in declaration order: High 2, Low 3, Last 4, PrevClose 5, Bid 6,
    ''' Ask 7, Volume 8, and so on up to BidIndicator 20. A table indexed directly by this enum
    ''' needs an upper bound of 22, and slot 0 matches no member.
    ''' </summary>
    enuRTHigh
    enuRTLow
    enuRTLast
    enuRTPrevClose
    enuRTBid
    enuRTAsk
    enuRTVolume
    enuRTOpenInt
    enuRTTradeSize
    enuRTBidSize
    enuRTAskSize
    enuRTBidExchange
    enuRTAskExchange
    enuRTTradeTime
    enuRT52WeekHigh
    enuRT52WeekLow
    enuRTNet
    enuRTNetPct
    enuRTBidIndicator
    ' added 20191101
    enuRTBidTime
    enuRTAskTime
End Enum
<Guid("4B1B6E4E-C7E7-4846-9345-E31843D00294")>
Public Enum enuRTStatusCode
    ''' <summary>
    ''' Success is 1, not 0. The default value 0 is enuRTNotInitialized.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized
    enuRTSuccess
    ''' <summary>
    ''' After Success 1 the codes run without gaps from ServerClosed 2 to Reconnecting 14. LogonOK 5
    ''' is a separate value from Success 1, so a check of = enuRTSuccess does not accept a LogonOK
    ''' result.
    ''' </summary>
    enuRTServerClosed
    enuRTLogoff
    enuRTLogonFailed
    enuRTLogonOK
    enuRTMaxConnectionsReached
    enuRTUserNotFound
    enuRTPasswordNotFound
    enuRTSymbolNotFound
    enuRTTimeout
    enuRTConnectFailed
    enuRTInitializePending
    enuRTDisconnected
    enuRTReconnecting
End Enum
<Guid("E91AEB2D-5582-46E7-B52E-B8ADAB45E4BB")>
Public Enum enuRecalcChart
    ''' <summary>
    ''' SystemPlot &amp;H1 and Refresh &amp;H2 are separate bits, so (v And enuRecalcChartRefresh)
    ''' &lt;&gt; 0 is true for both Refresh 2 and All 3.
    ''' </summary>
    enuRecalcChartSystemPlot = &H1
    enuRecalcChartRefresh = &H2
    ''' <summary>
    ''' 3 is SystemPlot 1 Or Refresh 2.
    ''' </summary>
    enuRecalcChartAll = &H3
End Enum
<Guid("5765410F-6647-4D06-AF51-8002E2B61189")>
Public Enum enuReleaseType
    ''' <summary>
    ''' Values rise in declaration order from ALPHARELEASE 0 to OFFICIALRELEASE 4, so a comparison
    ''' such as v &gt;= PRERELEASE selects 3 and 4 only. enuReleaseDevelopment is AUTOBUILD 2 and is
    ''' the only alias.
    ''' </summary>
    ALPHARELEASE
    BETARELEASE
    AUTOBUILD
    PRERELEASE
    OFFICIALRELEASE
    enuReleaseDevelopment = AUTOBUILD
End Enum
<Guid("FC657745-D74F-442D-90E1-56583BF32262")>
Public Enum enuReportTypes
    ''' <summary>
    ''' The base reports count from 0 to 21 with no gaps. The first six alternate between strategy
    ''' and symbol variants, so the strategy forms are 0, 2 and 4 and each symbol form is one
    ''' higher.
    ''' </summary>
    enuStrategyPerformanceDetail
    enuSymbolPerformanceDetail
    enuStrategyPerformanceSummary
    enuSymbolPerformanceSummary
    enuStrategyPortfolioSimulation
    enuSymbolPortfolioSimulation
    enuVoteLineSummary
    enuVoteLineReport
    enuSystemsSummary
    enuSystemsPerformance
    enuGARuleSummary
    enuPortfolioAccountSummary
    enuPortfolioOrdersPending
    enuPortfolioOpenPositions
    enuPortfolioClosedPositions
    enuPortfolioTransactionHistory
    enuPortfolioScheduleD
    enuPortfolioEquity
    enuTradeReport
    enuTradesStatsReport
    enuConsensusReport
    enuPatternReport
    ''' <summary>
    ''' The aliases reuse 0 to 21. PortfolioClosedPositionsDetail and
    ''' PortfolioClosedPositionsSummary both equal enuPortfolioClosedPositions 14, and
    ''' enuCrystalReport equals enuStrategyPerformanceSummary 2. enuPortfolioEquity 17 has no alias.
    ''' </summary>
    ConsensusReport = enuConsensusReport
    emAccount = enuPortfolioAccountSummary
    emClosedPositions = enuPortfolioClosedPositions
    emOpenOrders = enuPortfolioOrdersPending
    emOpenPositions = enuPortfolioOpenPositions
    emScheduleD = enuPortfolioScheduleD
    emTransaction = enuPortfolioTransactionHistory
    enuCrystalReport = enuStrategyPerformanceSummary
    enuPerformanceDetailReport = enuStrategyPerformanceDetail
    enuStrategyReport = enuStrategyPerformanceSummary
    GARuleSummary = enuGARuleSummary
    PatternReport = enuPatternReport
    PortfolioAccountSummary = enuPortfolioAccountSummary
    PortfolioClosedPositionsDetail = enuPortfolioClosedPositions
    PortfolioClosedPositionsSummary = enuPortfolioClosedPositions
    PortfolioOpenPositions = enuPortfolioOpenPositions
    PortfolioOrdersPending = enuPortfolioOrdersPending
    ScheduleD = enuPortfolioScheduleD
    StrategyPerformance = enuStrategyPerformanceDetail
    StrategyPerformanceSummary = enuStrategyPerformanceSummary
    StrategyPortfolioSimulation = enuStrategyPortfolioSimulation
    SymbolPerformance = enuSymbolPerformanceDetail
    SymbolPerformanceSummary = enuSymbolPerformanceSummary
    SymbolPortfolioSimulation = enuSymbolPortfolioSimulation
    SystemsPerformance = enuSystemsPerformance
    SystemsSummary = enuSystemsSummary
    TradeReport = enuTradeReport
    TradeStatistics = enuTradesStatsReport
    VOTELINE = enuVoteLineReport
    VOTELINE_SUMMARY = enuVoteLineSummary
    VoteLineReport = enuVoteLineReport
    VoteLineSummary = enuVoteLineSummary
End Enum
<Guid("DEBEE121-31FB-4F26-96E1-2FF9B4FB53E8")>
Public Enum enuScanList
    ''' <summary>
    ''' enuScanListAll 0 is the default list. SCAN_ACTIVE_LIST and SCAN_LAST_ACTIVE_LIST both equal
    ''' enuScanListCurrent 1, and enuScanListFocusList 4 has no alias.
    ''' </summary>
    enuScanListAll
    enuScanListCurrent
    enuScanListMySymbols
    enuScanListSpecific
    enuScanListFocusList
    SCAN_ACTIVE_LIST = enuScanListCurrent
    SCAN_LAST_ACTIVE_LIST = enuScanListCurrent
    SCAN_OMNI_SCANS = enuScanListAll
    SCAN_PRIMARY_LIST = enuScanListMySymbols
End Enum

<Guid("F030094E-5364-4C81-8AC4-965669014A34")>
Public Enum enuSeasonalityFloatingPeriod
    ''' <summary>
    ''' The members run from enuYearly 0 to enuDaily 4 in declaration order. The day-count aliases
    ''' pair a larger value with a smaller count: oneHundredEightyDaysOrMore 0, oneHundredTwentyDays
    ''' 1, fiftyDays 2, twentyDays 3, tenDays 4.
    ''' </summary>
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
    fiftyDays = enuMonthly
    oneHundredEightyDaysOrMore = enuYearly
    oneHundredTwentyDays = enuQuarterly
    tenDays = enuDaily
    twentyDays = enuWeekly
End Enum


<Guid("9E55D9FA-DDC4-44F4-96A7-0FC9C4A5D7C9")>
Public Enum enuSeasonalityPeriodicity
    ''' <summary>
    ''' This numbering differs from enuSeasonalityFloatingPeriod: enuSeasonalityQuarterly is 0 here
    ''' but enuQuarterly is 1 there, so a value cannot be passed between the two enums by number.
    ''' The eight kinds run from 0 to 7, and each has exactly one alias.
    ''' </summary>
    enuSeasonalityQuarterly
    enuSeasonalityMonthly
    enuSeasonalityWeekOfYear
    enuSeasonalityWeekOfQuarter
    enuSeasonalityDayOfMonth
    enuSeasonalityDayOfWeek
    enuSeasonalityHourOfWeek
    enuSeasonalityHourOfDay
    DayOfMonth = enuSeasonalityDayOfMonth
    DayOfWeek = enuSeasonalityDayOfWeek
    HourOfDay = enuSeasonalityHourOfDay
    HourOfWeek = enuSeasonalityHourOfWeek
    MonthOfYear = enuSeasonalityMonthly
    QuarterOfYear = enuSeasonalityQuarterly
    WeekOfQuarter = enuSeasonalityWeekOfQuarter
    WeekOfYear = enuSeasonalityWeekOfYear
End Enum
<Guid("7520C5E7-D014-448D-8391-3C7C24FD1741")>
Public Enum enuSectorPlacement
    ''' <summary>
    ''' enuAuto 0 is the default placement, followed by enuMaxRows 1 and enuMaxCols 2.
    ''' </summary>
    enuAuto
    enuMaxRows
    enuMaxCols
End Enum
<Guid("40F6D1C6-AD6A-4A93-B8C2-B2692E6C4E86")>
Public Enum enuService
    ''' <summary>
    ''' The three services are the single bits 1, 2 and 4. A set such as Quotes Or Historical is 5
    ''' and is tested per service with And.
    ''' </summary>
    enuServiceQuotes = &H1
    enuServiceIntraday = &H2
    enuServiceHistorical = &H4
    ''' <summary>
    ''' &amp;HFFFF sets all sixteen low bits. It covers Quotes, Intraday and Historical, plus any
    ''' later flag up to &amp;H8000.
    ''' </summary>
    enuServiceAll = &HFFFF
End Enum

<Guid("7C09D43B-FEC1-4B2F-95C3-E8AAAC4391E5")>
Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Both 0 is the default. SigLong 1 and SigShort 2 share numbers with enuSignalsLong and
    ''' enuSignalsShort, but Both 0 equals enuSignalsNone, so a numeric cast from this enum to
    ''' enuSignals turns Both into no signal.
    ''' </summary>
    Both
    SigLong
    SigShort
    BuyAndSell = Both
    BuyOnly = SigLong
    SellOnly = SigShort
End Enum
<Guid("4FE99F29-7723-4A99-BC44-1A0BD2767F9E")>
Public Enum enuSignals

    ''' <summary>
    ''' Each member is a distinct bit, so members can be Or-ed. The bits are not in name order:
    ''' PendingExit &amp;H800 sits below PendingLong &amp;H1000. The bits &amp;H8 to &amp;H100 and
    ''' &amp;H10000 to &amp;H8000000 are unassigned.
    ''' </summary>
    enuSignalsNone = &H0
    ''' <summary>
    ''' Testing one flag needs And, not equality. A value holding Long Or ReinforcingLong
    ''' (&amp;H201) fails v = enuSignalsLong but passes (v And enuSignalsLong) &lt;&gt; 0.
    ''' </summary>
    enuSignalsLong = &H1
    enuSignalsShort = &H2
    enuSignalsExit = &H4

    enuSignalsReinforcingLong = &H200
    enuSignalsReinforcingShort = &H400

    enuSignalsTradingLong = &H4000
    enuSignalsTradingShort = &H8000

    enuSignalsPendingLong = &H1000
    enuSignalsPendingShort = &H2000
    enuSignalsPendingExit = &H800

    ''' <summary>
    ''' PartialBuy &amp;H10000000 and PartialSell &amp;H20000000 are bits 28 and 29, still inside a
    ''' positive 32-bit Integer. Even with every flag set, the combination stays below
    ''' &amp;H40000000.
    ''' </summary>
    enuSignalsPartialBuy = &H10000000
    enuSignalsPartialSell = &H20000000
    ''' <summary>
    ''' Fulcrum holds the single bit &amp;H8 and is part of SignalsOnly. The member all refers to
    ''' SignalsOnly, which is declared further down, so all also evaluates to &amp;HF.
    ''' </summary>
    Fulcrum = &H8
    ''' <summary>
    ''' From here, every member except all and SignalsOnly is an alias of one single flag, never a
    ''' combination. The name does not decide the bit: ecsExitLong equals enuSignalsLong 1, and
    ''' enuXLong equals enuSignalsExit 4.
    ''' </summary>
    AdvisorBuy = enuSignalsLong
    AdvisorSell = enuSignalsShort
    all = SignalsOnly
    am_Long = enuSignalsLong
    am_Short = enuSignalsShort
    AvalancheDown = enuSignalsShort
    AvalancheUp = enuSignalsLong
    Bearish = enuSignalsShort
    Bearish_Crossover = enuSignalsShort
    Bought = enuSignalsLong
    Bullish = enuSignalsLong
    Bullish_Crossover = enuSignalsLong
    BUY = enuSignalsLong
    BuyAtMarket = enuSignalsLong
    BuyAtPrice = enuSignalsLong
    BuyAtStop = enuSignalsLong
    BuyInMarket = enuSignalsLong
    BuyOpen = enuSignalsLong
    BuySignal = enuSignalsLong
    BuyX = enuSignalsLong
    CandlePatternLong = enuSignalsLong
    CandlePatternShort = enuSignalsShort
    CrossesIndicatorValueDown = enuSignalsShort
    CrossesIndicatorValueUp = enuSignalsLong
    eBuy = enuSignalsLong
    eBuyAtClose = enuSignalsLong
    ecsExitLong = enuSignalsLong
    ecsExitShort = enuSignalsShort
    eEnterLong = enuSignalsLong
    eEnterShort = enuSignalsShort
    eExit = enuSignalsExit
    eLongEntry = enuSignalsLong
    EnterLongStop = enuSignalsLong
    EnterShortStop = enuSignalsShort
    enuBuySignal = enuSignalsLong
    enuExit = enuSignalsExit
    enuExitTriangle = enuSignalsExit
    enuFullLongLiquidation = enuSignalsExit
    enuFullShortLiquidation = enuSignalsExit
    eNULL = enuSignalsNone
    enuLong = enuSignalsLong
    enuNoSignal = enuSignalsNone
    enuPendingExit = enuSignalsPendingExit
    enuPendingLong = enuSignalsPendingLong
    enuPendingShort = enuSignalsPendingShort
    enuSellSignal = enuSignalsShort
    enuShort = enuSignalsShort
    enuShortSignal = enuSignalsShort
    enuXLong = enuSignalsExit
    enuXShort = enuSignalsExit
    eSell = enuSignalsShort
    eSellShortAtClose = enuSignalsShort
    eShort = enuSignalsShort
    eShortEntry = enuSignalsShort
    [Exit] = enuSignalsExit
    ExitShortSignal = enuSignalsShort
    eztSigArrowDot = enuSignalsExit
    eztSigArrowDown = enuSignalsShort
    eztSigArrowUp = enuSignalsLong
    eztSigBuyClose = enuSignalsLong
    eztSigBuyClose_WHT = enuSignalsLong
    eztSigNone = enuSignalsNone
    eztSigSellShort = enuSignalsShort
    eztSigSellShort_WHT = enuSignalsShort
    GetOutAtMarket = enuSignalsExit
    GOLONG = enuSignalsLong
    GOSHORT = enuSignalsShort
    InsBuy = enuSignalsLong
    InsSell = enuSignalsShort
    kBuy = enuSignalsLong
    kSell = enuSignalsShort
    [Long] = enuSignalsLong
    LONG_SIGNAL = enuSignalsLong
    LongEntry = enuSignalsLong
    LongSig = enuSignalsLong
    MAC_M_LONG = enuSignalsLong
    MAC_M_SHORT = enuSignalsShort
    nClose = enuSignalsExit
    nLongEntry = enuSignalsLong
    nNoSignal = enuSignalsNone
    None = enuSignalsNone
    NoSignal = enuSignalsNone
    nShortEntry = enuSignalsShort
    OT_SIG_LONG = enuSignalsLong
    OT_SIG_SHORT = enuSignalsShort
    OTL = enuSignalsLong
    OTU = enuSignalsShort
    PendingExit = enuSignalsPendingExit
    PendingLong = enuSignalsPendingLong
    PendingShort = enuSignalsPendingShort
    PositionLong = enuSignalsLong
    PositionShort = enuSignalsShort
    ReinforcedLong = enuSignalsReinforcingLong
    ReinforcedShort = enuSignalsReinforcingShort
    RTM7DN = enuSignalsShort
    RTM7UP = enuSignalsLong
    S_LONG = enuSignalsLong
    S_SHORT = enuSignalsShort
    SELL = enuSignalsShort
    SellAtMarket = enuSignalsShort
    SellAtStop = enuSignalsShort
    SellInMarket = enuSignalsShort
    SellShort = enuSignalsShort
    SellShortAtMarket = enuSignalsShort
    SellShortAtPrice = enuSignalsShort
    SellShortAtStop = enuSignalsShort
    SellShortOpen = enuSignalsShort
    SellShortSignal = enuSignalsShort
    SellShortX = enuSignalsShort
    SellSignal = enuSignalsShort
    [Short] = enuSignalsShort
    ShortEntry = enuSignalsShort
    ShortSig = enuSignalsShort
    SIG_BUY = enuSignalsLong
    SIG_CLOSE_ALL_POSITIONS = enuSignalsExit
    SIG_SELLSHORT = enuSignalsShort
    sigBuy = enuSignalsLong
    SIGNAL_LONG_OPEN = enuSignalsLong
    SIGNAL_SHORT_OPEN = enuSignalsShort
    ''' <summary>
    ''' SignalsOnly is 1 Or 2 Or 4 Or 8 = &amp;HF, a mask of the four low bits. v And SignalsOnly
    ''' keeps Long, Short, Exit and Fulcrum and drops the Reinforcing, Pending, Trading and Partial
    ''' bits. Example: Long Or ReinforcingLong Or PendingExit is &amp;HA01, and masking it leaves 1.
    ''' </summary>
    SignalsOnly = enuSignalsLong Or enuSignalsShort Or enuSignalsExit Or Fulcrum
    sigSell = enuSignalsShort
    Sold = enuSignalsShort
    STRongBUY = enuSignalsLong
    STRongSELL = enuSignalsShort
    TrendLong = enuSignalsLong
    TrendShort = enuSignalsShort
    TurnDown = enuSignalsShort
    TurnUp = enuSignalsLong
    VegB = enuSignalsLong
    VegS = enuSignalsShort

End Enum

<Guid("755869BC-0B22-48F6-ADB9-C8FC7A4E921C")>
Public Enum enuSimulationPeriod
    ''' <summary>
    ''' enuBackTest 0 is the default, and enuBoth 2 and its alias All come before enuDateRange 3.
    ''' enuTestPeriod numbers its back test 1 rather than 0, so values do not carry over between the
    ''' two enums.
    ''' </summary>
    enuBackTest
    enuForwardTest
    enuBoth
    enuDateRange
    All = enuBoth
End Enum

<Guid("179DB300-4E42-48AE-A052-2BE372E344D4")>
Public Enum enuSortType
    ''' <summary>
    ''' enuDataSingle 0, enuDataInteger 1 and enuDataString 2; the default 0 is enuDataSingle.
    ''' </summary>
    enuDataSingle
    enuDataInteger
    enuDataString
End Enum
''' <summary>
''' None 0 is the default. Each order-dependent operation has two members, A-then-B and B-then-A:
''' SubtractionAB 2 and SubtractionBA 3, DivisionAB 5 and DivisionBA 6.
''' </summary>
Public Enum enuSpreadOperation
    None = 0
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum

<Guid("970674DA-58D4-400C-ADFF-9F195C1AC595")>
Public Enum enuStops
    ''' <summary>
    ''' Every stop value is a multiple of 16, from 16 to 496, so the low four bits are always zero.
    ''' No member uses 160 to 208, 464 or 480.
    ''' </summary>
    enuStopReversing = 16
    enuStopSystemDefined = 32
    enuStopFixedLoss = 48
    enuStopLossPivot = 64
    enuStopInactivity = 80
    enuStopFixedProfit = 96
    enuStopProfitPivot = 112
    enuStopProfitTrail = 128
    enuStopBreakEven = 144
    enuStopTrailPivot = 224
    enuStopNextPivot = 240
    enuStopMovAvgXOver = 256
    enuStop2MovAvgXOver = 272
    enuStopOptionStrike = 288
    enuStopEights = 304
    enuStopUserDefined = 320
    enuStopNBar = 336
    enuStopTimeBoundary = 352
    enuStopOptionExpiration = 368
    enuStopPositionFixedLoss = 384
    enuStopPositionFixedProfit = 400
    enuStopPositionTrailing = 416
    enuStopTRADEPLAN = 432
    enuStopGENERATED = 448
    enuStopEndOfData = 496
    ''' <summary>
    ''' enuStopNone holds 0 even though it is declared last, so it is also the value of an
    ''' unassigned enuStops variable. Dividing any other stop by 16 gives 1 to 31; for example, 320
    ''' / 16 = 20 for enuStopUserDefined.
    ''' </summary>
    enuStopNone = 0
    ''' <summary>
    ''' The aliases repeat existing stop numbers only, so none fills an unused slot. Many names
    ''' equal enuStopUserDefined 320 (Asfi7, CTX1, KBSqueeze, Stop320 and others), and acrProfit,
    ''' VWAPBands and LOSS_SIGNAL equal enuStopFixedLoss 48.
    ''' </summary>
    acrProfit = enuStopFixedLoss
    Asfi7 = enuStopUserDefined
    BreakEvenStop = enuStopBreakEven
    CTX1 = enuStopUserDefined
    EightsExit = enuStopEights
    en2MACrossover = enuStop2MovAvgXOver
    ensTrailingProfit = enuStopProfitTrail
    enuBlockGenerated = enuStopGENERATED
    enuBreakEven = enuStopBreakEven
    enuExpiration = enuStopOptionExpiration
    enuInactivity = enuStopInactivity
    enuMACrossover = enuStopMovAvgXOver
    enuMovingAvg = enuStopMovAvgXOver
    enuNBars = enuStopNBar
    enuNBarStop = enuStopNBar
    enuNextPP = enuStopNextPivot
    enuPivotProfitTarget = enuStopProfitPivot
    enuPivotStopLoss = enuStopLossPivot
    enuPivotTrailing = enuStopTrailPivot
    enuPositionStrike = enuStopOptionStrike
    enuPosProfitTarget = enuStopPositionFixedProfit
    enuPosStopLoss = enuStopPositionFixedLoss
    enuPosTrailingStop = enuStopPositionTrailing
    enuProfitTarget = enuStopFixedProfit
    enuRuleOfEights = enuStopEights
    enuSig_X_All = enuStopReversing
    enuStopDefault = enuStopSystemDefined
    enuStopInTrade = enuStopEndOfData
    enuStopLoss = enuStopFixedLoss
    enuTime = enuStopTimeBoundary
    enuTradeplanGenerated = enuStopTRADEPLAN
    enuTrailingStop = enuStopProfitTrail
    enuUserDefined = enuStopUserDefined
    eSigNSP_BreakEvenStop = enuStopBreakEven
    eStpUser = enuStopUserDefined
    FIXED_PROFIT_STOP_SIGNAL_EXIT = enuStopFixedProfit
    FixedLossExit = enuStopFixedLoss
    FixedLossPivotPoint = enuStopLossPivot
    FixedProfit = enuStopFixedProfit
    ikHardStop = enuStopFixedLoss
    KBSqueeze = enuStopUserDefined
    LOSS_SIGNAL = enuStopFixedLoss
    MALoss = enuStop2MovAvgXOver
    mcExitStop = enuStopUserDefined
    None = enuStopNone
    PositionFixedLoss = enuStopPositionFixedLoss
    PositionFixedProfit = enuStopPositionFixedProfit
    PositionTrailingProfit = enuStopPositionTrailing
    PROFIT_TGT_VWAP_BAND = enuStopFixedProfit
    ProfitTarget = enuStopFixedProfit
    RelativeMinimum = enuStopUserDefined
    S_PCT_EX_L = enuStopFixedLoss
    sgMaxStrikeProfit = enuStopOptionStrike
    ss_Guppy_CBL = enuStopUserDefined
    StoNextPP = enuStopNextPivot
    Stop104_FixedProfitTarget = enuStopFixedProfit
    Stop320 = enuStopUserDefined
    STOP_SIGNAL1 = enuStopUserDefined
    StoPiPoPo = enuStopProfitPivot
    StopLevel = enuStopProfitTrail
    StoSMAPT = enuStopFixedProfit
    StoTimeBnd = enuStopTimeBoundary
    TimeWinProfit = enuStopProfitTrail
    TrailingPivotPoint = enuStopTrailPivot
    TrailingProfitStop = enuStopProfitTrail
    UserDefined = enuStopUserDefined
    VWAPBands = enuStopFixedLoss
End Enum
<Guid("A4EFA095-9B9D-410E-8765-C90E48A64FD5")>
Public Enum enuStrategyExitType
    ''' <summary>
    ''' enuAny 0 is the default here and in enuStrategyOptimizationType, but the other numbers
    ''' differ in meaning: 1 is enuMechanical here and enuNonOptimized there.
    ''' </summary>
    enuAny
    enuMechanical
    enuNextPivotPoint
End Enum
<Guid("B2DE048D-7148-47F7-8384-470FA778306E")>
Public Enum enuStrategyOptimizationType
    ''' <summary>
    ''' enuAny 0, enuNonOptimized 1, enuOptimized 2; there are no aliases.
    ''' </summary>
    enuAny
    enuNonOptimized
    enuOptimized
End Enum
Public Enum enuSymPairRatioMethod
    ''' <summary>
    ''' PriceRatio 0 is the default method, followed by BetaRatio 1, Division 2, ATRRatio 3 and
    ''' SDRRatio 4.
    ''' </summary>
    PriceRatio = 0
    BetaRatio
    Division
    ATRRatio
    SDRRatio
End Enum
<Guid("59E024BD-E847-4AE9-BE6F-BA4E2C274E32")>
Public Enum enuSymbolClass
    ''' <summary>
    ''' Bits are combined with Or. enuInvalid 0 means no bit is set.
    ''' </summary>
    enuInvalid = &H0
    ''' <summary>
    ''' The four flags are the bits 1, 2, 4 and 8. A symbol with ETF and Optionable set holds 4 Or 8
    ''' = 12 (&amp;HC), which matches no single member, so each flag must be tested with And.
    ''' </summary>
    enuDefault = &H1
    enuGroup = &H2
    enuETF = &H4
    enuOptionable = &H8
    ''' <summary>
    ''' Stock and SectorFund both equal enuDefault 1, while Fund, Parent and ETF equal enuETF 4.
    ''' Undefined and enuSymbolClassNone equal enuInvalid 0.
    ''' </summary>
    enuSymbolClassETF = enuETF
    enuSymbolClassGroup = enuGroup
    enuSymbolClassNone = enuInvalid
    ETF = enuETF
    Fund = enuETF
    Group = enuGroup
    Parent = enuETF
    SectorFund = enuDefault
    Stock = enuDefault
    Undefined = enuInvalid
End Enum
<Guid("347345DB-3985-49BB-9038-F1E9012F36DA")>
Public Enum enuSymbolCommand
    ''' <summary>
    ''' Each member is one bit and commands are Or-ed together. Bits marked not used still hold
    ''' their numbers.
    ''' </summary>
    enuSymbolOnlyProcessIfExistingAsChart = &H1 '   1
    enuInterpretSymbolAsCommand = &H2           '   2       not used anymore
    enuSymbolCopyDataFields = &H4               '   4
    enuSymbolDownloadDataOnDemand = &H8         '   8       not used anymore  this is now determined by user download preferences downloaddatafromserver
    enuSymbolDownloadDataForced = &H10          '  16
    enuSymbolAnalyze = &H20                     '  32
    enuSymbolRunStrategies = &H40               '  64       not used anymore
    enuSymbolRunPatterns = &H80                 ' 128       not used anymore
    ''' <summary>
    ''' The bits keep doubling past &amp;H80: ForceBT &amp;H100 (256), AsNeeded &amp;H200 (512),
    ''' CacheData &amp;H400 (1024), up to CalculateSystemColumns &amp;H8000 (32768). A request such
    ''' as Analyze Or CacheData is &amp;H20 Or &amp;H400 = &amp;H420.
    ''' </summary>
    enuSymbolAnalyzeForceBT = &H100
    enuSymbolAnalyzeAsNeeded = &H200
    enuSymbolCacheData = &H400
    enuSymbolCalculateIndicatorColumns = &H800
    enuSymbolCalculateEasyColumns = &H1000
    enuSymbolUpdateOptionChain = &H2000             ' get the option chain
    enuSymbolUpdateOptionModeledData = &H4000       ' run systems on the option chain
    enuSymbolCalculateSystemColumns = &H8000     ' should only be used if analyze is off
End Enum

<Guid("93A869C3-4E3A-4CB4-B1E3-D10725C337C2")>
Public Enum enuSymbolSource
    ''' <summary>
    ''' enuPortfolio 0 is the default source, followed by enuSymbolList 1 and enuSymbol 2.
    ''' </summary>
    enuPortfolio
    enuSymbolList
    enuSymbol
End Enum
<Guid("51C8F60A-7606-4A06-A0CF-8F174079FDDF")>
Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' The ten priorities are numbered 0 to 9 in declaration order. An ascending sort by value puts
    ''' enuPriorityChart 0 first and enuPriorityBulk 9 last.
    ''' </summary>
    enuPriorityChart
    enuPriorityManualTest
    enuPriorityTrain
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk
End Enum


<Guid("A2C88202-17EC-46C6-92BB-CEFECBCD00E9")>
Public Enum enuSymbolType
    ''' <summary>
    ''' The default 0 is enuSymbolTypeNotSet. Invalid is the separate value -1.
    ''' </summary>
    enuSymbolTypeInvalid = -1
    ''' <summary>
    ''' After the two special values, the concrete types count up from Stock 1 to OptionableEquityV2
    ''' 14. Bond 15 through OptionStrip 21 continue that run with explicit numbers, so cALLTYPES 16
    ''' sits among them rather than at the end.
    ''' </summary>
    enuSymbolTypeNotSet
    enuSymbolTypeStock
    enuSymbolTypeGroup
    enuSymbolTypeIndex
    enuSymbolTypeStockSpread
    enuSymbolTypeCommodity
    enuSymbolTypeFuture
    enuSymbolTypeFutureSpread
    enuSymbolTypeFund
    enuSymbolTypeComposite
    enuSymbolTypeOption
    enuSymbolTypeForex
    enuSymbolTypeForexBase
    enuSymbolTypeOptionableEquity
    enuSymbolTypeOptionableEquityV2
    Bond = 15
    cALLTYPES = 16
    CFD = 17
    DirectInvestment = 18
    enuEconomicReport = 19
    enuSwap = 20
    OptionStrip = 21
    ''' <summary>
    ''' The aliases are grouped by value. For example, Warrant, DERIVATIVE_WARRANT and IndexOption
    ''' all equal enuSymbolTypeOption 10, and enuSymbolTypeFundamental and SYMT_FUNDAMENTAL equal
    ''' enuEconomicReport 19.
    ''' </summary>
    apForex = enuSymbolTypeForex
    Basket = enuSymbolTypeComposite
    CalculatedIndex = enuSymbolTypeIndex
    CalculatedSeries = enuSymbolTypeComposite
    CashFuture = enuSymbolTypeFuture
    CashIndex = enuSymbolTypeIndex
    cASSETTYPES = cALLTYPES
    cCurrency = enuSymbolTypeForex
    CEF = enuSymbolTypeFund
    CFDCommodities = enuSymbolTypeCommodity
    cForex = enuSymbolTypeForex
    cFutures = enuSymbolTypeFuture
    Commodity = enuSymbolTypeCommodity
    COMMON_STOCK = enuSymbolTypeStock
    Composite = enuSymbolTypeComposite
    ContinuationContract = enuSymbolTypeFuture
    Continuous = enuSymbolTypeFuture
    cOption = enuSymbolTypeOption
    CSH = enuSymbolTypeCommodity
    cST_Currency = enuSymbolTypeForex
    cST_Future = enuSymbolTypeFuture
    cST_Option = enuSymbolTypeOption
    CURRENCIES = enuSymbolTypeForex
    Currency = enuSymbolTypeForex
    CurrencyCrossRate = enuSymbolTypeForex
    CurrencyPair = enuSymbolTypeForex
    DERIVATIVE_OPTION = enuSymbolTypeOption
    DERIVATIVE_WARRANT = enuSymbolTypeOption
    eForex = enuSymbolTypeForex
    eFuture = enuSymbolTypeFuture
    enuAllSymbols = cALLTYPES
    enuAllSymbolTypes = cALLTYPES
    enuBond = Bond
    enuBondFuture = enuSymbolTypeFuture
    enuCommodity = enuSymbolTypeCommodity
    enuConstGroup = enuSymbolTypeGroup
    enuContinuousFutureType = enuSymbolTypeFuture
    enuContinuousGroup = enuSymbolTypeGroup
    enuConvertible = Bond
    enuCurrency = enuSymbolTypeForex
    enuCustom = cALLTYPES
    enuCustomGroup = enuSymbolTypeGroup
    enuDJIndex = enuSymbolTypeIndex
    enuEqty = enuSymbolTypeStock
    enuEquitiesOption = enuSymbolTypeOption
    enuEquity = enuSymbolTypeStock
    enuEquity_Eu = enuSymbolTypeStock
    enuEquity_Int = enuSymbolTypeStock
    enuEquity_US = enuSymbolTypeStock
    enuETF = enuSymbolTypeFund
    enuEuroFutures = enuSymbolTypeFuture
    enuEuroTraded = enuSymbolTypeStock
    enuFocus = enuSymbolTypeIndex
    enuForeign = enuSymbolTypeStock
    enuForeignExchange = enuSymbolTypeForex
    enuForex = enuSymbolTypeForex
    enuForexType = enuSymbolTypeForex
    enuFrax = enuSymbolTypeStock
    enuFund = enuSymbolTypeFund
    enuFundType = enuSymbolTypeFund
    enuFutsTemp = enuSymbolTypeFuture
    enuFuture = enuSymbolTypeFuture
    enuFutures = enuSymbolTypeFuture
    enuFutureType = enuSymbolTypeFuture
    enuGroup = enuSymbolTypeGroup
    enuIndex = enuSymbolTypeIndex
    enuIndexType = enuSymbolTypeIndex
    enuInvalid = enuSymbolTypeInvalid
    enuJapanFutures = enuSymbolTypeFuture
    enuJapanTraded = enuSymbolTypeStock
    ''' <summary>
    ''' enuKondor is set to 21, the same number as OptionStrip, so the two names are one value at
    ''' run time. enuLKondor 22 is the highest value any member holds.
    ''' </summary>
    enuKondor = 21
    enuLKondor = 22
    eNull = enuSymbolTypeNotSet
    enuMGStockNumber = enuSymbolTypeStock
    enuMutualFunds = enuSymbolTypeFund
    enuNasdaq = enuSymbolTypeStock
    enuOption = enuSymbolTypeOption
    enuOptionable = enuSymbolTypeOptionableEquity
    enuOptionableType = enuSymbolTypeOptionableEquity
    enuOptionableTypeV2 = enuSymbolTypeOptionableEquityV2
    enuOptionableV2 = enuSymbolTypeOptionableEquityV2
    enuOptionsV2 = enuSymbolTypeOptionableEquityV2
    enuOptionType = enuSymbolTypeOption
    enuOTC_Bond = Bond
    enuOTC_Currency = enuSymbolTypeForex
    enuOTC_Fund = enuSymbolTypeFund
    enuPreferredStock = enuSymbolTypeStock
    enuPrimateFuture = enuSymbolTypeFuture
    enuQuoteGroup = enuSymbolTypeGroup
    enuSector = enuSymbolTypeIndex
    enuSpread = enuSymbolTypeStockSpread
    enuSpreadOption = enuSymbolTypeOption
    enuStock = enuSymbolTypeStock
    enuStockIndex = enuSymbolTypeIndex
    enuStocks = enuSymbolTypeStock
    enuStockType = enuSymbolTypeStock
    enuSymbolMG = enuSymbolTypeGroup
    enuSymbolType_FutureContract = enuSymbolTypeFuture
    enuSymbolType_OptionContract = enuSymbolTypeOption
    enuSymbolTypeActive = enuSymbolTypeStock
    enuSymbolTypeAll = cALLTYPES
    enuSymbolTypeCDIC = enuSymbolTypeIndex
    enuSymbolTypeFundamental = enuEconomicReport
    enuSymbolTypeFutures = enuSymbolTypeFuture
    enuSymbolTypeIntOption = enuSymbolTypeOption
    enuSymbolTypeMutualFund = enuSymbolTypeFund
    enuSymbolTypeMutualFundPlusOptions = enuSymbolTypeOptionableEquity
    enuSymbolTypeOpt = enuSymbolTypeOption
    enuSymbolTypeUS = enuSymbolTypeStock
    enuSymOption = enuSymbolTypeOption
    enuSymTypSymbol_NOT_SET = enuSymbolTypeNotSet
    enuTicker = enuSymbolTypeStock
    enuTicket = enuSymbolTypeStock
    enuTreasury = Bond
    enuTrueIndex = enuSymbolTypeIndex
    enuUndefined = enuSymbolTypeNotSet
    enuUnknown = enuSymbolTypeInvalid
    enuUSTraded = enuSymbolTypeStock
    eOption = enuSymbolTypeOption
    epcStock = enuSymbolTypeStock
    Equity = enuSymbolTypeStock
    eSMARKET_BREADTH = enuSymbolTypeIndex
    eSpread = enuSymbolTypeStockSpread
    eStock = enuSymbolTypeStock
    eSymForex = enuSymbolTypeForex
    eSymFutures = enuSymbolTypeFuture
    eSymStock = enuSymbolTypeStock
    ETF = enuSymbolTypeFund
    eUnknown = enuSymbolTypeInvalid
    ExternalStock = enuSymbolTypeStock
    Forex = enuSymbolTypeForex
    FST = enuSymbolTypeStock
    FTImportStock = enuSymbolTypeStock
    Fund = enuSymbolTypeFund
    FUT = enuSymbolTypeFuture
    Future = enuSymbolTypeFuture
    FutureCash = enuSymbolTypeFuture
    FutureContinuation = enuSymbolTypeFuture
    FutureContract = enuSymbolTypeFuture
    FutureEquity = enuSymbolTypeFuture
    FutureInd = enuSymbolTypeFuture
    Futures = enuSymbolTypeFuture
    FuturesIM = enuSymbolTypeFuture
    FX = enuSymbolTypeForex
    FXSpot = enuSymbolTypeForex
    giCOMMON_DATABASE = cALLTYPES
    giFUND = enuSymbolTypeFund
    giFUTURE = enuSymbolTypeFuture
    giINDEX = enuSymbolTypeIndex
    gnFUND = enuSymbolTypeFund
    gnFUTURE = enuSymbolTypeFuture
    gnSTOCK = enuSymbolTypeStock
    gnuContinuousContract = enuSymbolTypeFuture
    gnuFutures = enuSymbolTypeFuture
    gr_Benchmarks = enuSymbolTypeIndex
    gr_CBOE = enuSymbolTypeGroup
    gr_Funds = enuSymbolTypeFund
    gr_Indices = enuSymbolTypeIndex
    gr_NASDAQ = enuSymbolTypeGroup
    gr_NYSE = enuSymbolTypeStock
    Group1 = enuSymbolTypeGroup
    Index = enuSymbolTypeIndex
    IndexOption = enuSymbolTypeOption
    INDEXSYMBOL = enuSymbolTypeIndex
    Indices = enuSymbolTypeIndex
    Industry = enuSymbolTypeGroup
    ING = enuSymbolTypeIndex
    kBonds = Bond
    kBonds_Con = Bond
    kCDS = enuSwap
    kCfd = CFD
    kDWCfd = CFD
    kEquityOption = enuSymbolTypeOption
    kETF = enuSymbolTypeFund
    kETFL = enuSymbolTypeFund
    kETFS = enuSymbolTypeFund
    kETN = enuSymbolTypeFund
    kFutures = enuSymbolTypeFuture
    kInterestRate = Bond
    knSymTypeCommodity = enuSymbolTypeCommodity
    knSymTypeCompositeIndicator = enuSymbolTypeComposite
    knSymTypeForex = enuSymbolTypeForex
    knSymTypeFund = enuSymbolTypeFund
    knSymTypeFuture = enuSymbolTypeFuture
    knSymTypeFutureSpread = enuSymbolTypeFutureSpread
    knSymTypeIndex = enuSymbolTypeIndex
    knSymTypeIndt = enuSymbolTypeGroup
    knSymTypeInvalid = enuSymbolTypeInvalid
    knSymTypeOption = enuSymbolTypeOption
    knSymtypeSpreadStock = enuSymbolTypeStockSpread
    knSymTypeStock = enuSymbolTypeStock
    kOption = enuSymbolTypeOption
    kOptionStrip = OptionStrip
    kSpotFX = enuSymbolTypeForex
    kStock = enuSymbolTypeStock
    mcForexQuantities = enuSymbolTypeForex
    MTF = enuSymbolTypeFund
    Mutual_Fund = enuSymbolTypeFund
    MutualFund = enuSymbolTypeFund
    MutualFundStock = enuSymbolTypeFund
    mxdSymbolTypeGroup = enuSymbolTypeGroup
    mxdSymbolTypeIndex = enuSymbolTypeIndex
    nINDICES = enuSymbolTypeIndex
    Notes_Receivable = Bond
    NOV = enuSymbolTypeStock
    nsSymIndex = enuSymbolTypeIndex
    nsSymIndGroup = enuSymbolTypeGroup
    nsSymMutual = enuSymbolTypeFund
    nsSymStock = enuSymbolTypeStock
    nstFut = enuSymbolTypeFuture
    nstIndex = enuSymbolTypeIndex
    NSUnknown = enuSymbolTypeInvalid
    Opt = enuSymbolTypeOption
    [Option] = enuSymbolTypeOption
    Option_ = enuSymbolTypeOption
    Option_ContractIndex = enuSymbolTypeOption
    Option_on_a_future = enuSymbolTypeOption
    Optionable = enuSymbolTypeOptionableEquity
    OptionableSymbol = enuSymbolTypeOptionableEquity
    OptionableSymbol2 = enuSymbolTypeOptionableEquityV2
    OptionEquity = enuSymbolTypeOptionableEquity
    Options = enuSymbolTypeOption
    OptionSymbol = enuSymbolTypeOption
    OptionType = enuSymbolTypeOption
    OT_ALLSYMBOLS = cALLTYPES
    OT_FUTURE = enuSymbolTypeFuture
    OT_MARKETINDEX = enuSymbolTypeIndex
    OT_MUTUALFUND = enuSymbolTypeFund
    OT_OPTION = enuSymbolTypeOption
    OT_STOCK = enuSymbolTypeStock
    PairTrader = enuSymbolTypeStockSpread
    RatioSpread = enuSymbolTypeStockSpread
    SCANNABLE = enuSymbolTypeStock
    secOption = enuSymbolTypeOption
    secStock = enuSymbolTypeStock
    Security = enuSymbolTypeStock
    Spread = enuSymbolTypeStockSpread
    SpreadStock = enuSymbolTypeStockSpread
    ssContract = enuSymbolTypeOption
    ST_EQUITY = enuSymbolTypeStock
    Statgroup = enuSymbolTypeGroup
    stBasketOrSpread = enuSymbolTypeStockSpread
    stContinuous = enuSymbolTypeFuture
    STK = enuSymbolTypeStock
    STOCK = enuSymbolTypeStock
    StockCustom = enuSymbolTypeStock
    StockIndex = enuSymbolTypeIndex
    StockOption = enuSymbolTypeOption
    StockQuote = enuSymbolTypeStock
    Stocks = enuSymbolTypeStock
    STOCKSYMBOL = enuSymbolTypeStock
    stockTicks = enuSymbolTypeStock
    stOption = enuSymbolTypeOption
    stPortfolio = enuSymbolTypeComposite
    Symbol = cALLTYPES
    SYMBOL_CFD = CFD
    SYMBOL_FOREX = enuSymbolTypeForex
    SYMBOL_FUTURES = enuSymbolTypeFuture
    SYMBOL_INDEX = enuSymbolTypeIndex
    SYMBOL_NONE = enuSymbolTypeNotSet
    SYMBOL_STOCK = enuSymbolTypeStock
    SYMBOL_TYPE_FX = enuSymbolTypeForex
    SymForex = enuSymbolTypeForex
    SymFuture = enuSymbolTypeFuture
    SYMT_CURRENCY = enuSymbolTypeForex
    SYMT_ETF = enuSymbolTypeFund
    SYMT_FUND = enuSymbolTypeFund
    SYMT_FUNDAMENTAL = enuEconomicReport
    SYMT_STOCK = enuSymbolTypeStock
    SyntheticFuture = enuSymbolTypeFuture
    Tbill = Bond
    tpString = enuSymbolTypeStock
    TSFund = enuSymbolTypeFund
    Undefined = enuSymbolTypeNotSet
    Unknown = enuSymbolTypeInvalid
    Unspecified = enuSymbolTypeNotSet
    Warrant = enuSymbolTypeOption
End Enum
<Guid("25DF99FE-FF1F-4A72-9296-D59C0BA3020F")>
Public Enum enuSystemClass
    ''' <summary>
    ''' Oscillator 0 is both the first class and the default, and most aliases below also equal 0,
    ''' among them NONE, Volume and Futures. The remaining aliases map to MovingAverage 1, Trend 2,
    ''' Pattern 3 or Divergence 4.
    ''' </summary>
    enuSystemClassOscillator
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
    Advanced = enuSystemClassOscillator
    AlphaNew = enuSystemClassOscillator
    am_CandlePattern = enuSystemClassPattern
    BothDirections = enuSystemClassOscillator
    BREAK = enuSystemClassTrend
    BreakOut = enuSystemClassTrend
    Candle = enuSystemClassPattern
    CandlePattern = enuSystemClassPattern
    Channel = enuSystemClassTrend
    CLASS_STOP_AND_REVERSE = enuSystemClassTrend
    COUNTER_TREND = enuSystemClassTrend
    CounterTrend = enuSystemClassTrend
    Crossover = enuSystemClassMovingAverage
    customNS = enuSystemClassOscillator
    CustomPatterns = enuSystemClassPattern
    CYCLE = enuSystemClassOscillator
    CyclicOld = enuSystemClassOscillator
    DEBIT = enuSystemClassOscillator
    Directional = enuSystemClassTrend
    Divergence = enuSystemClassDivergence
    DLL = enuSystemClassOscillator
    eComplex = enuSystemClassOscillator
    ecsTwoSidedSystem = enuSystemClassOscillator
    eLongTerm = enuSystemClassOscillator
    EndSystem = enuSystemClassOscillator
    enuMoneyManagementClass = enuSystemClassOscillator
    enuRegular = enuSystemClassOscillator
    enuSMALine = enuSystemClassMovingAverage
    ePatterns = enuSystemClassPattern
    ePATUnknown = enuSystemClassPattern
    Futures = enuSystemClassOscillator
    gcPatternSystem = enuSystemClassPattern
    General = enuSystemClassOscillator
    GRAPHICAL_REPRESENT = enuSystemClassPattern
    HybridSystem = enuSystemClassOscillator
    INDICATOR = enuSystemClassOscillator
    kIndicator = enuSystemClassOscillator
    kOscillator = enuSystemClassOscillator
    kTrendLine = enuSystemClassTrend
    [Long] = enuSystemClassOscillator
    LongShortClass = enuSystemClassOscillator
    Momentum = enuSystemClassOscillator
    MOMENTUM_OSC = enuSystemClassOscillator
    nclsDIRECTIONAL = enuSystemClassTrend
    nclsTRENDING = enuSystemClassTrend
    NONE = enuSystemClassOscillator
    Normal = enuSystemClassOscillator
    NumericalSystem = enuSystemClassOscillator
    Oscillator = enuSystemClassOscillator
    Overlay = enuSystemClassMovingAverage
    PATTERN = enuSystemClassPattern
    Peakbreeder = enuSystemClassPattern
    Position = enuSystemClassOscillator
    PRICE_CHAN_DEPEND = enuSystemClassTrend
    PriceAndVolume = enuSystemClassOscillator
    RawAndDerivative = enuSystemClassOscillator
    Reversal = enuSystemClassTrend
    ReversalBreakaway = enuSystemClassTrend
    Rule = enuSystemClassOscillator
    scBoth = enuSystemClassOscillator
    scPattern = enuSystemClassPattern
    SignalGenerator = enuSystemClassOscillator
    SR = enuSystemClassTrend
    Standalone = enuSystemClassOscillator
    Standard = enuSystemClassOscillator
    Stop_and_Go = enuSystemClassTrend
    Strategy = enuSystemClassOscillator
    SWING = enuSystemClassTrend
    sysPlotting = enuSystemClassOscillator
    System2 = enuSystemClassOscillator
    SystemWBounds = enuSystemClassTrend
    Technical = enuSystemClassOscillator
    TimingSystem = enuSystemClassOscillator
    TRADING = enuSystemClassOscillator
    Trend = enuSystemClassTrend
    TREND_FOL_LONG_SHORT = enuSystemClassTrend
    TREND_FOLLOW = enuSystemClassTrend
    TREND_REVERSAL_SYSTEM = enuSystemClassTrend
    TrendFollowing = enuSystemClassTrend
    Trending = enuSystemClassTrend
    TrendSystem = enuSystemClassTrend
    Valley = enuSystemClassPattern
    Volume = enuSystemClassOscillator
    VolumeBO = enuSystemClassOscillator
    VolumeSystem = enuSystemClassOscillator
    Wave = enuSystemClassOscillator
    Woodies = enuSystemClassOscillator
End Enum
<Guid("0018DBB0-FE4D-4731-B4D0-1624F4DC0A3A")>
Public Enum enuSystemPalette
    ''' <summary>
    ''' Seven palette entries are numbered 0 to 6 in declaration order; enuSystemPaletteGreen 0 is
    ''' the default.
    ''' </summary>
    enuSystemPaletteGreen
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum
<Guid("38F54F82-53B7-4AA0-8916-26880D868E25")>
Public Enum enuSystemPlotType
    ''' <summary>
    ''' Full is 0, Annotation 1 and Both 2. These are not flags, since Full Or Annotation gives 1,
    ''' not Both.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum
<Guid("67B10132-F053-4857-B970-4BF8CEF8A7BE")>
Public Enum enuSystemSignalsMethod
    ''' <summary>
    ''' OFF 0 is the default, followed in order by ANY 1, ALL 2 and PERCENT 3.
    ''' </summary>
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum

<Guid("BBF25B42-92BF-4526-92C9-E2DDB820BB9F")>
Public Enum enuTargetMethod
    ''' <summary>
    ''' enuTargetFibonacci 0 is the default method, followed by Tirone 1, enuTargeFibExtensions 2
    ''' and Custom 3.
    ''' </summary>
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum

<Guid("5F2CB996-FE7E-4F07-9B75-DF868ECB87C7")>
Public Enum enuTargetMode
    ''' <summary>
    ''' enuNone 0 is the default, followed by enuLong 1, enuShort 2 and enuAuto 3.
    ''' </summary>
    enuNone
    enuLong
    enuShort
    enuAuto
End Enum
<Guid("10DAEB0C-9ED6-425C-963B-2671326C65EE")>
Public Enum enuTerm
    ''' <summary>
    ''' The default 0 is enuTermShort, not enuTermNone.
    ''' </summary>
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium
    enuTermLong
    ''' <summary>
    ''' ALL_TERMS is 3, one past enuTermLong 2. A loop from enuTermShort to enuTermLong (0 to 2)
    ''' therefore covers each single term and excludes both ALL_TERMS and enuTermNone -1.
    ''' </summary>
    ALL_TERMS = 3
    ''' <summary>
    ''' Many aliases, among them Active, Bars, Close, Daily, Futures and NAV, equal enuTermNone -1.
    ''' eVeryShort and Term0 equal enuTermShort 0, and Maximum equals enuTermLong 2.
    ''' </summary>
    Active = enuTermNone
    Bars = enuTermNone
    Close = enuTermNone
    CUSTOM = enuTermNone
    Daily = enuTermNone
    ecsTermEntry = enuTermNone
    eLong = enuTermLong
    eMedium = enuTermMedium
    enuDailyTerm = enuTermNone
    enuIntermediateZone = enuTermMedium
    enuLong = enuTermLong
    enuLongTerm = enuTermLong
    enuLongZone = enuTermLong
    enuLT = enuTermLong
    enuMedium = enuTermMedium
    enuMediumTerm = enuTermMedium
    enuMT = enuTermMedium
    enuNone = enuTermNone
    enuShort = enuTermShort
    enuShortTerm = enuTermShort
    enuShortZone = enuTermShort
    enuST = enuTermShort
    enuTermIntermediate = enuTermMedium
    enuTermMed = enuTermMedium
    eShort = enuTermShort
    eVeryShort = enuTermShort
    Futures = enuTermNone
    Intermediate = enuTermMedium
    kLong = enuTermLong
    kMedium = enuTermMedium
    kShort = enuTermShort
    [Long] = enuTermLong
    LONG_TERM = enuTermLong
    LongTerm = enuTermLong
    LTerm = enuTermLong
    LTP = enuTermLong
    Maximum = enuTermLong
    Medium = enuTermMedium
    MEDIUM_TERM = enuTermMedium
    MediumTerm = enuTermMedium
    NAV = enuTermNone
    nIntermediate = enuTermMedium
    nLongTerm = enuTermLong
    None = enuTermNone
    Not_Applicable = enuTermNone
    NotDefined_Term = enuTermNone
    nShort = enuTermShort
    Null = enuTermNone
    [Short] = enuTermShort
    SHORT_TERM = enuTermShort
    ShortTerm = enuTermShort
    STP = enuTermShort
    Term0 = enuTermShort
    Term1 = enuTermMedium
    Term2 = enuTermLong
    tLong = enuTermLong
    tMedium = enuTermMedium
    tNone = enuTermNone
    tShort = enuTermShort
    TT_EXIT = enuTermNone
End Enum
<Guid("157A9D06-D80B-423E-B4BA-652C8B7BC6D7")>
Public Enum enuTestPeriod As Byte
    ''' <summary>
    ''' The underlying type is Byte, so every member must lie between 0 and 255 and none can be
    ''' negative. enuNotSet 0 is the default and is distinct from enuNone 3.
    ''' </summary>
    enuNotSet = 0
    enuBackTest
    enuForwardTest
    enuNone
    ''' <summary>
    ''' ebcAllPeriods 4 and SIMULATION 5 continue the run past enuNone 3 with explicit values; the
    ''' aliases after them only rename BackTest 1 and ForwardTest 2.
    ''' </summary>
    ebcAllPeriods = 4
    SIMULATION = 5
    BACK_TEST = enuBackTest
    BACKTEST = enuBackTest
    BT = enuBackTest
    enuBestTest = enuBackTest
    FORWARD_TEST = enuForwardTest
    FORWARDTEST = enuForwardTest
    FT = enuForwardTest
End Enum
<Guid("480DF394-2EAB-4D91-A218-E703736A504D")>
Public Enum enuTestPeriodType
    ''' <summary>
    ''' Floating 0 is the default type, and Fixed is 1.
    ''' </summary>
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum
<Guid("8F1E1712-A460-419C-B545-C91850C94015")>
Public Enum enuTextAlign
    ''' <summary>
    ''' Left, Top and NoUpdateCP are all 0. They mean the other bits are absent, so they cannot be
    ''' detected with And.
    ''' </summary>
    enuTextAlignLeft = &H0
    enuTextAlignRight = &H2
    ''' <summary>
    ''' 6 includes the Right bit 2, so testing (value And enuTextAlignRight) is also true for
    ''' centered text. Compare the horizontal bits as a whole instead.
    ''' </summary>
    enuTextAlignCenter = &H6
    enuTextAlignTop = &H0
    enuTextAlignBottom = &H8
    ''' <summary>
    ''' &amp;H18 includes the Bottom bit &amp;H8, so a Bottom test is also true for BaseLine.
    ''' </summary>
    enuTextAlignBaseLine = &H18
    enuTextAlignNoUpdateCP = &H0
    ''' <summary>
    ''' UpdateCP is the one bit outside the horizontal and vertical groups, so a full setting joins
    ''' one choice from each: Center Or Bottom Or UpdateCP is &amp;H6 Or &amp;H8 Or &amp;H1 =
    ''' &amp;HF.
    ''' </summary>
    enuTextAlignUpdateCP = &H1
End Enum
<Guid("3031A48F-D0F5-44DB-A59A-677F798F46F7")>
Public Enum enuTextFormat
    ''' <summary>
    ''' Several members are combinations: LeftBottom &amp;H8 is just Bottom, RightBottom &amp;HA is
    ''' Right 2 Or Bottom 8, and Center &amp;H5 is HCenter 1 Or VCenter 4. Left, Top and LeftTop are
    ''' all 0.
    ''' </summary>
    enuTextFormatLeftTop = &H0
    enuTextFormatLeftBottom = &H8
    enuTextFormatLeft = &H0
    enuTextFormatTop = &H0
    enuTextFormatRightTop = &H2
    enuTextFormatRightBottom = &HA
    enuTextFormatRight = &H2
    enuTextFormatBottom = &H8
    enuTextFormatHCenter = &H1
    enuTextFormatVCenter = &H4
    enuTextFormatCenter = &H5
    ''' <summary>
    ''' From WordBreak &amp;H10 upward, each member is a separate bit that is added to an alignment
    ''' with Or. For example, HCenter Or WordBreak Or EndEllipsis is &amp;H1 Or &amp;H10 Or
    ''' &amp;H8000 = &amp;H8011. eztUseNonClientArea &amp;H1000 fills the gap between NoPrefix and
    ''' PathEllipsis, and WordEllipsis &amp;H40000 lies above sixteen bits.
    ''' </summary>
    enuTextFormatWordBreak = &H10
    enuTextFormatSingleLine = &H20
    enuTextFormatExpandTabs = &H40
    enuTextFormatTabStop = &H80
    enuTextFormatNoClip = &H100
    enuTextFormatExternalLeading = &H200
    enuTextFormatCalcRect = &H400
    enuTextFormatNoPrefix = &H800
    enuTextFormatPathEllipsis = &H4000
    enuTextFormatEndEllipsis = &H8000
    enuTextFormatWordEllipsis = &H40000
    eztUseNonClientArea = &H1000
    ''' <summary>
    ''' eztAlignMiddle equals VCenter 4 alone, with no horizontal centring, while eztAlignCenter
    ''' equals Center 5. Normal and eztAlignDefault are both 0.
    ''' </summary>
    Bottom = enuTextFormatBottom
    enuTextLeft = enuTextFormatLeft
    enuTextRight = enuTextFormatRight
    eztAlignBottom = enuTextFormatBottom
    eztAlignCenter = enuTextFormatCenter
    eztAlignDefault = enuTextFormatLeftTop
    eztAlignMiddle = enuTextFormatVCenter
    eztAlignRight = enuTextFormatRight
    eztDoNoPrefix = enuTextFormatNoPrefix
    eztTrimEllipsisChar = enuTextFormatEndEllipsis
    eztTrimEllipsisPath = enuTextFormatPathEllipsis
    eztTrimEllipsisWord = enuTextFormatWordEllipsis
    Normal = enuTextFormatLeftTop
End Enum


<Guid("A3054F34-A0D6-487F-BB03-0C4360854B51")>
Public Enum enuTimeframeMethod
    ''' <summary>
    ''' Numbering starts at 1, so an unassigned variable (0) matches neither enuDynamic 1 nor
    ''' enuPrevBar 2. MTM_Carry is an alias of 1.
    ''' </summary>
    enuDynamic = 1
    enuPrevBar
    MTM_Carry = enuDynamic
End Enum

<Guid("DE39EA7B-E164-43D2-ACC4-38364BA26978")>
Public Enum enuTrackType
    ''' <summary>
    ''' enuTrackTypeVote 0 is the default, followed by System 1 and Filter 2.
    ''' </summary>
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum

<Guid("662BE444-EE1D-413F-8734-232104810CC4")>
Public Enum enuTradeTypes
    ''' <summary>
    ''' Shorts 1 and Longs 2 are distinct bits, and enuBoth 3 equals 1 Or 2, so (v And enuLongs)
    ''' &lt;&gt; 0 is true for both Longs and Both. No member is 0, the value a default-initialised
    ''' variable holds.
    ''' </summary>
    enuShorts = 1
    enuLongs
    enuBoth
    Both = enuBoth
    ebcBothTrades = enuBoth
    [Long] = enuLongs
    [Short] = enuShorts
    TRADE_LONG = enuLongs
    TRADE_RANGE = enuBoth
    TRADE_SHORT = enuShorts
End Enum
<Guid("7A8D9839-2FCA-4F6E-A306-B3BAF264CE8F")>
Public Enum enuTradingSession
    'note: these are also used as separate tables in the stxEOD_TradingDate database.  Verify those tables when adding new values
    enuInvalid = 0
    ''' <summary>
    ''' enuInvalid 0 is the default. RTH 1, PreMarket 2 and PostMarket 3 follow in order, and the
    ''' aliases only rename these three.
    ''' </summary>
    enuRTH
    enuPreMarket
    enuPostMarket
    enuTradingSession_Regular = enuRTH
    enuTradingSession_RTH = enuRTH
    enuTradingSessionPostMarket = enuPostMarket
    enuTradingSessionPreMarket = enuPreMarket
    enuTradingSession_Premarket = enuPreMarket
    enuTradingSession_PostMarket = enuPostMarket
    PostMarket = enuPostMarket
    PreMarket = enuPreMarket
    RegularTradingSession = enuRTH
    RTH = enuRTH
End Enum


<Guid("0C9D95F8-4FCD-4CA5-A5C3-5CC43544E47C")>
Public Enum enuTrendlineProp As Short
    ''' <summary>
    ''' Numbers run from 100 to 111. They do not overlap enuPitchforkProp, which uses 0 to 9 for
    ''' similar line properties.
    ''' </summary>
    enuLinePropStyle = 100 'linetyle
    enuLinePropWidth    '101 As Int16
    enuLinePropColor    '102 As ariables.enuColor2
    enuLinePropDate1    '103 As Date
    enuLinePropDate2    '104 As Date
    enuLinePropPrice1   '105 As Single
    enuLinePropPrice2   '106 As Single
    enuLinePropTag      '107 As String
    enuLinePropAlert    '108 As Int16
    enuLinePropAlertEnabled '109 As Boolean
    ''' <summary>
    ''' enuGraphPoints 110 and enuInRange 111 close the run. A property appended after them takes
    ''' 112 without renumbering the earlier ones; the values fit easily in the Short underlying
    ''' type.
    ''' </summary>
    enuGraphPoints      '110 As Object()
    enuInRange          '111 As Boolean

End Enum
<Guid("FAF8C7C9-9FB5-44C9-BE3F-EECF0D3F5386")>
Public Enum enuUnitType
    ''' <summary>
    ''' Price is 1 and Return is 2, and no member is 0. PercentPerBar and unitPercent are aliases of
    ''' enuUnitReturn 2.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn
    PercentPerBar = enuUnitReturn
    unitPercent = enuUnitReturn
End Enum
<Guid("6A6506CA-9E12-4582-857D-4304A19BA4B2")>
Public Enum enuVBACompileProject
    ''' <summary>
    ''' The All values (1 to 9) have no fixed offset to their single counterparts: Strategies is 5
    ''' and 14, UserDefined is 2 and 12, ITS is 9 and 25.
    ''' </summary>
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined = 2
    enuCompileAllUserDefinedGlobal = 3
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5
    enuCompileAllColorCharts = 6
    enuCompileAllTradePlans = 7
    enuCompileAllSetups = 8
    enuCompileAllITS = 9
    ''' <summary>
    ''' The single-project numbers run from 10 to 27 without gaps, after the nine All values. Only
    ''' some have an All counterpart: Lists 13 pairs with AllLists 4, and Setups 17 with AllSetups
    ''' 8.
    ''' </summary>
    enuCompileGlobal = 10
    enuCompileOuterloop = 11
    enuCompileUserDefined = 12
    enuCompileLists = 13
    enuCompileStrategies = 14
    enuCompileColorCharts = 15
    enuCompileTradePlans = 16
    enuCompileSetups = 17
    enuCompileOptionTargets = 18
    enuCompileTradeScopes = 19
    enuCompileDynamicTrends = 20
    enuCompileDSSSignalRanks = 21
    enuCompileDSSMarketFilters = 22
    enuCompileAlerts = 23
    enuCompileQuickIndicators = 24
    enuCompileITS = 25
    enuCompileWizard = 26
    enuCompileInternalIndicators = 27
    BicTargets = enuCompileOptionTargets
    CompileAll = enuCompileAll
    CompileGlobalFolder = enuCompileGlobal
    CompileProject_Strategy = enuCompileStrategies
    CompileSelectedFolder = enuCompileUserDefined
    DateRange = enuCompileOuterloop
    eBuildAllProjects = enuCompileAll
    eFulcrum = enuCompileTradePlans
    eIndicatorCSUserCode = enuCompileUserDefined
    eLibrary = enuCompileGlobal
    eModule = enuCompileGlobal
    enuAlerts = enuCompileAlerts
    enuAll = enuCompileAll
    enuAllCustom = enuCompileAllUserDefined
    enuBrokerScript = enuCompileTradePlans
    enuBrokerStepExit = enuCompileTradePlans
    enuColorChart = enuCompileColorCharts
    enuColorCharts = enuCompileColorCharts
    enuCustom = enuCompileUserDefined
    enuDSSMarketFilter = enuCompileDSSMarketFilters
    enuDSSSignalRank = enuCompileDSSSignalRanks
    enuDynamicTrend = enuCompileDynamicTrends
    enuGlobal = enuCompileGlobal
    enuGlobalAndCustom = enuCompileAllUserDefinedGlobal
    enuInternalIndicators = enuCompileInternalIndicators
    enuITS = enuCompileITS
    enuITS_Specific = enuCompileITS
    enuITSMethod = enuCompileITS
    ''' <summary>
    ''' Similar alias names point at different groups. enuList is enuCompileLists 13 but enuLists is
    ''' enuCompileAllLists 4, and enuStrategy is 14 while enuStrategies is enuCompileAllStrategies
    ''' 5.
    ''' </summary>
    enuList = enuCompileLists
    enuLists = enuCompileAllLists
    enuNone = enuCompileInvalid
    ''' <summary>
    ''' enuOmni_Online is a new number, 28, one past enuCompileInternalIndicators 27, even though it
    ''' sits among the aliases. It is the highest value in this enum.
    ''' </summary>
    enuOmni_Online = 28
    enuOmniVestScans = enuCompileLists
    enuOptionTargets = enuCompileOptionTargets
    enuQuickIndicators = enuCompileQuickIndicators
    enuSetup = enuCompileSetups
    enuSetups = enuCompileSetups
    enuStops = enuCompileUserDefined
    enuStrategies = enuCompileAllStrategies
    enuStrategy = enuCompileStrategies
    enuStrategyVBA = enuCompileStrategies
    enuStrategyWizard = enuCompileWizard
    enuTradePlan = enuCompileTradePlans
    enuTradePlans = enuCompileTradePlans
    enuTradeScopes = enuCompileTradeScopes
    enuVBACompileProject_DSSStudies = enuCompileDSSMarketFilters
    enuVBAProfile = enuCompileGlobal
    enuVBAScripts = enuCompileGlobal
    enuVBAStrategies = enuCompileStrategies
    eQuickIndicator = enuCompileQuickIndicators
    eReactiveSignals = enuCompileStrategies
    eResourceFile = enuCompileGlobal
    eRule = enuCompileStrategies
    eSystem = enuCompileStrategies
    eTradePlans = enuCompileTradePlans
    eVBApcAllIndicators = enuCompileUserDefined
    eVBApcAllMeasurements = enuCompileUserDefined
    eVBApcAllStops = enuCompileUserDefined
    eVBApcGlobal = enuCompileGlobal
    eVBApcTheAnalyzer = enuCompileGlobal
    eVBApcVBAEditor = enuCompileGlobal
    evcpDSSMarketFilter = enuCompileDSSMarketFilters
    eVoters = enuCompileStrategies
    NSPModule = enuCompileGlobal
    OptionFinder = enuCompileOptionTargets
    ProjectMarketFilters = enuCompileDSSMarketFilters
    Script = enuCompileGlobal
    SignalRank = enuCompileDSSSignalRanks
    Strategy = enuCompileStrategies
    TradePlanProject = enuCompileTradePlans
    TradeScopeLibrary = enuCompileTradeScopes
    VBA = enuCompileGlobal
    VBA_Indicators = enuCompileUserDefined
    vbacpAddAndCompileAll = enuCompileAll
    vbacpAddAndCompileAllProjects = enuCompileAll
    vbacpCompileAll = enuCompileAll
    vbacpCompileAllFromCache = enuCompileAll
    vbacpCompileAllProjects = enuCompileAll
    vbacpDelAndCompileAll = enuCompileAll
    VBAGLOBAL = enuCompileGlobal
End Enum
<Guid("FB85AB28-6F49-4FB1-A09F-E1FC5B25BF00")>
Public Enum enuVotingStrategy
    ''' <summary>
    ''' Five strategies are numbered 0 to 4. ClassicOT 0 is the default, SystemsOnly is 1, and the
    ''' three ARM2 members are 2, 3 and 4.
    ''' </summary>
    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
<Guid("805D53A6-5463-4EDA-9315-30E7C3263909")>
Public Enum enuZOrder
    ''' <summary>
    ''' Values rise from Back 0 to FrontFront 3, so ordering by value stacks from back to front.
    ''' eztDeviceBottom aliases 0 and eztClientAndFullOverlay aliases 3.
    ''' </summary>
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
    eztClientAndFullOverlay = enuZOrderFrontFront
    eztDeviceBottom = enuZOrderBack
End Enum
<Guid("3C9ECDF9-4244-4F48-8930-935BA0B0C910")>
Public Enum enumNotifyPriority
    ''' <summary>
    ''' By value, Highest1 (3) ranks above Highest2 (2).
    ''' </summary>
    enuLowest
    enuMedium
    enuHighest2
    enuHighest1
    ''' <summary>
    ''' The aliases spread over all four levels. LOW, Lowest, NP_LOW and SysGenReporting are 0;
    ''' Customer, eChildren and the normal-priority names are 1; HighPriority, Impact,
    ''' enuFilterGuard and eReactiveSignals are 2; Highest, Level3, notifyASAP and eVotingEngine are
    ''' 3.
    ''' </summary>
    Customer = enuMedium
    eChildren = enuMedium
    enuFilterGuard = enuHighest2
    enumNormalPriority = enuMedium
    enumNotifyPriorityModerate = enuMedium
    eReactiveSignals = enuHighest2
    eVotingEngine = enuHighest1
    Highest = enuHighest1
    HighPriority = enuHighest2
    Impact = enuHighest2
    Level3 = enuHighest1
    LOW = enuLowest
    Lowest = enuLowest
    NormalPriority = enuMedium
    notifyASAP = enuHighest1
    NP_LOW = enuLowest
    SysGenReporting = enuLowest
End Enum

<Guid("EBB97939-AA43-4B0F-9CB7-0AB58BDB99EB")>
Public Enum enumRunType
    ''' <summary>
    ''' Numbering starts at 1, so a default 0 is neither a partial nor a full run; enuFullRun is 2.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun
End Enum
