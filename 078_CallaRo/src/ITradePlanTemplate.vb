' Template for building trade plans, holding separate long and short ITradePlan objects, a target
' market type and an options class. SetTradeInfo stamps it with account, quantity, symbol and bar
' size. ToBinary needs only a writer, but FromBinary also takes that same trade context plus the
' stop collection and IOTUtility, as Clone does.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("26189020-2373-4F07-87EA-40450420795A")> Public Interface ITradePlanTemplate
    ''' <summary>
    ''' AllOptions and CallOptions are aliases equal to enuBullishBearish (0), which is also the
    ''' zero-initialized value.
    ''' </summary>
    <Guid("552C581A-6F9A-4346-BD85-0DB7518D2411")> Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
        AllOptions = enuBullishBearish
        CallOptions = enuBullishBearish
    End Enum

    ''' <summary>
    ''' Values 0 to 2 are implicit, then DayTradeTemplate is 3 and enuTemplateTarget_Matrix is 4.
    ''' Every other member aliases 0, 1 or 2; for example, etMultiLeg and kOption both equal
    ''' enuOptions (1).
    ''' </summary>
    <Guid("42A5BFD3-92BE-4639-8579-19EC59068B6F")> Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
        DayTradeTemplate = 3
        enuTemplateTarget_Matrix = 4
        eEquity = enuStocksFutures
        enuPairTemplates = enuSpreads
        enuTemplateTarget_Options = enuOptions
        eOption = enuOptions
        eSpread = enuSpreads
        etMultiLeg = enuOptions
        etSingleLeg = enuStocksFutures
        kOption = enuOptions
        kStock = enuStocksFutures
        [Option] = enuOptions
        OptionablesOnly = enuOptions
        Options = enuOptions
        PrimaryTarget = enuStocksFutures
        sdkSpreadMaker = enuSpreads
        SpreadSyntheticFuture = enuSpreads
        TemplateTargetOption = enuOptions
        TemplateTargetSpread = enuSpreads
    End Enum

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Both parameters are Optional ByRef with defaults. A caller may omit them and get only the
    ''' Boolean; VB then passes temporaries and discards the outputs.
    ''' </summary>
    Function ValidateForStrategies(Optional ByRef nError As ITradePlan.enuValidationError = ITradePlan.enuValidationError.enuNoError, Optional ByRef sError As String = Nothing) As Boolean
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan
End Interface
