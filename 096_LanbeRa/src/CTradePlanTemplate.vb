Imports System.IO

''' <summary>
''' A trade-plan template: a named pair of plans, one for a long trade and one for a short one, for
''' a kind of symbol (stocks and futures, options, spreads), from which a plan for a symbol is made.
''' The class was in no folder; it is written for this project from its callers (the template
''' manager, the plan manager, 100's CBlockTradePlans) in the form its plans take.
''' </summary>
Public Class CTradePlanTemplate
    Implements ITradePlanTemplate

    Private msTemplateName As String = ""
    Private mnTarget As ITradePlanTemplate.enuTemplateTarget
    Private mnOptionsClass As ITradePlanTemplate.enuOptionsClass
    Private mbCopyLong As Boolean = True
    Private mbStrategyBased As Boolean
    Private moLongPlan As ITradePlan = New CTradePlan
    Private moShortPlan As ITradePlan = New CTradePlan

    ''' <summary>The sentiment column of the template manager: bullish/bearish or neutral.</summary>
    Public Shared Function OptionsClassToString(ByVal nOptionsClass As ITradePlanTemplate.enuOptionsClass) As String
        Select Case nOptionsClass
            Case ITradePlanTemplate.enuOptionsClass.enuNeutral
                Return TL("Neutral")
            Case Else
                Return TL("Bullish/Bearish")
        End Select
    End Function

    ''' <summary>Name, target, sentiment and flags, then the long and the short plan.</summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradePlanTemplate.ToBinary
        oWriter.Write(If(msTemplateName, ""))
        oWriter.Write(CShort(mnTarget))
        oWriter.Write(CShort(mnOptionsClass))
        oWriter.Write(mbCopyLong)
        oWriter.Write(mbStrategyBased)
        moLongPlan.ToBinary(oWriter)
        moShortPlan.ToBinary(oWriter)
    End Sub

    Public Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader) Implements ITradePlanTemplate.FromBinary
        msTemplateName = oReader.ReadString
        mnTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        mnOptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
        mbCopyLong = oReader.ReadBoolean
        mbStrategyBased = oReader.ReadBoolean
        moLongPlan = New CTradePlan
        moLongPlan.FromBinary(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange, colStops, oOTUtility, oReader)
        moShortPlan = New CTradePlan
        moShortPlan.FromBinary(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange, colStops, oOTUtility, oReader)
    End Sub

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate Implements ITradePlanTemplate.Clone
        Dim oClone As CTradePlanTemplate = CType(MemberwiseClone(), CTradePlanTemplate)
        If moLongPlan IsNot Nothing Then oClone.moLongPlan = moLongPlan.Clone(colStops, oOTUtility)
        If moShortPlan IsNot Nothing Then oClone.moShortPlan = moShortPlan.Clone(colStops, oOTUtility)
        Return oClone
    End Function

    Public Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer Implements ITradePlanTemplate.CompareTo
        Dim nCompare As Integer
        If oTemplate Is Nothing Then Return 1
        nCompare = String.Compare(msTemplateName, oTemplate.TemplateName, True)
        If nCompare = 0 Then nCompare = mnTarget.CompareTo(oTemplate.Target)
        If nCompare = 0 Then nCompare = mnOptionsClass.CompareTo(oTemplate.OptionsClass)
        If nCompare = 0 Then nCompare = mbCopyLong.CompareTo(oTemplate.CopyLong)
        If nCompare = 0 Then nCompare = moLongPlan.CompareTo(oTemplate.LongPlan, False)
        If nCompare = 0 Then nCompare = moShortPlan.CompareTo(oTemplate.ShortPlan, False)
        Return nCompare
    End Function

    ''' <summary>Both plans are given the account, quantity and symbol they are to trade.</summary>
    Public Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String) Implements ITradePlanTemplate.SetTradeInfo
        For Each oPlan As ITradePlan In {moLongPlan, moShortPlan}
            If oPlan Is Nothing Then Continue For
            oPlan.AccountName = sAccountName
            oPlan.InitialQuantity = fInitialQuantity
            oPlan.Symbol = sSymbol
            oPlan.Country = sCountry
            oPlan.Exchange = sExchange
            oPlan.SymbolType = nSymbolType
            oPlan.Periodicity = nPeriodicity
            oPlan.Compression = nCompression
            oPlan.TPExchange = sTPExchange
            oPlan.TradePlanBase = msTemplateName
        Next
    End Sub

    ''' <summary>Both plans must be valid; bOptionOrderTemplate tells whether either trades options.</summary>
    Public Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanTemplate.Validate
        Dim bWarning As Boolean
        bOptionOrderTemplate = moLongPlan.HasOptionOrders OrElse moShortPlan.HasOptionOrders
        If Not moLongPlan.Validate(oOrderSupport, bWarning, nError, sError) Then Return False
        Return moShortPlan.Validate(oOrderSupport, bWarning, nError, sError)
    End Function

    ''' <summary>As Validate, for a strategy's block (no broker).</summary>
    Public Function ValidateForStrategies(Optional ByRef nError As ITradePlan.enuValidationError = ITradePlan.enuValidationError.enuNoError, Optional ByRef sError As String = Nothing) As Boolean Implements ITradePlanTemplate.ValidateForStrategies
        Dim bOption As Boolean
        Return Validate(Nothing, bOption, nError, sError)
    End Function

    Public Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean) Implements ITradePlanTemplate.GetEntryExitOrderTypes
        moLongPlan.GetEntryExitOrderTypes(bMOOEntry, bMOCEntry, bMOOExit, bMOCExit)
        moShortPlan.GetEntryExitOrderTypes(bMOOEntry, bMOCEntry, bMOOExit, bMOCExit)
    End Sub

    Public Property TemplateName() As String Implements ITradePlanTemplate.TemplateName
        Get
            Return msTemplateName
        End Get
        Set(value As String)
            msTemplateName = value
        End Set
    End Property
    Public Property Target() As ITradePlanTemplate.enuTemplateTarget Implements ITradePlanTemplate.Target
        Get
            Return mnTarget
        End Get
        Set(value As ITradePlanTemplate.enuTemplateTarget)
            mnTarget = value
        End Set
    End Property
    Public Property OptionsClass() As ITradePlanTemplate.enuOptionsClass Implements ITradePlanTemplate.OptionsClass
        Get
            Return mnOptionsClass
        End Get
        Set(value As ITradePlanTemplate.enuOptionsClass)
            mnOptionsClass = value
        End Set
    End Property
    Public Property CopyLong() As Boolean Implements ITradePlanTemplate.CopyLong
        Get
            Return mbCopyLong
        End Get
        Set(value As Boolean)
            mbCopyLong = value
        End Set
    End Property
    Public Property StrategyBased() As Boolean Implements ITradePlanTemplate.StrategyBased
        Get
            Return mbStrategyBased
        End Get
        Set(value As Boolean)
            mbStrategyBased = value
        End Set
    End Property
    Public Property LongPlan() As ITradePlan Implements ITradePlanTemplate.LongPlan
        Get
            Return moLongPlan
        End Get
        Set(value As ITradePlan)
            moLongPlan = value
        End Set
    End Property
    Public Property ShortPlan() As ITradePlan Implements ITradePlanTemplate.ShortPlan
        Get
            Return moShortPlan
        End Get
        Set(value As ITradePlan)
            moShortPlan = value
        End Set
    End Property

End Class
