' Holds the settings of a strategy-finder run and compares two settings records. Each comparison
' walks the fields in a fixed order and returns the first non-zero result, so earlier fields take
' priority. CompareTo checks every field, while CompareToExceptRanking leaves out nTestPeriod,
' nTradeType, sRankBy, nRankingMethod and nPlotTop. Both finish with the same strategy-list test,
' which asks only whether each listed strategy also appears in the other record.
Imports System.Runtime.InteropServices
<StructLayout(LayoutKind.Sequential)>
<Guid("592504C6-9C59-40BA-96CE-79D1C3A2961B")>
Public Structure TypeHotStrategyFinderSettings

    Public nTestPeriod As enuSimulationPeriod

    Public nTradeType As enuTradeTypes
    Public nList As enuListRunOptions

    Public nNumBins As Integer

    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short


    Public sRankBy As String
    Public nRankingMethod As enuRankingMethod

    Public nPlotTop As Integer

    Public nStrategyExitType As enuStrategyExitType
    Public nStrategyOptimizationType As enuStrategyOptimizationType

    ''' <summary>
    ''' The comparisons read this many entries of asStrategiesToTest. When it is above zero, the
    ''' array must hold at least that many entries and both records' arrays must be non-null, or
    ''' AddRange and the indexer throw.
    ''' </summary>
    Public nNumStrategiesToTest As Integer
    Public asStrategiesToTest As String()

    Public Function CompareTo(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Dim nresult As Integer
        Dim nCtr1 As Integer
        ' Copies of the two strategy arrays, filled only when there are strategies to compare,
        ' used for their Contains lookup.
        Dim scStrategiesToTest As New Specialized.StringCollection
        Dim scofferingStrategiesToTest As New Specialized.StringCollection


        ' Enum CompareTo orders by the underlying numeric values.
        nresult = nTestPeriod.CompareTo(tSettings.nTestPeriod)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nTradeType.CompareTo(tSettings.nTradeType)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If
        nresult = nList.CompareTo(tSettings.nList)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nNumBins.CompareTo(tSettings.nNumBins)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nPeriodicity.CompareTo(tSettings.nPeriodicity)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nCompression.CompareTo(tSettings.nCompression)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If


        ' Select Case True takes the first matching case. Two strings are compared with
        ' culture-sensitive String.CompareTo, and two Nothing values tie. A Nothing on either side
        ' gives -1: this = "Mean" against other = Nothing returns -1, and so does the swapped
        ' call.
        Select Case True
            Case sRankBy IsNot Nothing And tSettings.sRankBy IsNot Nothing
                nresult = sRankBy.CompareTo(tSettings.sRankBy)
            Case sRankBy Is Nothing And tSettings.sRankBy Is Nothing
                nresult = 0
            Case sRankBy Is Nothing And tSettings.sRankBy IsNot Nothing
                nresult = -1
            Case sRankBy IsNot Nothing And tSettings.sRankBy Is Nothing
                nresult = -1

        End Select

        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If
        nresult = nRankingMethod.CompareTo(tSettings.nRankingMethod)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If


        nresult = nPlotTop.CompareTo(tSettings.nPlotTop)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If


        nresult = nStrategyExitType.CompareTo(tSettings.nStrategyExitType)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        nresult = nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If
        ' Order is ignored, Contains is case-sensitive, and it searches the other record's whole
        ' array, past its count too. With a count of 2, {"A","B"} against {"B","A"} gives 0, while
        ' against {"A","C"} it gives -1.
        If nNumStrategiesToTest > 0 Then
            scStrategiesToTest.AddRange(asStrategiesToTest)
            scofferingStrategiesToTest.AddRange(tSettings.asStrategiesToTest)
            For nCtr1 = 0 To nNumStrategiesToTest - 1
                If Not scofferingStrategiesToTest.Contains(scStrategiesToTest(nCtr1)) Then
                    CompareTo = -1
                    Exit Function
                End If
            Next
        End If
        ' nresult is 0 here, since every earlier field matched.
        CompareTo = nresult

    End Function

    ''' <summary>
    ''' Same as CompareTo but starts at nList, so records that differ only in the five left-out
    ''' fields compare as 0.
    ''' </summary>
    Public Function CompareToExceptRanking(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Dim nresult As Integer
        Dim nCtr1 As Integer
        Dim scStrategiesToTest As New Specialized.StringCollection
        Dim scofferingStrategiesToTest As New Specialized.StringCollection


        nresult = nList.CompareTo(tSettings.nList)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If

        nresult = nNumBins.CompareTo(tSettings.nNumBins)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If

        nresult = nPeriodicity.CompareTo(tSettings.nPeriodicity)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If

        nresult = nCompression.CompareTo(tSettings.nCompression)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If

        nresult = nStrategyExitType.CompareTo(tSettings.nStrategyExitType)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If

        nresult = nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If


        nresult = nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If nresult <> 0 Then
            CompareToExceptRanking = nresult
            Exit Function
        End If
        If nNumStrategiesToTest > 0 Then
            scStrategiesToTest.AddRange(asStrategiesToTest)
            scofferingStrategiesToTest.AddRange(tSettings.asStrategiesToTest)
            For nCtr1 = 0 To nNumStrategiesToTest - 1
                If Not scofferingStrategiesToTest.Contains(scStrategiesToTest(nCtr1)) Then
                    Return -1
                End If
            Next
        End If
        CompareToExceptRanking = nresult
    End Function

    ''' <summary>
    ''' Values start at 1, so a default nRankingMethod of 0 matches no member.
    ''' </summary>
    Enum enuRankingMethod
        enuMeanMinusStdDev = 1
        enuNumericalSort = 2
        enuMean = 3
        enuMedian = 4
        enuSum = 5
    End Enum


End Structure
