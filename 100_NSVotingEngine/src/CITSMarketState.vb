Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports PelviLix
Imports PelviLix.modDBUtils
Imports PelviLix.modXmlUtils
Imports PelviLix.modUtilityMain

''' <summary>
''' A market state of a trading method (CITSMethod): the condition (a script formula on a symbol)
''' under which it is active, the allocation method that sizes its trades with its allocation
''' ratios, the strategies and symbols it trades, the filters and rankers of its trades, and its
''' parameters as one list for the optimizer. In no folder of this part: written for this project
''' from its callers (the method, the portfolio simulation CEquity, the method editor).
''' The parameter list is, in order: the four allocation ratios, the allocation method's parameters,
''' the condition's parameters, each filter's ("Filter-Param"), each sub-ranker's weight
''' ("SubRanker_Weight") and parameters ("SubRanker-Param").
''' </summary>
Public Class CITSMarketState
    Implements IDisposable

    Public Enum enuITSStrategiesMethod
        enuPortSimSettings
        enuAllStrategies
        enuUserSelection
    End Enum

    Public Enum enuITSSymbolsMethod
        enuPortSimSettings
        enuUserSelection
    End Enum

    Public Enum enuITSOptimizationMethod
        enuBisection
        enuExhaustive
        enuIncremental
    End Enum

    ''' <summary>A strategy of the state's selection; records compare by name, ignoring case</summary>
    Public Class CStrategyRecord
        Implements IComparable(Of CStrategyRecord)
        Public Name As String
        Public Enabled As Boolean
        Public InProfile As Boolean

        Public Sub New(ByVal sName As String, ByVal bEnabled As Boolean, ByVal bInProfile As Boolean)
            Name = sName
            Enabled = bEnabled
            InProfile = bInProfile
        End Sub

        Public Function CompareTo(ByVal oOther As CStrategyRecord) As Integer Implements IComparable(Of CStrategyRecord).CompareTo
            Return String.Compare(Name, oOther.Name, True)
        End Function

        Public Overrides Function Equals(ByVal oOther As Object) As Boolean
            Return TypeOf oOther Is CStrategyRecord AndAlso CompareTo(DirectCast(oOther, CStrategyRecord)) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(Name)
        End Function
    End Class

    ''' <summary>A symbol the state trades; an exclusive one is traded by no other state</summary>
    Public Class CUserSymbol
        Public Symbol As String
        Public Exclusive As Boolean

        Public Sub New(ByVal sSymbol As String, ByVal bExclusive As Boolean)
            Symbol = sSymbol
            Exclusive = bExclusive
        End Sub
    End Class

    ''' <summary>The condition: its formula and parameters (the script text and its #Param lines)</summary>
    Private Class CCondition
        Inherits CITSVBACondition
        Public Sub New(ByVal sName As String)
            MyBase.New(sName)
        End Sub
        Public Function Script() As String
            Return BuildParametersScript() & "Return " & LongsFormula.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        End Function
    End Class

    ' The allocation ratios: positions at most (0: any), the share of them that may be long and
    ' short (percent), and new positions a bar at most (0: any)
    Private Shared ReadOnly masRatioName() As String = {"Max Positions", "Long %", "Short %", "Max New Positions"}
    Private Shared ReadOnly mafRatioDefault() As Single = {0, 100, 100, 0}
    Private Shared ReadOnly mafRatioMax() As Single = {100, 100, 100, 100}
    Private Const NUM_RATIOS As Integer = 4

    Private msName As String
    Private moMethod As CITSMethod
    Private moAllocationMethod As CSimulationMethodBase
    Private moCondition As CCondition
    Private moConditionFunc As CALMEVIA.CBoolFunctionBase
    Private msSymbol As String = String.Empty
    Private moRatios As New CITSVBACondition("AllocationRatios")

    Private ReadOnly mcolStrategies As New List(Of CStrategyRecord)
    Private mcolUserSymbols As New Dictionary(Of String, CUserSymbol)(StringComparer.CurrentCultureIgnoreCase)
    Private ReadOnly mcolFilters As New List(Of CITSFilter)
    Private ReadOnly mcolRankers As New List(Of CITSRanker)
    Private ReadOnly mcolStrategyIntervals As New Dictionary(Of String, List(Of KeyValuePair(Of Date, Date)))(StringComparer.CurrentCultureIgnoreCase)

    Private masParamName() As String = {}
    Private mafParamValue() As Single = {}
    Private mafParamFixed() As Single = {}
    Private mafParamOptimized() As Single = {}
    Private mafParamMin() As Single = {}
    Private mafParamMax() As Single = {}
    Private mafParamInc() As Single = {}
    Private mabParamOptimize() As Boolean = {}

    Public Enabled As Boolean = True
    Public Index As Integer
    Public Concurrent As Boolean
    Public CountOpenPositions As Boolean
    Public CloseAllTradesWhenEntering As Boolean
    Public CloseAllTradesWhenLeaving As Boolean
    Public StrategiesMethod As enuITSStrategiesMethod = enuITSStrategiesMethod.enuPortSimSettings
    Public SymbolsMethod As enuITSSymbolsMethod = enuITSSymbolsMethod.enuPortSimSettings
    Public OptimizeStrategies As Boolean
    Public OptimizationMethod As enuITSOptimizationMethod = enuITSOptimizationMethod.enuBisection
    Public BisectionConvergencePerc As Decimal = 0.01D

#Region " Construction "
    Public Sub New(ByVal sName As String, ByVal oMethod As CITSMethod)
        msName = sName
        moMethod = oMethod
        moCondition = New CCondition(sName)
        For n As Integer = 0 To NUM_RATIOS - 1
            moRatios.AddParam(masRatioName(n))
            moRatios.ParameterMinValue(n) = 0
            moRatios.ParameterMaxValue(n) = mafRatioMax(n)
            moRatios.ParameterIncValue(n) = 1
            moRatios.ParameterFixedValue(n) = mafRatioDefault(n)
            moRatios.ParameterValue(n) = mafRatioDefault(n)
        Next
        mcolRankers.Add(New CITSRanker(MethodName()))
        RebuildParametersList()
    End Sub

    Public Sub New(ByVal sName As String, ByVal oMethod As CITSMethod, ByVal oAllocationMethod As CSimulationMethodBase)
        Me.New(sName, oMethod)
        moAllocationMethod = oAllocationMethod
        RebuildParametersList()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
        GC.SuppressFinalize(Me)
    End Sub

    Private Function MethodName() As String
        Return If(moMethod Is Nothing, String.Empty, moMethod.Name)
    End Function
#End Region

#Region " Properties "
    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
            moCondition.Name = value
        End Set
    End Property

    Public Property Method() As CITSMethod
        Get
            Return moMethod
        End Get
        Set(ByVal value As CITSMethod)
            moMethod = value
        End Set
    End Property

    ''' <summary>The state's simulation method (its own copy); setting it rebuilds the parameter list</summary>
    Public Property AllocationMethod() As CSimulationMethodBase
        Get
            Return moAllocationMethod
        End Get
        Set(ByVal value As CSimulationMethodBase)
            moAllocationMethod = value
            RebuildParametersList()
        End Set
    End Property

    ''' <summary>The symbol whose data the condition is worked on</summary>
    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal value As String)
            msSymbol = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>The condition: a script formula, True on the bars where the state is active (empty: always)</summary>
    Public Property Formula() As String
        Get
            Return moCondition.LongsFormula
        End Get
        Set(ByVal value As String)
            moCondition.LongsFormula = If(value, String.Empty)
        End Set
    End Property

    Public ReadOnly Property Strategies() As List(Of CStrategyRecord)
        Get
            Return mcolStrategies
        End Get
    End Property

    ''' <summary>The names of the selected strategies that are enabled and in the profile</summary>
    Public ReadOnly Property EnabledStrategies() As List(Of String)
        Get
            Return mcolStrategies.Where(Function(o) o.Enabled AndAlso o.InProfile).Select(Function(o) o.Name).ToList()
        End Get
    End Property

    Public ReadOnly Property EnabledStrategiesCSV() As String
        Get
            Return String.Join(",", EnabledStrategies)
        End Get
    End Property

    Public Property UserSymbols() As Dictionary(Of String, CUserSymbol)
        Get
            Return mcolUserSymbols
        End Get
        Set(ByVal value As Dictionary(Of String, CUserSymbol))
            mcolUserSymbols = New Dictionary(Of String, CUserSymbol)(value, StringComparer.CurrentCultureIgnoreCase)
        End Set
    End Property

    Public ReadOnly Property Filters() As List(Of CITSFilter)
        Get
            Return mcolFilters
        End Get
    End Property

    Public Function GetFilter(ByVal sName As String) As CITSFilter
        Return mcolFilters.FirstOrDefault(Function(o) String.Compare(o.Name, sName, True) = 0)
    End Function

    Public ReadOnly Property Rankers() As List(Of CITSRanker)
        Get
            Return mcolRankers
        End Get
    End Property

    ''' <summary>The ranker that ranks the state's entries (the first), or Nothing</summary>
    Public ReadOnly Property UsedRanker() As CITSRanker
        Get
            Return mcolRankers.FirstOrDefault()
        End Get
    End Property
#End Region

#Region " Parameters "
    Public ReadOnly Property NumParameters() As Integer
        Get
            Return masParamName.Length
        End Get
    End Property
    Public ReadOnly Property ParameterName() As String()
        Get
            Return masParamName
        End Get
    End Property
    Public ReadOnly Property ParameterValue() As Single()
        Get
            Return mafParamValue
        End Get
    End Property
    Public ReadOnly Property ParameterFixedValue() As Single()
        Get
            Return mafParamFixed
        End Get
    End Property
    Public ReadOnly Property ParameterOptimizedValue() As Single()
        Get
            Return mafParamOptimized
        End Get
    End Property
    Public ReadOnly Property ParameterMinValue() As Single()
        Get
            Return mafParamMin
        End Get
    End Property
    Public ReadOnly Property ParameterMaxValue() As Single()
        Get
            Return mafParamMax
        End Get
    End Property
    Public ReadOnly Property ParameterIncValue() As Single()
        Get
            Return mafParamInc
        End Get
    End Property
    Public ReadOnly Property ParameterOptimize() As Boolean()
        Get
            Return mabParamOptimize
        End Get
    End Property

    Public Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMin(nIndex) = fValue
        SetChildsParameters()
    End Sub
    Public Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMax(nIndex) = fValue
        SetChildsParameters()
    End Sub
    Public Sub SetParameterIncValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamInc(nIndex) = fValue
        SetChildsParameters()
    End Sub
    Public Sub SetParameterOptimize(ByVal nIndex As Integer, ByVal bOptimize As Boolean)
        mabParamOptimize(nIndex) = bOptimize
        SetChildsParameters()
    End Sub
    Public Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamFixed(nIndex) = fValue
        SetChildsParameters()
    End Sub
    Public Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamOptimized(nIndex) = fValue
        SetChildsParameters()
    End Sub

    Public Function HasParametersOptimizations() As Boolean
        Return mabParamOptimize.Contains(True)
    End Function

    Public Function HasOptimizations() As Boolean
        Return HasParametersOptimizations() OrElse OptimizeStrategies
    End Function

    ' Each part of the parameter list: its name prefix and its parameters (the allocation method's
    ' are read and written through its own members)
    Private Iterator Function ConditionParts() As IEnumerable(Of KeyValuePair(Of String, CITSVBACondition))
        Yield New KeyValuePair(Of String, CITSVBACondition)(String.Empty, moRatios)
        Yield New KeyValuePair(Of String, CITSVBACondition)(String.Empty, moCondition)
        For Each oFilter As CITSFilter In mcolFilters
            Yield New KeyValuePair(Of String, CITSVBACondition)(oFilter.Name & "-", oFilter)
        Next
        For Each oRanker As CITSRanker In mcolRankers
            For Each oSubRanker As CITSSubRanker In oRanker.SubRankers
                Yield New KeyValuePair(Of String, CITSVBACondition)(oSubRanker.Name & "-", oSubRanker)
            Next
        Next
    End Function

    ''' <summary>Builds the parameter list from the parts</summary>
    Public Sub RebuildParametersList()
        Dim colName As New List(Of String), colValue As New List(Of Single), colFixed As New List(Of Single), colOpt As New List(Of Single)
        Dim colMin As New List(Of Single), colMax As New List(Of Single), colInc As New List(Of Single), colOptimize As New List(Of Boolean)
        Dim nAt As Integer = 0
        For Each tPart As KeyValuePair(Of String, CITSVBACondition) In ConditionParts()
            With tPart.Value
                For n As Integer = 0 To .NumParameters - 1
                    colName.Add(tPart.Key & .ParameterName(n)) : colValue.Add(.ParameterValue(n)) : colFixed.Add(.ParameterFixedValue(n))
                    colOpt.Add(.ParameterOptimizedValue(n)) : colMin.Add(.ParameterMinValue(n)) : colMax.Add(.ParameterMaxValue(n))
                    colInc.Add(.ParameterIncValue(n)) : colOptimize.Add(.ParameterOptimize(n))
                Next
            End With
            ' The allocation method's parameters follow the ratios
            If tPart.Value Is moRatios AndAlso moAllocationMethod IsNot Nothing Then
                With moAllocationMethod
                    For n As Integer = 0 To .NumParameters - 1
                        colName.Add(.ParameterName(n)) : colValue.Add(.ParameterValue(n)) : colFixed.Add(.ParameterFixedValue(n))
                        colOpt.Add(.ParameterOptimizeValue(n)) : colMin.Add(.ParameterMinValue(n)) : colMax.Add(.ParameterMaxValue(n))
                        colInc.Add(.ParameterIncrementValue(n)) : colOptimize.Add(.ParameterOptimized(n))
                    Next
                End With
            End If
        Next
        ' The rankers' weights close the list
        For Each oRanker As CITSRanker In mcolRankers
            For n As Integer = 0 To oRanker.SubRankers.Count - 1
                colName.Add(oRanker.SubRankers(n).Name & "_Weight") : colValue.Add(oRanker.ParameterValue(n)) : colFixed.Add(oRanker.ParameterFixedValue(n))
                colOpt.Add(oRanker.ParameterOptimizedValue(n)) : colMin.Add(oRanker.ParameterMinValue(n)) : colMax.Add(oRanker.ParameterMaxValue(n))
                colInc.Add(oRanker.ParameterIncValue(n)) : colOptimize.Add(oRanker.ParameterOptimize(n))
            Next
        Next
        masParamName = colName.ToArray() : mafParamValue = colValue.ToArray() : mafParamFixed = colFixed.ToArray() : mafParamOptimized = colOpt.ToArray()
        mafParamMin = colMin.ToArray() : mafParamMax = colMax.ToArray() : mafParamInc = colInc.ToArray() : mabParamOptimize = colOptimize.ToArray()
    End Sub

    ' Hands the list's values back to the parts: all of them, or only the current or optimized values
    Private Sub PushParameters(ByVal bAll As Boolean, ByVal bCurrent As Boolean, ByVal bOptimized As Boolean)
        Dim i As Integer = 0
        For Each tPart As KeyValuePair(Of String, CITSVBACondition) In ConditionParts()
            With tPart.Value
                For n As Integer = 0 To .NumParameters - 1
                    If bAll Or bCurrent Then .ParameterValue(n) = mafParamValue(i)
                    If bAll Or bOptimized Then .ParameterOptimizedValue(n) = mafParamOptimized(i)
                    If bAll Then
                        .ParameterFixedValue(n) = mafParamFixed(i) : .ParameterMinValue(n) = mafParamMin(i) : .ParameterMaxValue(n) = mafParamMax(i)
                        .ParameterIncValue(n) = mafParamInc(i) : .ParameterOptimize(n) = mabParamOptimize(i)
                    End If
                    i += 1
                Next
            End With
            If tPart.Value Is moRatios AndAlso moAllocationMethod IsNot Nothing Then
                With moAllocationMethod
                    For n As Integer = 0 To .NumParameters - 1
                        If bAll Or bCurrent Then .ParameterValue(n) = mafParamValue(i)
                        If bAll Or bOptimized Then .SetParameterOptimizedValue(n, mafParamOptimized(i))
                        If bAll Then
                            .SetParameterFixedValue(n, mafParamFixed(i)) : .SetParameterMinValue(n, mafParamMin(i)) : .SetParameterMaxValue(n, mafParamMax(i))
                            .SetParameterIncrementValue(n, mafParamInc(i)) : .SetParameterOptimized(n, mabParamOptimize(i))
                        End If
                        i += 1
                    Next
                End With
            End If
        Next
        For Each oRanker As CITSRanker In mcolRankers
            For n As Integer = 0 To oRanker.SubRankers.Count - 1
                If bAll Or bCurrent Then oRanker.ParameterValue(n) = mafParamValue(i)
                If bAll Or bOptimized Then oRanker.ParameterOptimizedValue(n) = mafParamOptimized(i)
                If bAll Then
                    oRanker.ParameterFixedValue(n) = mafParamFixed(i) : oRanker.ParameterMinValue(n) = mafParamMin(i) : oRanker.ParameterMaxValue(n) = mafParamMax(i)
                    oRanker.ParameterIncValue(n) = mafParamInc(i) : oRanker.ParameterOptimize(n) = mabParamOptimize(i)
                End If
                i += 1
            Next
            oRanker.ApplyWeights()
        Next
    End Sub

    ''' <summary>Hands the whole parameter list back to the parts</summary>
    Public Sub SetChildsParameters()
        PushParameters(True, False, False)
    End Sub

    ''' <summary>Hands the current values to the parts (the allocation method sizes trades with them)</summary>
    Public Sub SetCurrentParameters()
        PushParameters(False, True, False)
    End Sub

    Public Sub SetOptimizedParameters()
        PushParameters(False, False, True)
    End Sub
#End Region

#Region " Condition parameters "
    Public ReadOnly Property NumFormulaParameters() As Integer
        Get
            Return moCondition.NumParameters
        End Get
    End Property
    Public ReadOnly Property FormulaParameter(ByVal nIndex As Integer) As String
        Get
            Return moCondition.ParameterName(nIndex)
        End Get
    End Property
    Public ReadOnly Property FormulaParameterName(ByVal nIndex As Integer) As String
        Get
            Return moCondition.ParameterName(nIndex)
        End Get
    End Property
    Public Property FormulaParameterOptimize(ByVal nIndex As Integer) As Boolean
        Get
            Return moCondition.ParameterOptimize(nIndex)
        End Get
        Set(ByVal value As Boolean)
            moCondition.ParameterOptimize(nIndex) = value
        End Set
    End Property
    Public Property FormulaParameterMinValue(ByVal nIndex As Integer) As Single
        Get
            Return moCondition.ParameterMinValue(nIndex)
        End Get
        Set(ByVal value As Single)
            moCondition.ParameterMinValue(nIndex) = value
        End Set
    End Property
    Public Property FormulaParameterMaxValue(ByVal nIndex As Integer) As Single
        Get
            Return moCondition.ParameterMaxValue(nIndex)
        End Get
        Set(ByVal value As Single)
            moCondition.ParameterMaxValue(nIndex) = value
        End Set
    End Property
    Public Property FormulaParameterIncValue(ByVal nIndex As Integer) As Single
        Get
            Return moCondition.ParameterIncValue(nIndex)
        End Get
        Set(ByVal value As Single)
            moCondition.ParameterIncValue(nIndex) = value
        End Set
    End Property
    ''' <summary>The default value, which is also the value the condition runs with</summary>
    Public Property FormulaParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Return moCondition.ParameterFixedValue(nIndex)
        End Get
        Set(ByVal value As Single)
            moCondition.ParameterFixedValue(nIndex) = value
            moCondition.ParameterValue(nIndex) = value
        End Set
    End Property
    Public Property FormulaParameterOptimizedValue(ByVal nIndex As Integer) As Single
        Get
            Return moCondition.ParameterOptimizedValue(nIndex)
        End Get
        Set(ByVal value As Single)
            moCondition.ParameterOptimizedValue(nIndex) = value
        End Set
    End Property

    Public Function FindFormulaParameter(ByVal sName As String) As Integer
        Return moCondition.FindParam(sName)
    End Function

    Public Sub AddFormulaParameter(ByVal sName As String, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fInc As Single, ByVal fDefault As Single)
        moCondition.AddParam(sName)
        Dim n As Integer = moCondition.NumParameters - 1
        moCondition.ParameterOptimize(n) = bOptimize
        moCondition.ParameterMinValue(n) = fMin
        moCondition.ParameterMaxValue(n) = fMax
        moCondition.ParameterIncValue(n) = fInc
        moCondition.ParameterFixedValue(n) = fDefault
        moCondition.ParameterValue(n) = fDefault
    End Sub

    Public Sub DeleteFormulaParameter(ByVal sName As String)
        Dim n As Integer = moCondition.FindParam(sName)
        If n >= 0 Then moCondition.DeleteParam(n)
    End Sub
#End Region

#Region " Strategies "
    ''' <summary>Whether the state trades the strategy: all, the portfolio simulation's setting, or the state's selection</summary>
    Public Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
        Select Case StrategiesMethod
            Case enuITSStrategiesMethod.enuAllStrategies
                Return True
            Case enuITSStrategiesMethod.enuPortSimSettings
                If goProfileIni Is Nothing Then Return True
                Dim sProfileStrategy As String = goProfileIni.LoadData("EquityParameters", "sStrategy", "All Strategies")
                Return String.Compare(sProfileStrategy, "All Strategies", True) = 0 OrElse String.Compare(sProfileStrategy, sStrategy, True) = 0
            Case Else
                Return mcolStrategies.Any(Function(o) o.Enabled AndAlso String.Compare(o.Name, sStrategy, True) = 0)
        End Select
    End Function

    ''' <summary>The automatic analysis: the strategy is used from dStartDate to dEndDate</summary>
    Public Sub SetStrategyUsageInterval(ByVal sStrategy As String, ByVal dStartDate As Date, ByVal dEndDate As Date)
        Dim colIntervals As List(Of KeyValuePair(Of Date, Date)) = Nothing
        If Not mcolStrategyIntervals.TryGetValue(sStrategy, colIntervals) Then
            colIntervals = New List(Of KeyValuePair(Of Date, Date))
            mcolStrategyIntervals.Add(sStrategy, colIntervals)
        End If
        colIntervals.Add(New KeyValuePair(Of Date, Date)(dStartDate, dEndDate))
    End Sub

    Public Function IsStrategiesEnabledForDate(ByVal sStrategy As String, ByVal dDate As Date) As Boolean
        Dim colIntervals As List(Of KeyValuePair(Of Date, Date)) = Nothing
        If Not mcolStrategyIntervals.TryGetValue(sStrategy, colIntervals) Then Return False
        Return colIntervals.Any(Function(t) dDate >= t.Key AndAlso dDate <= t.Value)
    End Function

    ''' <summary>Enables the strategies that the automatic analysis uses on dDate, and disables the rest</summary>
    Public Sub SetStrategiesEnabledForDate(ByVal dDate As Date)
        For Each oRecord As CStrategyRecord In mcolStrategies
            oRecord.Enabled = IsStrategiesEnabledForDate(oRecord.Name, dDate)
        Next
        For Each sStrategy As String In mcolStrategyIntervals.Keys
            If IsStrategiesEnabledForDate(sStrategy, dDate) AndAlso Not mcolStrategies.Any(Function(o) String.Compare(o.Name, sStrategy, True) = 0) Then
                mcolStrategies.Add(New CStrategyRecord(sStrategy, True, True))
            End If
        Next
    End Sub

    Public Sub ClearAutomaticData()
        mcolStrategyIntervals.Clear()
    End Sub

    ''' <summary>A profile was opened: the selected strategies that it holds are marked so</summary>
    Public Sub ProfileOpened()
        If goVote Is Nothing Then Return
        Dim colProfile As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        For n As Integer = 0 To goVote.NumLocalStrategies - 1
            colProfile.Add(goVote.LocalStrategy(n))
        Next
        For Each oRecord As CStrategyRecord In mcolStrategies
            oRecord.InProfile = colProfile.Contains(oRecord.Name)
        Next
    End Sub

    Private Function ProfileSection() As String
        Return "ATM_" & MethodName() & "_" & msName
    End Function

    ''' <summary>The profile's own strategy selection for this state, where it has one</summary>
    Public Function LoadStrategiesFromProfile() As Boolean
        If goProfileIni Is Nothing Then Return False
        Dim sStrategies As String = goProfileIni.LoadData(ProfileSection(), "Strategies", String.Empty)
        If sStrategies = String.Empty Then Return False
        StrategiesMethod = enuITSStrategiesMethod.enuUserSelection
        mcolStrategies.Clear()
        For Each sStrategy As String In sStrategies.Split(","c)
            If sStrategy.Trim <> String.Empty Then mcolStrategies.Add(New CStrategyRecord(sStrategy.Trim, True, True))
        Next
        ProfileOpened()
        Return True
    End Function
#End Region

#Region " Load and save "
    Public Sub Load(ByVal oNode As XmlNode)
        msName = GetXMLValue(oNode, "@Name", msName)
        moCondition.Name = msName
        Enabled = Not String.Equals(GetXMLValue(oNode, "@Enabled", Boolean.TrueString), Boolean.FalseString, StringComparison.OrdinalIgnoreCase)
        msSymbol = GetXMLValue(oNode, "@Symbol")
        Concurrent = IsTrue(oNode, "@Concurrent")
        CountOpenPositions = IsTrue(oNode, "@CountOpenPositions")
        CloseAllTradesWhenEntering = IsTrue(oNode, "@CloseAllTradesWhenEntering")
        CloseAllTradesWhenLeaving = IsTrue(oNode, "@CloseAllTradesWhenLeaving")
        OptimizeStrategies = IsTrue(oNode, "@OptimizeStrategies")
        StrategiesMethod = CType(StringToIntegerUS(GetXMLValue(oNode, "@StrategiesMethod", "0")), enuITSStrategiesMethod)
        SymbolsMethod = CType(StringToIntegerUS(GetXMLValue(oNode, "@SymbolsMethod", "0")), enuITSSymbolsMethod)
        OptimizationMethod = CType(StringToIntegerUS(GetXMLValue(oNode, "@OptimizationMethod", "0")), enuITSOptimizationMethod)
        BisectionConvergencePerc = CDec(StringToNumericUS(GetXMLValue(oNode, "@BisectionConvergencePerc", "0.01")))

        LoadConditionParameters(moRatios, oNode.SelectSingleNode("AllocationRatios"))
        Dim oCondNode As XmlNode = oNode.SelectSingleNode("Condition")
        If oCondNode IsNot Nothing Then
            moCondition.LongsFormula = GetXMLValue(oCondNode, "@LongsFormula")
            LoadConditionParameters(moCondition, oCondNode)
        End If

        ' The allocation method: a copy of the listed one of that class, with the stored parameters
        Dim oAllocNode As XmlNode = oNode.SelectSingleNode("AllocationMethod")
        If oAllocNode IsNot Nothing Then
            Dim sProgID As String = GetXMLValue(oAllocNode, "@ProgID")
            Dim oListed As CSimulationMethodBase = CITSManager.Instance.AllocationMethods.FirstOrDefault(Function(o) String.Compare(o.GetType().FullName, sProgID, True) = 0)
            If oListed IsNot Nothing Then
                moAllocationMethod = oListed.Clone(True)
                Dim n As Integer = 0
                For Each oParam As XmlNode In oAllocNode.SelectNodes("Parameters/Parameter")
                    If n >= moAllocationMethod.NumParameters Then Exit For
                    moAllocationMethod.SetParameterOptimized(n, IsTrue(oParam, "@Optimize"))
                    moAllocationMethod.SetParameterMinValue(n, StringToNumericUS(GetXMLValue(oParam, "@Min", "0")))
                    moAllocationMethod.SetParameterMaxValue(n, StringToNumericUS(GetXMLValue(oParam, "@Max", "0")))
                    moAllocationMethod.SetParameterIncrementValue(n, StringToNumericUS(GetXMLValue(oParam, "@Inc", "0")))
                    moAllocationMethod.SetParameterFixedValue(n, StringToNumericUS(GetXMLValue(oParam, "@Def", "0")))
                    moAllocationMethod.SetParameterOptimizedValue(n, StringToNumericUS(GetXMLValue(oParam, "@Opt", "0")))
                    moAllocationMethod.ParameterValue(n) = If(moAllocationMethod.ParameterOptimized(n), moAllocationMethod.ParameterOptimizeValue(n), moAllocationMethod.ParameterFixedValue(n))
                    n += 1
                Next
            Else
                CallaRo.modOTError.Log("Market state {0}: allocation method {1} is not listed", msName, sProgID)
            End If
        End If

        mcolFilters.Clear()
        For Each oFilterNode As XmlNode In oNode.SelectNodes("Filters/Filter")
            Dim oFilter As New CITSFilter(GetXMLValue(oFilterNode, "@Name"), MethodName())
            oFilter.Load(oFilterNode)
            mcolFilters.Add(oFilter)
        Next
        mcolRankers.Clear()
        For Each oRankerNode As XmlNode In oNode.SelectNodes("Rankers/Ranker")
            Dim oRanker As New CITSRanker(MethodName())
            oRanker.Load(oRankerNode)
            mcolRankers.Add(oRanker)
        Next
        If mcolRankers.Count = 0 Then mcolRankers.Add(New CITSRanker(MethodName()))

        mcolStrategies.Clear()
        For Each oStrategyNode As XmlNode In oNode.SelectNodes("Strategies/Strategy")
            mcolStrategies.Add(New CStrategyRecord(GetXMLValue(oStrategyNode, "@Name"), IsTrue(oStrategyNode, "@Enabled"), True))
        Next
        mcolUserSymbols.Clear()
        For Each oSymbolNode As XmlNode In oNode.SelectNodes("Symbols/Symbol")
            Dim oSymbol As New CUserSymbol(GetXMLValue(oSymbolNode, "@Name"), IsTrue(oSymbolNode, "@Exclusive"))
            mcolUserSymbols(oSymbol.Symbol) = oSymbol
        Next
        RebuildParametersList()
    End Sub

    Private Shared Function IsTrue(ByVal oNode As XmlNode, ByVal sPath As String) As Boolean
        Return String.Compare(GetXMLValue(oNode, sPath), Boolean.TrueString, True) = 0
    End Function

    Private Shared Sub LoadConditionParameters(ByVal oCondition As CITSVBACondition, ByVal oNode As XmlNode)
        If oNode Is Nothing Then Return
        For Each oParam As XmlNode In oNode.SelectNodes("Parameters/Parameter")
            Dim sName As String = GetXMLValue(oParam, "@Name")
            Dim n As Integer = oCondition.FindParam(sName)
            If n < 0 Then
                oCondition.AddParam(sName)
                n = oCondition.NumParameters - 1
            End If
            oCondition.ParameterOptimize(n) = IsTrue(oParam, "@Optimize")
            oCondition.ParameterMinValue(n) = StringToNumericUS(GetXMLValue(oParam, "@Min", "0"))
            oCondition.ParameterMaxValue(n) = StringToNumericUS(GetXMLValue(oParam, "@Max", "0"))
            oCondition.ParameterIncValue(n) = StringToNumericUS(GetXMLValue(oParam, "@Inc", "0"))
            oCondition.ParameterFixedValue(n) = StringToNumericUS(GetXMLValue(oParam, "@Def", "0"))
            oCondition.ParameterOptimizedValue(n) = StringToNumericUS(GetXMLValue(oParam, "@Opt", "0"))
            oCondition.ParameterValue(n) = If(oCondition.ParameterOptimize(n), oCondition.ParameterOptimizedValue(n), oCondition.ParameterFixedValue(n))
        Next
    End Sub

    ''' <summary>
    ''' Writes the state into the MarketState element the method has opened. Without
    ''' bKeepStrategiesSettings the strategy selection goes to the profile instead of the file.
    ''' </summary>
    Public Sub Save(ByVal oXML As XmlTextWriter, ByVal bKeepStrategiesSettings As Boolean)
        SetChildsParameters()
        With oXML
            .WriteAttributeString("Name", msName)
            .WriteAttributeString("Enabled", Enabled.ToString)
            .WriteAttributeString("Symbol", msSymbol)
            .WriteAttributeString("Concurrent", Concurrent.ToString)
            .WriteAttributeString("CountOpenPositions", CountOpenPositions.ToString)
            .WriteAttributeString("CloseAllTradesWhenEntering", CloseAllTradesWhenEntering.ToString)
            .WriteAttributeString("CloseAllTradesWhenLeaving", CloseAllTradesWhenLeaving.ToString)
            .WriteAttributeString("OptimizeStrategies", OptimizeStrategies.ToString)
            .WriteAttributeString("StrategiesMethod", NumericToUS(CInt(StrategiesMethod)))
            .WriteAttributeString("SymbolsMethod", NumericToUS(CInt(SymbolsMethod)))
            .WriteAttributeString("OptimizationMethod", NumericToUS(CInt(OptimizationMethod)))
            .WriteAttributeString("BisectionConvergencePerc", NumericToUS(BisectionConvergencePerc))

            XMLNewLine(oXML, 3)
            .WriteStartElement("AllocationRatios")
            moRatios.Save(oXML, 4)
            .WriteEndElement()
            XMLNewLine(oXML, 3)
            .WriteStartElement("Condition")
            moCondition.Save(oXML, 4)
            .WriteEndElement()

            If moAllocationMethod IsNot Nothing Then
                XMLNewLine(oXML, 3)
                .WriteStartElement("AllocationMethod")
                .WriteAttributeString("ProgID", moAllocationMethod.GetType().FullName)
                .WriteStartElement("Parameters")
                For n As Integer = 0 To moAllocationMethod.NumParameters - 1
                    XMLNewLine(oXML, 4)
                    .WriteStartElement("Parameter")
                    .WriteAttributeString("Name", moAllocationMethod.ParameterName(n))
                    .WriteAttributeString("Optimize", moAllocationMethod.ParameterOptimized(n).ToString)
                    .WriteAttributeString("Min", NumericToUS(moAllocationMethod.ParameterMinValue(n)))
                    .WriteAttributeString("Max", NumericToUS(moAllocationMethod.ParameterMaxValue(n)))
                    .WriteAttributeString("Inc", NumericToUS(moAllocationMethod.ParameterIncrementValue(n)))
                    .WriteAttributeString("Def", NumericToUS(moAllocationMethod.ParameterFixedValue(n)))
                    .WriteAttributeString("Opt", NumericToUS(moAllocationMethod.ParameterOptimizeValue(n)))
                    .WriteEndElement()
                Next
                .WriteEndElement()
                .WriteEndElement()
            End If

            XMLNewLine(oXML, 3)
            .WriteStartElement("Filters")
            For Each oFilter As CITSFilter In mcolFilters
                XMLNewLine(oXML, 4)
                oFilter.Save(oXML, 4)
            Next
            .WriteEndElement()
            XMLNewLine(oXML, 3)
            .WriteStartElement("Rankers")
            For Each oRanker As CITSRanker In mcolRankers
                oRanker.Save(oXML, 4)
            Next
            .WriteEndElement()

            If bKeepStrategiesSettings OrElse goProfileIni Is Nothing Then
                XMLNewLine(oXML, 3)
                .WriteStartElement("Strategies")
                For Each oRecord As CStrategyRecord In mcolStrategies
                    XMLNewLine(oXML, 4)
                    .WriteStartElement("Strategy")
                    .WriteAttributeString("Name", oRecord.Name)
                    .WriteAttributeString("Enabled", oRecord.Enabled.ToString)
                    .WriteEndElement()
                Next
                .WriteEndElement()
            Else
                goProfileIni.SaveData(ProfileSection(), "Strategies", If(StrategiesMethod = enuITSStrategiesMethod.enuUserSelection, EnabledStrategiesCSV, String.Empty))
            End If

            XMLNewLine(oXML, 3)
            .WriteStartElement("Symbols")
            For Each oSymbol As CUserSymbol In mcolUserSymbols.Values
                XMLNewLine(oXML, 4)
                .WriteStartElement("Symbol")
                .WriteAttributeString("Name", oSymbol.Symbol)
                .WriteAttributeString("Exclusive", oSymbol.Exclusive.ToString)
                .WriteEndElement()
            Next
            .WriteEndElement()
        End With
    End Sub
#End Region

#Region " Scripts "
    Private Function ConditionFunctionName(ByVal sProject As String) As String
        Return CALMEVIA.CIDE.ScriptNameFix("_" & sProject & "_" & msName & "_MarketState")
    End Function

    ''' <summary>Writes the condition's, filters' and sub-rankers' scripts; True where any was written</summary>
    Public Function SaveScript(ByVal sProject As String) As Boolean
        Dim bSaved As Boolean
        If Formula.Trim <> String.Empty Then
            Dim sScript As String = CALMEVIA.CIDE.GetScriptDirective(enumVBAScriptType.enuITSMarketState) & vbCrLf & moCondition.Script()
            CALMEVIA.CIDE.SaveScript(enumVBAScriptType.enuITSMarketState, sProject, ConditionFunctionName(sProject), sScript, True, True)
            bSaved = True
        End If
        For Each oFilter As CITSFilter In mcolFilters
            bSaved = bSaved Or oFilter.SaveScript(sProject, msName)
        Next
        For Each oRanker As CITSRanker In mcolRankers
            bSaved = bSaved Or oRanker.SaveScript(sProject, msName)
        Next
        Return bSaved
    End Function

    Public Function ScriptFilesOutdated(ByVal sProject As String, ByVal dLastModified As Date) As Boolean
        If Formula.Trim <> String.Empty Then
            Dim sFile As String = CALMEVIA.CIDE.GetScriptFile(enumVBAScriptType.enuITSMarketState, sProject, ConditionFunctionName(sProject))
            If Not File.Exists(sFile) OrElse dLastModified > File.GetLastWriteTime(sFile) Then Return True
        End If
        If mcolFilters.Any(Function(o) o.ScriptFilesOutdated(sProject, msName, dLastModified)) Then Return True
        Return mcolRankers.Any(Function(o) o.ScriptFilesOutdated(sProject, msName, dLastModified))
    End Function

    Public Sub BindVBA(ByVal sProject As String)
        DisposeVBA()
        If Formula.Trim <> String.Empty Then
            Dim sPath As String = modAppUtils.UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuITSMarketState, sProject)
            moConditionFunc = New CALMEVIA.CVBAFuncBool(sPath & "\" & ConditionFunctionName(sProject))
        End If
        For Each oFilter As CITSFilter In mcolFilters
            oFilter.BindVBA(sProject, msName)
        Next
        For Each oRanker As CITSRanker In mcolRankers
            oRanker.BindVBA(sProject, msName)
        Next
    End Sub

    Public Sub DisposeVBA()
        If moConditionFunc IsNot Nothing Then
            moConditionFunc.Dispose()
            moConditionFunc = Nothing
        End If
        For Each oFilter As CITSFilter In mcolFilters
            oFilter.DisposeVBA()
        Next
        For Each oRanker As CITSRanker In mcolRankers
            oRanker.DisposeVBA()
        Next
    End Sub
#End Region

#Region " Simulation "
    ' The condition on the state's symbol, one value per bar (Nothing where it has no formula or
    ' cannot be worked out), with the symbol's data
    Private Function ConditionValues(ByVal oDPCache As IDPCache, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oLogFile As StreamWriter, ByRef oDP As CNSDPBase) As Boolean()
        If Formula.Trim = String.Empty OrElse moConditionFunc Is Nothing Then Return Nothing
        Dim nType As enuSymbolType = If(msSymbol.StartsWith("$"), enuSymbolType.Index, enuSymbolType.Stock)
        oDP = oDPCache.GetDP(msSymbol, String.Empty, String.Empty, nType, msSymbol, nType, Nothing, nPeriodicity, nCompression)
        Dim abData() As Boolean = Nothing
        If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse Not moConditionFunc.GetBooleanDataWithParameters(oDP, 0, oDP.NumRec - 1, moCondition.ParameterValue, Nothing, Nothing, abData) Then
            If oLogFile IsNot Nothing Then oLogFile.WriteLine("{0}: market state {1}: the condition on {2} cannot be worked out", Now, msName, msSymbol)
            Return New Boolean() {}
        End If
        Return abData
    End Function

    ' Whether the condition holds on the date (on the last bar at or before it)
    Private Shared Function ConditionOn(ByVal abData() As Boolean, ByVal oDP As CNSDPBase, ByVal dDate As Date) As Boolean
        If abData.Length = 0 Then Return False
        For nRec As Integer = oDP.NumRec - 1 To 0 Step -1
            If oDP.Date(nRec) <= dDate Then Return nRec < abData.Length AndAlso abData(nRec)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Marks the dates on which the state is active: the first column takes the index nMS of the
    ''' first active state of each date. A state without condition is active on every date still
    ''' free and answers False; True where its condition was worked out.
    ''' </summary>
    Public Function CalculateMarketStateValues(ByVal nMS As Integer, ByVal adSimDates() As Date, ByVal arrMarketStateValues As Short(,), ByVal oDPCache As IDPCache,
                                               ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oLogFile As StreamWriter, ByVal bHistoricalSimulation As Boolean) As Boolean
        Dim oDP As CNSDPBase = Nothing
        Dim abData() As Boolean = ConditionValues(oDPCache, nPeriodicity, nCompression, oLogFile, oDP)
        For nDate As Integer = 0 To adSimDates.Length - 1
            If arrMarketStateValues(nDate, 0) >= 0 Then Continue For
            If abData Is Nothing OrElse ConditionOn(abData, oDP, adSimDates(nDate)) Then arrMarketStateValues(nDate, 0) = CShort(nMS)
        Next
        Return abData IsNot Nothing
    End Function

    ''' <summary>Concurrent states: 1 on each date the state is active (always, without condition), else 0</summary>
    Public Function CalculateMarketStateValues(ByVal nMS As Integer, ByVal adSimDates() As Date, ByVal arrMarketStateValues As Short(,,), ByVal colMarketStates As List(Of CITSMarketState),
                                               ByVal oDPCache As IDPCache, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oLogFile As StreamWriter, ByVal bHistoricalSimulation As Boolean) As Boolean
        Dim oDP As CNSDPBase = Nothing
        Dim abData() As Boolean = ConditionValues(oDPCache, nPeriodicity, nCompression, oLogFile, oDP)
        For nDate As Integer = 0 To adSimDates.Length - 1
            arrMarketStateValues(nDate, nMS, 0) = CShort(If(abData Is Nothing OrElse ConditionOn(abData, oDP, adSimDates(nDate)), 1, 0))
        Next
        Return abData IsNot Nothing
    End Function

    ''' <summary>
    ''' The orders the state may take: exits, and the entries of its strategies and symbols (none of
    ''' them exclusive to another state) that each enabled filter lets through on the signal's bar
    ''' </summary>
    Public Sub FilterOrders(ByVal aoEquityOrders() As CEquityOrder, ByVal dCurrentDate As Date, ByVal dNextDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                            ByVal setExcludeSymbols As HashSet(Of String), ByVal oDPCache As IDPCache, ByVal oLogFile As StreamWriter, ByRef aoFilteredOrders() As CEquityOrder, ByVal sLogInfo As StringBuilder)
        Dim colOrders As New List(Of CEquityOrder)
        For Each oOrder As CEquityOrder In If(aoEquityOrders, New CEquityOrder() {})
            If oOrder.bExit Then
                colOrders.Add(oOrder)
                Continue For
            End If
            Dim sReason As String = Nothing
            If Not IsStrategyEnabled(oOrder.sStrategy) Then
                sReason = "strategy " & oOrder.sStrategy & " not traded"
            ElseIf SymbolsMethod = enuITSSymbolsMethod.enuUserSelection AndAlso Not mcolUserSymbols.ContainsKey(oOrder.sSymbol) Then
                sReason = "symbol not selected"
            ElseIf setExcludeSymbols IsNot Nothing AndAlso setExcludeSymbols.Contains(oOrder.sSymbol) Then
                sReason = "symbol exclusive to another market state"
            Else
                For Each oFilter As CITSFilter In mcolFilters
                    If oFilter.Enabled AndAlso Not FilterPasses(oFilter, oOrder, nPeriodicity, nCompression, oDPCache) Then
                        sReason = "filter " & oFilter.Name
                        Exit For
                    End If
                Next
            End If
            If sReason Is Nothing Then
                colOrders.Add(oOrder)
            Else
                If sLogInfo IsNot Nothing Then sLogInfo.AppendLine(String.Format("{0}: market state {1} filtered {2} {3} ({4})", oOrder.dDate, msName, oOrder.sStrategy, oOrder.sSymbol, sReason))
            End If
        Next
        aoFilteredOrders = colOrders.ToArray()
    End Sub

    Private Function FilterPasses(ByVal oFilter As CITSFilter, ByVal oOrder As CEquityOrder, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPCache As IDPCache) As Boolean
        Dim sFormula As String = If(oOrder.bLong, oFilter.LongsFormula, oFilter.ShortsFormula)
        If sFormula.Trim = String.Empty Then Return True
        Dim oFunc As CALMEVIA.CBoolFunctionBase = If(oOrder.bLong, oFilter.LongsVBAFunction, oFilter.ShortsVBAFunction)
        Dim oDP As CNSDPBase = oDPCache.GetDP(oOrder.sSymbol, oOrder.sCountry, oOrder.sExchange, oOrder.nSymbolType, oOrder.sBaseSymbol, oOrder.nBaseSymbolType, oOrder.oTradeOnSymbolX, nPeriodicity, nCompression)
        Dim abData() As Boolean = Nothing
        If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse Not oFunc.GetBooleanDataWithParameters(oDP, 0, oDP.NumRec - 1, oFilter.ParameterValue, Nothing, Nothing, abData) Then Return False
        Return ConditionOn(abData, oDP, oOrder.dSigDate)
    End Function

    ''' <summary>Exits first, then the entries by their rank (the ranker's score, best first); without ranker in their order</summary>
    Public Sub RankOrders(ByVal aoEquityOrders() As CEquityOrder, ByVal dCurrentDate As Date, ByVal dNextDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                          ByVal oDPCache As IDPCache, ByVal oLogFile As StreamWriter, ByVal bRightEdge As Boolean, ByRef aoRankedOrders() As CEquityOrder)
        Dim aoOrders() As CEquityOrder = If(aoEquityOrders, New CEquityOrder() {})
        Dim colEntries As List(Of CEquityOrder) = aoOrders.Where(Function(o) Not o.bExit).ToList()
        Dim oRanker As CITSRanker = UsedRanker
        If oRanker IsNot Nothing AndAlso oRanker.SubRankers.Any(Function(o) o.Enabled) Then
            For Each oOrder As CEquityOrder In colEntries
                oOrder.fRankValue = oRanker.RankValue(oOrder, nPeriodicity, nCompression, oDPCache)
            Next
            ' A stable sort: equal ranks keep their order
            colEntries = colEntries.Select(Function(o, n) New KeyValuePair(Of Integer, CEquityOrder)(n, o)).OrderByDescending(Function(t) If(Single.IsNaN(t.Value.fRankValue), Single.MinValue, t.Value.fRankValue)).ThenBy(Function(t) t.Key).Select(Function(t) t.Value).ToList()
        End If
        aoRankedOrders = aoOrders.Where(Function(o) o.bExit).Concat(colEntries).ToArray()
    End Sub

    ''' <summary>
    ''' Applies the allocation ratios to the ranked entries of the bar (from dCurrentDate to dNextDate): at most Max Positions positions (0: any),
    ''' of which at most Long % long and Short % short (0: none), and at most Max New Positions new
    ''' ones a bar (0: any); the open positions count where CountOpenPositions is set. Exits pass.
    ''' </summary>
    Public Sub ApplyMarketState(ByVal aoEquityOrders() As CEquityOrder, ByVal dCurrentDate As Date, ByVal dNextDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), ByVal nNumOpenPositionsLong As Integer, ByVal nNumOpenPositionsShort As Integer,
                                ByVal oDPCache As IDPCache, ByVal oLogFile As StreamWriter, ByRef aoAppliedOrders() As CEquityOrder, ByVal sLogInfo As StringBuilder)
        Dim fMax As Single = moRatios.ParameterValue(0), fLongPct As Single = moRatios.ParameterValue(1), fShortPct As Single = moRatios.ParameterValue(2), fMaxNew As Single = moRatios.ParameterValue(3)
        Dim nLong As Integer = If(CountOpenPositions, nNumOpenPositionsLong, 0)
        Dim nShort As Integer = If(CountOpenPositions, nNumOpenPositionsShort, 0)
        Dim nNew As Integer = 0
        Dim colOrders As New List(Of CEquityOrder)
        For Each oOrder As CEquityOrder In If(aoEquityOrders, New CEquityOrder() {})
            If Not oOrder.bExit AndAlso (oOrder.dDate < dCurrentDate OrElse oOrder.dDate >= dNextDate) Then Continue For
            If oOrder.bExit OrElse Not oOrder.bNewPosition Then
                colOrders.Add(oOrder)
                Continue For
            End If
            Dim fSidePct As Single = If(oOrder.bLong, fLongPct, fShortPct)
            Dim nSide As Integer = If(oOrder.bLong, nLong, nShort)
            Dim bRefused As Boolean = fSidePct <= 0 OrElse
                (fMax > 0 AndAlso (nLong + nShort >= fMax OrElse nSide >= Math.Floor(fMax * fSidePct / 100.0F))) OrElse
                (fMaxNew > 0 AndAlso nNew >= fMaxNew)
            If bRefused Then
                If sLogInfo IsNot Nothing Then sLogInfo.AppendLine(String.Format("{0}: market state {1} refused {2} {3} (allocation ratios)", oOrder.dDate, msName, oOrder.sStrategy, oOrder.sSymbol))
                Continue For
            End If
            colOrders.Add(oOrder)
            nNew += 1
            If oOrder.bLong Then nLong += 1 Else nShort += 1
        Next
        aoAppliedOrders = colOrders.ToArray()
    End Sub
#End Region

End Class
