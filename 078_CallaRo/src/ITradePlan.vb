' The contract for a multi-step trade plan tied to one account and symbol. Its orders are
' addressed by a step, condition and order index triple and grouped under integer leg IDs. A plan
' is saved and restored through a BinaryWriter/BinaryReader pair and edited by step index. Three
' of its validation methods report an enuValidationError and message through ByRef parameters. For
' display, GetStateInfo summarises the plan as a TypeTradePlanState, whose nested structures
' collect entries in growable arrays with matching counters; the nested enums give alias names to
' a few values.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.IO

<Guid("99CE736E-C0A3-4166-B9C8-6A6DBACC5590")> _
Public Interface ITradePlan

    ''' <summary>
    ''' ToBinary and FromBinary form a pair. FromBinary takes the account, symbol identity,
    ''' periodicity, compression, plan exchange, stops list and utility as arguments beside the
    ''' reader, so whoever restores a plan must already hold these values and pass a reader
    ''' positioned where ToBinary began writing.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    ''' <summary>
    ''' InsertTradeStep and RemoveTradeStep work by index into Steps. Any stored step index, such as
    ''' CurrentStep, PreviousStep or the next-step values set by UpdateNextStep, refers to positions
    ''' in that same list.
    ''' </summary>
    Sub AddTradeStep(ByVal oTradeStep As ITradeStep)
    Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep)
    Sub RemoveTradeStep(ByVal nIndex As Integer)
    Function LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, ByVal bExecuted As Boolean) As List(Of ITradePlanOrder)
    ''' <summary>
    ''' FirstOrder reports the order's position through three ByRef indices: step, condition and
    ''' order. This is the same triple that FirstOrderInLeg, SetLegDirection and
    ''' TypeTradePlanStateOrder use to address an order.
    ''' </summary>
    Function FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder
    Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean
    Sub IdentifyLegs()
    Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer)
    Function GetReferenceCount(ByVal nNextStep As Integer) As Integer
    Function UnderlyerLegID() As Integer
    Function GetStepSummary(ByVal nStep As Integer) As String
    Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo)
    Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single
    Function GetOptionFromPriorLegOrder(ByVal nLegID As Integer) As IOption
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan
    Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' The result is a Structure, so it returns by value. Changes a caller makes to the returned
    ''' copy's fields don't reach the plan, though the copy's arrays and colPositions list are
    ''' references shared with whatever filled them.
    ''' </summary>
    Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal colPositions As List(Of CPositionInfo), ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As TypeTradePlanState
    Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder
    Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double
    Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction)
    Sub SetLegDirection(ByVal nAction As IOrder.enuOrderAction, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
    Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean
    ''' <summary>
    ''' Validate, ValidateCondition and ValidateForExecution each return a Boolean and write the
    ''' failure kind and text into nError and sError ByRef, so callers must pass variables to read
    ''' them. The enuValidationError values are declared at the end of this interface.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean
    Function IsBeingAdjusted() As Boolean
    Sub InvertVBA()
    Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer)
    Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder)
    Sub ApplySpreadRatio(ByVal fRatio As Single)
    Sub ExtendPlan(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal bPopulateOrder As Boolean, ByVal oOption As IOption)
    Sub Clean()
    Function DetermineInitialQuantity(ByVal fNewQuantity As Single) As Single
    Function HasOptionOrders() As Boolean
    Function HasOrdersToSubmit() As Boolean
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

    Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget
    Property OptionsClass() As ITradePlanTemplate.enuOptionsClass
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property TPExchange() As String
    Property LongSide() As Boolean
    ReadOnly Property CustomPlan() As Boolean
    Property CloseAllOnComplete() As Boolean
    Property Started() As Boolean
    Property StartDate() As Date
    Property Completed() As Boolean
    Property CompletedDate() As Date
    Property ProcessedDate() As Date
    Property InitialQuantity() As Single
    Property CurrentStep() As Integer
    Property PreviousStep() As Integer
    ''' <summary>
    ''' Steps is ReadOnly only as a property. The List it returns can still be added to or cleared
    ''' by a caller, bypassing AddTradeStep, InsertTradeStep and RemoveTradeStep.
    ''' </summary>
    ReadOnly Property Steps() As List(Of ITradeStep)
    ReadOnly Property LegCount() As Integer
    Property TradePlanBase() As String
    Property UpdateInDB() As Boolean
    Property ReProcess() As Boolean
    Property OptionFinderSettings() As IOptionFinderSettings
    Property OptionSearchSettings() As IOptionSearchSettings
    Property Source() As String

#Region "Structures And Enumerations"
    ''' <summary>
    ''' A plan's state laid out for COM: each Boolean is marshalled as a VARIANT_BOOL (two bytes, -1
    ''' for True) and each string as a BSTR. The counters nNumSteps, nNumVirtuals, nNumOrders and
    ''' nNumFulcrums each start at zero with their arrays Nothing. A counter matches its array's
    ''' length only while entries go through the Add methods below, so loop to the counter.
    ''' </summary>
    <Guid("BCE4165C-2EAE-4BFC-9383-8A5CDDA7FB4A")>
    Structure TypeTradePlanState
        Dim tSymbolInfo As tSymbol
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bInPosition As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bOptionsOnly As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bFulcrum As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPosition As Boolean
        Dim fUnderlyerLevel As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCompleted As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPending As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditMode As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bProfitCurve As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossCurve As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHasSpreadPlan As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPercent As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPoints As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsTotalGain As Boolean
        Dim fProfitCurve As Single
        Dim fLossCurve As Single
        Dim fCurveCommissions As Single
        Dim fEntryLevel As Single
        <MarshalAs(UnmanagedType.BStr)> Dim sTPExchange As String
        <MarshalAs(UnmanagedType.BStr)> Dim sAccountName As String
        Dim nCurrentStep As Integer
        Dim nNumSteps As Integer
        Dim nNumVirtuals As Integer
        Dim nNumOrders As Integer
        Dim nNumFulcrums As Integer
        Dim anStepRecs() As Integer
        Dim colPositions As List(Of CPositionInfo)
        Dim atVirtuals() As TypeTradePlanStateVirtual
        Dim atOrders() As TypeTradePlanStateOrder
        Dim atFulcrums() As TypeTradePlanStateFulcrum
        Dim dMultiplierDate As Date
        Dim nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify

        ''' <summary>
        ''' Grows the array by one and appends. For example, with nNumSteps = 2, ReDim Preserve
        ''' makes indices 0 to 2, keeps the two old values, stores nRec at index 2 and sets the
        ''' count to 3. On the first call the array is Nothing, and ReDim creates it with one slot.
        ''' Because this is a Structure method, calling it on a copy, such as a value read from a
        ''' property, updates only that copy.
        ''' </summary>
        Public Sub AddStepRecord(nRec As Integer)
            ReDim Preserve anStepRecs(nNumSteps)
            anStepRecs(nNumSteps) = nRec
            nNumSteps += 1
        End Sub
        ''' <summary>
        ''' Uses the same append pattern as AddStepRecord, here for atVirtuals and nNumVirtuals.
        ''' Each call reallocates and copies the whole array.
        ''' </summary>
        Public Sub AddVirtual(tVirtual As TypeTradePlanStateVirtual)
            ReDim Preserve atVirtuals(nNumVirtuals)
            atVirtuals(nNumVirtuals) = tVirtual
            nNumVirtuals += 1
        End Sub
        ''' <summary>
        ''' Uses the same append pattern, for atOrders and nNumOrders.
        ''' </summary>
        Public Sub AddOrder(tOrder As TypeTradePlanStateOrder)
            ReDim Preserve atOrders(nNumOrders)
            atOrders(nNumOrders) = tOrder
            nNumOrders += 1
        End Sub
        ''' <summary>
        ''' Uses the same append pattern, for atFulcrums and nNumFulcrums.
        ''' </summary>
        Public Sub AddFulcrum(tFulcrum As TypeTradePlanStateFulcrum)
            ReDim Preserve atFulcrums(nNumFulcrums)
            atFulcrums(nNumFulcrums) = tFulcrum
            nNumFulcrums += 1
        End Sub
    End Structure
    ''' <summary>
    ''' A fulcrum entry collected by AddFulcrum. It carries its own periodicity and compression
    ''' fields, and both its armed and trade conditions use IFulcrum's nested condition enum.
    ''' </summary>
    <Guid("8E107306-971A-4D03-ADF0-2A334DAC4C9C")>
    Structure TypeTradePlanStateFulcrum
        Dim nID As Integer
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditing As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bArmed As Boolean
        Dim nArmedCondition As IFulcrum.enuFulcrumTradeCondition
        Dim nTradeCondition As IFulcrum.enuFulcrumTradeCondition
        Dim fLevel As Single
        Dim fUpperTradingLevel As Single
        Dim fLowerTradingLevel As Single
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim dDateActivated As Date
    End Structure
    <Guid("F367AB89-9D56-4AB4-A351-C2E1597630EB")>
    Structure TypeTradePlanStateOrder
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        'order type is how the order will be displayed, not how we got the fill
        Dim nOrderType As IOrder.enuOrderType
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        Dim nOrderIndex As Integer
        Dim fStopLevel As Single
        Dim fLimitLevel As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bSubmitted As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bFilled As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEntry As Boolean
    End Structure
    <Guid("FCC03C11-3117-4AAB-85D0-F9301FC684A4")>
    Structure TypeTradePlanStateVirtual
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim fCurrentLevel As Single
        Dim fNextLevel As Single
        Dim fCurrentThreshold As Single
        Dim fNextThreshold As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossType As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHideFlag As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHasOrderTie As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bSaved As Boolean
    End Structure

    ''' <summary>
    ''' Only three values exist (1, 2, 3), and every other member is an alias. Value 3 equals 1 Or 2
    ''' numerically, but the enum has no Flags attribute. Converting a value to text may give any
    ''' alias that shares it, so compare values, not names. No member is 0, which is what a
    ''' default-initialized field holds.
    ''' </summary>
    <Guid("5F8B196F-9C48-4476-BD7E-69D0FD74B62A")>
    Enum enuEntryType
        enuLongs = 1
        enuShorts = 2
        enuBoth = 3
        Both = enuBoth
        BOTH_SIDES = enuBoth
        BothLongAndShort = enuBoth
        DIP_LONG = enuLongs
        DIP_SHORT = enuShorts
        enuAsBoth = enuBoth
        enuAsLong = enuLongs
        enuAsShort = enuShorts
        enuEntryTypeLong = enuLongs
        enuEntryTypeShort = enuShorts
        OpenLongAndOpenShort = enuBoth
        OpenLongOnly = enuLongs
        OpenShortOnly = enuShorts
    End Enum
    <Guid("C84AA089-C380-4F3F-94D3-DA3290581214")>
    Enum enuValidationError
        enuNoError = 1 'nothing wrong
        enuConditionError = 2 'problem with a condition
        enuOrderError = 3 'problem with an order
        enuNextStepError = 4 'the step being pointed to is invalid (invalid index or steps not in chron order
        enuNoStepsError = 5  'no steps
        enuTradePlanError = 6 'trade plan level error (date, sym, longside)
        ''' <summary>
        ''' These five names reuse values above, so a test against enuNextStepError also matches
        ''' kCycleError and enuNextInvalid. No member has value 0, so a default-initialized field
        ''' matches none.
        ''' </summary>
        enuNextInvalid = enuNextStepError
        enuOrdersInvalid = enuOrderError
        kCycleError = enuNextStepError
        kNoOrders = enuOrderError
        ValidationErrNone = enuNoError
    End Enum
#End Region
End Interface
