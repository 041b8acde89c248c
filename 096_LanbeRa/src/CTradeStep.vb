Imports System.IO

''' <summary>
''' One step of a trade plan: the conditions that the plan waits for while it is at this step, and
''' when the step started and was completed. The class was in no folder; it is written for this
''' project from its callers and from the binary layout that 079's database updates read
''' (TradeStepFromBinary2016PR3D).
''' </summary>
Public Class CTradeStep
    Implements ITradeStep

    Private mlistConditions As New List(Of ITradeCondition)
    Private mbStarted As Boolean
    Private mbCompleted As Boolean
    Private mdStartDate As Date
    Private mdCompletedDate As Date
    Private mfUnderlyerClose As Single

    ''' <summary>The step's state and its conditions (a condition of no type is left out).</summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradeStep.ToBinary
        Dim listConditions As List(Of ITradeCondition) = mlistConditions.Where(Function(o) o.ConditionType <> 0).ToList
        oWriter.Write(mbStarted)
        oWriter.Write(mbCompleted)
        oWriter.Write(mdStartDate.ToOADate)
        oWriter.Write(mdCompletedDate.ToOADate)
        oWriter.Write(mfUnderlyerClose)
        oWriter.Write(listConditions.Count)
        For Each oCondition As ITradeCondition In listConditions
            oCondition.ToBinary(oWriter)
        Next
    End Sub

    Public Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) Implements ITradeStep.FromBinary
        Dim nCount As Integer, oCondition As ITradeCondition
        mbStarted = oReader.ReadBoolean
        mbCompleted = oReader.ReadBoolean
        mdStartDate = Date.FromOADate(oReader.ReadDouble)
        mdCompletedDate = Date.FromOADate(oReader.ReadDouble)
        mfUnderlyerClose = oReader.ReadSingle
        mlistConditions.Clear()
        nCount = oReader.ReadInt32
        For nIndex As Integer = 0 To nCount - 1
            oCondition = New CTradeCondition
            oCondition.FromBinary(oReader, colStops, oOTUtility)
            mlistConditions.Add(oCondition)
        Next
    End Sub

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep Implements ITradeStep.Clone
        Dim oClone As CTradeStep = CType(MemberwiseClone(), CTradeStep)
        oClone.mlistConditions = New List(Of ITradeCondition)
        For Each oCondition As ITradeCondition In mlistConditions
            oClone.mlistConditions.Add(oCondition.Clone(colStops, oOTUtility))
        Next
        Return oClone
    End Function

    Public Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradeStep.CompareTo
        Dim nCompare As Integer
        If oTradeStep Is Nothing Then Return 1
        nCompare = mlistConditions.Count.CompareTo(oTradeStep.Conditions.Count)
        If nCompare <> 0 Then Return nCompare
        For nIndex As Integer = 0 To mlistConditions.Count - 1
            nCompare = mlistConditions(nIndex).CompareTo(oTradeStep.Conditions(nIndex), bInvertVBAFormulae)
            If nCompare <> 0 Then Return nCompare
        Next
        Return 0
    End Function

    ''' <summary>Clears what became of the step and its conditions.</summary>
    Public Sub Clean() Implements ITradeStep.Clean
        mbStarted = False
        mbCompleted = False
        mdStartDate = Date.MinValue
        mdCompletedDate = Date.MinValue
        For Each oCondition As ITradeCondition In mlistConditions
            oCondition.Clean()
        Next
    End Sub

    Public Function HasFilledOrder() As Boolean Implements ITradeStep.HasFilledOrder
        Return mlistConditions.Any(Function(c) c.ExecutedOrders.Count > 0)
    End Function

    Public Function HasSubmittedOrder() As Boolean Implements ITradeStep.HasSubmittedOrder
        Return mlistConditions.Any(Function(c) c.SubmittedOrders.Count > 0)
    End Function

    ''' <summary>
    ''' True where exactly one condition of the step holds exactly one order; its place comes back.
    ''' </summary>
    Public Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean Implements ITradeStep.HasOneOrderCondition
        Dim nFound As Integer = 0
        For nIndex As Integer = 0 To mlistConditions.Count - 1
            If mlistConditions(nIndex).Orders.Count > 0 Then
                nFound += mlistConditions(nIndex).Orders.Count
                nConditionIndex = nIndex
                nOrderIndex = 0
            End If
        Next
        Return nFound = 1
    End Function

    ''' <summary>
    ''' Every step but the last needs a condition; each condition must be valid for the plan.
    ''' </summary>
    Public Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean Implements ITradeStep.Validate
        If mlistConditions.Count = 0 AndAlso nCurrentStep < nTotalSteps - 1 Then
            sError = TL("Step %1 has no condition.", nCurrentStep + 1)
            Return False
        End If
        For nIndex As Integer = 0 To mlistConditions.Count - 1
            If Not mlistConditions(nIndex).ValidateCondition(nCurrentStep, nIndex, nTotalSteps, bCustom, sError) Then Return False
        Next
        Return True
    End Function

    Public ReadOnly Property Conditions As List(Of ITradeCondition) Implements ITradeStep.Conditions
        Get
            Return mlistConditions
        End Get
    End Property
    Public Property Started As Boolean Implements ITradeStep.Started
        Get
            Return mbStarted
        End Get
        Set(value As Boolean)
            mbStarted = value
        End Set
    End Property
    Public Property Completed As Boolean Implements ITradeStep.Completed
        Get
            Return mbCompleted
        End Get
        Set(value As Boolean)
            mbCompleted = value
        End Set
    End Property
    Public Property StartDate As Date Implements ITradeStep.StartDate
        Get
            Return mdStartDate
        End Get
        Set(value As Date)
            mdStartDate = value
        End Set
    End Property
    Public Property CompletedDate As Date Implements ITradeStep.CompletedDate
        Get
            Return mdCompletedDate
        End Get
        Set(value As Date)
            mdCompletedDate = value
        End Set
    End Property
    Public Property UnderlyerClose As Single Implements ITradeStep.UnderlyerClose
        Get
            Return mfUnderlyerClose
        End Get
        Set(value As Single)
            mfUnderlyerClose = value
        End Set
    End Property

End Class
