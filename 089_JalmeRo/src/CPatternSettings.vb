' Holds one pattern's settings (enabled flag, term, display flag, plot template, optional custom
' strength thresholds and sub-pattern settings) and gives them a total ordering and a deep-enough
' copy. CompareTo walks the fields in a fixed order and stops at the first difference, recursing
' into each sub-pattern through its own CompareTo. Clone copies the object field by field and then
' rebuilds the sub-pattern list with cloned entries, so the copy can change its sub-patterns
' without touching the original. The Pattern property reads through oPlotInfo, so oPlotInfo must
' be set before Pattern or CompareTo is used.
Imports CallaRo

Public Class CPatternSettings : Implements IComparable, ICloneable

    Friend sPatternID As String                         'Unique ID (different from UniqueID!!!)
    Friend bEnabled As Boolean
    Friend nPatternTerm As CPatternPlotManager.enuPatternTerm
    Friend bDisplayInFL As Boolean

    Friend bCPRM3 As Boolean
    Public bCustom As Boolean                           '// Added: 6/22/2000
    Friend oPlotInfo As PelviLix.CPlotTemplate

    Friend bCustomStrength As Boolean                   '// Added: 6/23/2000
    Friend anMinHits() As Integer                       '1-based!!; 1-5 (enuPatternPower)
    Friend anMinHitsAuto() As Integer                   '// Added: 11/17/2000
    ''' <summary>
    ''' Paired with anMinHits by power: CompareTo reads both arrays at the same index, nPower - 1,
    ''' for each power from enuOne to enuFive.
    ''' </summary>
    Friend afMinProfit() As Single
    Friend afMinProfitAuto() As Single

    '// Added: 7/28/2000
    Friend colStrength As SortedList
    ''' <summary>
    ''' Keys are looked up case-insensitively by the current culture. Both CompareTo and Clone look
    ''' entries up by their PatternCode, so each entry's key is expected to equal its PatternCode.
    ''' </summary>
    Public colSubPatterns As SortedList(Of String, CSubPatternSettings) = New SortedList(Of String, CSubPatternSettings)(StringComparer.CurrentCultureIgnoreCase) 'Added: 06/20/2019

    ''' <summary>
    ''' Order of keys: bEnabled, nPatternTerm, bDisplayInFL, plot area, plot type, plottable,
    ''' ProgID, bCustomStrength, per-power thresholds, sub-pattern count, then each sub-pattern.
    ''' sPatternID, bCustom, bCPRM3, colStrength and the Auto arrays do not affect the result.
    ''' </summary>
    Public Function CompareTo(oObject As Object) As Integer Implements IComparable.CompareTo

        ' A Nothing argument sorts before any instance, so this instance compares as greater.
        If (oObject Is Nothing) Then
            CompareTo = 1
            Exit Function
        End If

        ' Any other type throws, using the object's ToString as the parameter name.
        If Not (TypeOf oObject Is CPatternSettings) Then
            Throw New ArgumentException("Invalid object type (!=TypePatternPlotSettings).",
                                        oObject.ToString)
        End If

        Dim oOtherPS As CPatternSettings = oObject
        Dim i As Integer
        Dim nPower As enuPatternPower
        Dim oCondition As CSubPatternSettings

        i = bEnabled.CompareTo(oOtherPS.bEnabled)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = nPatternTerm.CompareTo(oOtherPS.nPatternTerm)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = bDisplayInFL.CompareTo(oOtherPS.bDisplayInFL)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = oPlotInfo.PlotArea.CompareTo(oOtherPS.oPlotInfo.PlotArea)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = oPlotInfo.Type.CompareTo(oOtherPS.oPlotInfo.Type)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = oPlotInfo.Plottable.CompareTo(oOtherPS.oPlotInfo.Plottable)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = oPlotInfo.ProgID.CompareTo(oOtherPS.oPlotInfo.ProgID)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        i = bCustomStrength.CompareTo(oOtherPS.bCustomStrength)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        'compare custom strengths only if both settings utilize them
        If (bCustomStrength) Then

            ' By this point both flags are equal. For each power, hits are compared before profit,
            ' so the lowest power with any difference decides.
            For nPower = enuPatternPower.enuOne To enuPatternPower.enuFive
                i = anMinHits(nPower - 1).CompareTo(oOtherPS.anMinHits(nPower - 1))
                If Not (i = 0) Then
                    CompareTo = i
                    Exit Function
                End If

                i = afMinProfit(nPower - 1).CompareTo(oOtherPS.afMinProfit(nPower - 1))
                If Not (i = 0) Then
                    CompareTo = i
                    Exit Function
                End If
            Next nPower

        End If

        ' Equal counts matter: with equal counts, finding every key of this list in the other
        ' means both hold the same set of codes.
        i = colSubPatterns.Count.CompareTo(oOtherPS.colSubPatterns.Count)
        If Not (i = 0) Then
            CompareTo = i
            Exit Function
        End If

        For Each oCondition In colSubPatterns.Values

            ' A code present here but absent in the other sorts this instance after it, whatever
            ' the code's value.
            If Not oOtherPS.colSubPatterns.ContainsKey(oCondition.PatternCode) Then
                CompareTo = 1
                Exit Function
            End If

            i = oCondition.CompareTo(oOtherPS.colSubPatterns(oCondition.PatternCode))
            If Not (i = 0) Then
                CompareTo = i
                Exit Function
            End If
        Next oCondition

        CompareTo = 0

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone

        Dim oCopy As CPatternSettings
        Dim oCondition As CSubPatternSettings

        ' MemberwiseClone is shallow, so the threshold arrays, oPlotInfo and colStrength stay
        ' shared with the original. Only colSubPatterns is replaced, with the same comparer, and
        ' each entry is cloned.
        oCopy = Me.MemberwiseClone
        oCopy.colSubPatterns = New SortedList(Of String, CSubPatternSettings)(StringComparer.CurrentCultureIgnoreCase)

        For Each oCondition In colSubPatterns.Values

            oCopy.colSubPatterns(oCondition.PatternCode) = CType(oCondition.Clone, CSubPatternSettings)

        Next oCondition

        Clone = oCopy

    End Function

    ''' <summary>
    ''' Returns the template's Plottable converted to CPatternBase; fails if oPlotInfo is Nothing.
    ''' </summary>
    Public ReadOnly Property Pattern() As CPatternBase
        Get
            Pattern = oPlotInfo.Plottable
        End Get
    End Property

End Class
