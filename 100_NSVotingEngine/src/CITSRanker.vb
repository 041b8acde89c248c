Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports PelviLix.modDBUtils
Imports PelviLix.modXmlUtils

''' <summary>
''' The ranker of a market state's trades (CITSMarketState.Rankers, UsedRanker): its sub-rankers,
''' each scoring an entry with a script, and one weight parameter per sub-ranker (index i is the
''' weight of sub-ranker i). An entry's rank is the weighted sum of its sub-rankers' scores, each
''' turned so that higher is better (descending as it is, ascending negated, smart by its size),
''' scaled to 0..1 over the day's entries where ScaleIndicatorValues is set; a score outside a
''' sub-ranker's range (where it has one) ranks the entry last. In no folder of this part: written
''' for this project from its callers (the market state, the method editor, CEquity).
''' </summary>
Public Class CITSRanker
    Implements IDisposable

    Public ReadOnly SubRankers As New List(Of CITSSubRanker)
    Public ScaleIndicatorValues As Boolean

    Public ParameterValue() As Single = {}
    Public ParameterFixedValue() As Single = {}
    Public ParameterOptimizedValue() As Single = {}
    Public ParameterMinValue() As Single = {}
    Public ParameterMaxValue() As Single = {}
    Public ParameterIncValue() As Single = {}
    Public ParameterOptimize() As Boolean = {}

    Private ReadOnly msMethodName As String
    ' The scores that PrepareSubRankers worked out, by entry, and each sub-ranker's range over them
    Private mcolScores As New Dictionary(Of CEquityOrder, Single())
    Private mafMin() As Single = {}, mafMax() As Single = {}

    Public Sub New(ByVal sMethodName As String)
        msMethodName = sMethodName
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
    End Sub

    ''' <summary>A ranker with nothing to rank by</summary>
    Public ReadOnly Property ObsoleteRanker() As Boolean
        Get
            Return SubRankers.Count = 0
        End Get
    End Property

    Public Function GetSubRanker(ByVal sName As String) As CITSSubRanker
        Return SubRankers.FirstOrDefault(Function(o) String.Compare(o.Name, sName, True) = 0)
    End Function

    Public Sub AddSubRanker(ByVal oSubRanker As CITSSubRanker)
        SubRankers.Add(oSubRanker)
        Dim n As Integer = SubRankers.Count
        ReDim Preserve ParameterValue(n - 1), ParameterFixedValue(n - 1), ParameterOptimizedValue(n - 1), ParameterMinValue(n - 1), ParameterMaxValue(n - 1), ParameterIncValue(n - 1), ParameterOptimize(n - 1)
        Dim fWeight As Single = If(oSubRanker.Weight = 0, 1, oSubRanker.Weight)
        ParameterValue(n - 1) = fWeight : ParameterFixedValue(n - 1) = fWeight : ParameterOptimizedValue(n - 1) = fWeight
        ParameterMinValue(n - 1) = 0 : ParameterMaxValue(n - 1) = 10 : ParameterIncValue(n - 1) = 1
        ApplyWeights()
    End Sub

    Public Sub RemoveSubRanker(ByVal oSubRanker As CITSSubRanker)
        Dim nAt As Integer = SubRankers.IndexOf(oSubRanker)
        If nAt < 0 Then Return
        SubRankers.RemoveAt(nAt)
        ParameterValue = Without(ParameterValue, nAt) : ParameterFixedValue = Without(ParameterFixedValue, nAt) : ParameterOptimizedValue = Without(ParameterOptimizedValue, nAt)
        ParameterMinValue = Without(ParameterMinValue, nAt) : ParameterMaxValue = Without(ParameterMaxValue, nAt) : ParameterIncValue = Without(ParameterIncValue, nAt)
        ParameterOptimize = Without(ParameterOptimize, nAt)
        oSubRanker.Dispose()
    End Sub

    Private Shared Function Without(Of T)(ByVal aValues() As T, ByVal nAt As Integer) As T()
        Return aValues.Where(Function(o, n) n <> nAt).ToArray()
    End Function

    Public Sub EnableSubRanker(ByVal sName As String, ByVal bEnabled As Boolean)
        Dim oSubRanker As CITSSubRanker = GetSubRanker(sName)
        If oSubRanker IsNot Nothing Then oSubRanker.Enabled = bEnabled
    End Sub

    ''' <summary>The sub-ranker's weight: optimized or not, its range and its default</summary>
    Public Sub SetSubRankerParameters(ByVal oSubRanker As CITSSubRanker, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fInc As Single, ByVal fDefault As Single)
        Dim n As Integer = SubRankers.IndexOf(oSubRanker)
        If n < 0 Then Return
        ParameterOptimize(n) = bOptimize
        ParameterMinValue(n) = fMin : ParameterMaxValue(n) = fMax : ParameterIncValue(n) = fInc
        ParameterFixedValue(n) = fDefault : ParameterValue(n) = fDefault
        ApplyWeights()
    End Sub

    ''' <summary>Hands the current weights to the sub-rankers</summary>
    Friend Sub ApplyWeights()
        For n As Integer = 0 To SubRankers.Count - 1
            SubRankers(n).Weight = ParameterValue(n)
        Next
    End Sub

    ''' <summary>The rank as formulas: weight * (formula) for each sub-ranker (each enabled one, unless bAllSubRankers)</summary>
    Public Sub GetWeigthedFormulasWithCurrentParams(ByVal bAllSubRankers As Boolean, ByRef sLongFormulas As String, ByRef sShortFormulas As String)
        Dim colLong As New List(Of String), colShort As New List(Of String)
        For n As Integer = 0 To SubRankers.Count - 1
            Dim oSubRanker As CITSSubRanker = SubRankers(n)
            If Not (oSubRanker.Enabled Or bAllSubRankers) Then Continue For
            If oSubRanker.LongsFormula <> String.Empty Then colLong.Add(NumericToUS(ParameterValue(n)) & " * (" & oSubRanker.LongsFormulaWithCurrentParams & ")")
            If oSubRanker.ShortsFormula <> String.Empty Then colShort.Add(NumericToUS(ParameterValue(n)) & " * (" & oSubRanker.ShortsFormulaWithCurrentParams & ")")
        Next
        sLongFormulas = String.Join(" + ", colLong)
        sShortFormulas = String.Join(" + ", colShort)
    End Sub

    ''' <summary>Works out the enabled sub-rankers' scores of the entries, and each one's range over them</summary>
    Public Sub PrepareSubRankers(ByVal aoEquityOrders() As CEquityOrder, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPCache As IDPCache, ByVal oLogFile As StreamWriter)
        mcolScores = New Dictionary(Of CEquityOrder, Single())
        ReDim mafMin(SubRankers.Count - 1), mafMax(SubRankers.Count - 1)
        For n As Integer = 0 To SubRankers.Count - 1
            mafMin(n) = Single.MaxValue : mafMax(n) = Single.MinValue
        Next
        For Each oOrder As CEquityOrder In If(aoEquityOrders, New CEquityOrder() {})
            If oOrder.bExit OrElse mcolScores.ContainsKey(oOrder) Then Continue For
            Dim afScores(SubRankers.Count - 1) As Single
            For n As Integer = 0 To SubRankers.Count - 1
                afScores(n) = If(SubRankers(n).Enabled, SubRankers(n).CalculateRankValue(oOrder, nPeriodicity, nCompression, oDPCache), Single.NaN)
                If Not Single.IsNaN(afScores(n)) Then
                    mafMin(n) = Math.Min(mafMin(n), afScores(n)) : mafMax(n) = Math.Max(mafMax(n), afScores(n))
                End If
            Next
            mcolScores(oOrder) = afScores
        Next
        If oLogFile IsNot Nothing Then oLogFile.WriteLine("{0}: ranker of {1}: {2} entries scored", Now, msMethodName, mcolScores.Count)
    End Sub

    ''' <summary>The entry's rank (higher is better); NaN where a score is missing or out of its sub-ranker's range</summary>
    Public Function RankValue(ByVal oOrder As CEquityOrder, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPCache As IDPCache) As Single
        Dim afScores() As Single = Nothing
        If Not mcolScores.TryGetValue(oOrder, afScores) Then afScores = Nothing
        Dim fRank As Single = 0
        For n As Integer = 0 To SubRankers.Count - 1
            Dim oSubRanker As CITSSubRanker = SubRankers(n)
            If Not oSubRanker.Enabled Then Continue For
            Dim fScore As Single = If(afScores IsNot Nothing, afScores(n), oSubRanker.CalculateRankValue(oOrder, nPeriodicity, nCompression, oDPCache))
            If Single.IsNaN(fScore) Then Return Single.NaN
            Dim fRangeMin As Single = If(oOrder.bLong, oSubRanker.RangeMinLong, oSubRanker.RangeMinShort)
            Dim fRangeMax As Single = If(oOrder.bLong, oSubRanker.RangeMaxLong, oSubRanker.RangeMaxShort)
            If fRangeMax > fRangeMin AndAlso (fScore < fRangeMin OrElse fScore > fRangeMax) Then Return Single.NaN
            If ScaleIndicatorValues AndAlso afScores IsNot Nothing AndAlso mafMax(n) > mafMin(n) Then fScore = (fScore - mafMin(n)) / (mafMax(n) - mafMin(n))
            Select Case If(oOrder.bLong, oSubRanker.LongsSortOrder, oSubRanker.ShortsSortOrder)
                Case CITSSubRanker.enuSortOrder.enuAscending
                    fScore = -fScore
                Case CITSSubRanker.enuSortOrder.enuSmart
                    fScore = Math.Abs(fScore)
            End Select
            fRank += ParameterValue(n) * fScore
        Next
        Return fRank
    End Function

#Region " Load and save "
    Public Sub Load(ByVal oNode As XmlNode)
        ScaleIndicatorValues = String.Compare(GetXMLValue(oNode, "@ScaleIndicatorValues"), Boolean.TrueString, True) = 0
        For Each oSubNode As XmlNode In oNode.SelectNodes("SubRankers/SubRanker")
            Dim oSubRanker As New CITSSubRanker(GetXMLValue(oSubNode, "@Name"), msMethodName)
            oSubRanker.Load(oSubNode)
            AddSubRanker(oSubRanker)
            ' The weight's default is the sub-ranker's; its range and optimized value stand beside
            Dim n As Integer = SubRankers.Count - 1
            Dim oWeight As XmlNode = oNode.SelectSingleNode("Weights/Weight[@Name=" & XPathLiteral(oSubRanker.Name) & "]")
            ParameterFixedValue(n) = oSubRanker.Weight
            If oWeight IsNot Nothing Then
                ParameterOptimize(n) = String.Compare(GetXMLValue(oWeight, "@Optimize"), Boolean.TrueString, True) = 0
                ParameterMinValue(n) = StringToNumericUS(GetXMLValue(oWeight, "@Min", "0"))
                ParameterMaxValue(n) = StringToNumericUS(GetXMLValue(oWeight, "@Max", "10"))
                ParameterIncValue(n) = StringToNumericUS(GetXMLValue(oWeight, "@Inc", "1"))
                ParameterOptimizedValue(n) = StringToNumericUS(GetXMLValue(oWeight, "@Opt", "0"))
            End If
            ParameterValue(n) = If(ParameterOptimize(n), ParameterOptimizedValue(n), ParameterFixedValue(n))
        Next
        ApplyWeights()
    End Sub

    Private Shared Function XPathLiteral(ByVal sValue As String) As String
        If Not sValue.Contains("'") Then Return "'" & sValue & "'"
        Return "concat('" & sValue.Replace("'", "', ""'"", '") & "')"
    End Function

    Public Sub Save(ByVal oXML As XmlTextWriter, ByVal nIndent As Integer)
        XMLNewLine(oXML, nIndent)
        oXML.WriteStartElement("Ranker")
        oXML.WriteAttributeString("ScaleIndicatorValues", ScaleIndicatorValues.ToString)
        XMLNewLine(oXML, nIndent + 1)
        oXML.WriteStartElement("SubRankers")
        For n As Integer = 0 To SubRankers.Count - 1
            SubRankers(n).Weight = ParameterFixedValue(n)
            SubRankers(n).Save(oXML, nIndent + 2)
        Next
        ApplyWeights()
        oXML.WriteEndElement()
        XMLNewLine(oXML, nIndent + 1)
        oXML.WriteStartElement("Weights")
        For n As Integer = 0 To SubRankers.Count - 1
            XMLNewLine(oXML, nIndent + 2)
            oXML.WriteStartElement("Weight")
            oXML.WriteAttributeString("Name", SubRankers(n).Name)
            oXML.WriteAttributeString("Optimize", ParameterOptimize(n).ToString)
            oXML.WriteAttributeString("Min", NumericToUS(ParameterMinValue(n)))
            oXML.WriteAttributeString("Max", NumericToUS(ParameterMaxValue(n)))
            oXML.WriteAttributeString("Inc", NumericToUS(ParameterIncValue(n)))
            oXML.WriteAttributeString("Opt", NumericToUS(ParameterOptimizedValue(n)))
            oXML.WriteEndElement()
        Next
        oXML.WriteEndElement()
        XMLNewLine(oXML, nIndent)
        oXML.WriteEndElement()
    End Sub
#End Region

#Region " Scripts "
    Public Function SaveScript(ByVal sProject As String, ByVal sMarketState As String) As Boolean
        Dim bSaved As Boolean
        For Each oSubRanker As CITSSubRanker In SubRankers
            bSaved = bSaved Or oSubRanker.SaveScript(sProject, sMarketState)
        Next
        Return bSaved
    End Function

    Public Function ScriptFilesOutdated(ByVal sProject As String, ByVal sMarketState As String, ByVal dLastModified As Date) As Boolean
        Return SubRankers.Any(Function(o) o.ScriptFilesOutdated(sProject, sMarketState, dLastModified))
    End Function

    Public Sub BindVBA(ByVal sProject As String, ByVal sMarketState As String)
        For Each oSubRanker As CITSSubRanker In SubRankers
            oSubRanker.BindVBA(sProject, sMarketState)
        Next
    End Sub

    Public Sub DisposeVBA()
        For Each oSubRanker As CITSSubRanker In SubRankers
            oSubRanker.DisposeVBA()
        Next
    End Sub
#End Region

End Class
