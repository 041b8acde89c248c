' Shared helpers that map pattern lengths and signal signs onto the term and direction
' enumerations, and that find pattern settings or names by ID. The lookups compare IDs
' case-insensitively (CompareMethod.Text). The two name lookups scan the global gcolPatterns and
' return the text "Not found" when nothing matches.
Imports CallaRo

Public Class CPatternUtils

    ''' <summary>
    ''' nTerm is treated as a set of flags, and the length picks which flag must be present. For
    ''' example, length 16 tests the short flag, 20 tests medium, and 33 tests long. A combined
    ''' short-or-medium term is true for both 16 and 20.
    ''' </summary>
    Public Shared Function WithinTerm(ByVal nLength As Integer, ByVal nTerm As CPatternPlotManager.enuPatternTerm) As Boolean

        If (nLength <= 16) Then
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) = CPatternPlotManager.enuPatternTerm.enuPatternTermShort)
        ElseIf (nLength >= 33) Then
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) = CPatternPlotManager.enuPatternTerm.enuPatternTermLong)
        Else
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) = CPatternPlotManager.enuPatternTerm.enuPatternTermMedium)
        End If

    End Function

    ''' <summary>
    ''' Positive maps to long, negative to short, and every other sign maps to both.
    ''' </summary>
    Friend Shared Function DetermineDirection(ByVal nPatternDirection As CPatternBase.enuSignalSign) As enuPatternDirection
        If (nPatternDirection = CPatternBase.enuSignalSign.enuSignalSignPositive) Then
            DetermineDirection = enuPatternDirection.enuPatternDirectionLong
        ElseIf (nPatternDirection = CPatternBase.enuSignalSign.enuSignalSignNegative) Then
            DetermineDirection = enuPatternDirection.enuPatternDirectionShort
        Else
            DetermineDirection = enuPatternDirection.enuPatternDirectionBoth
        End If
    End Function

    'Returns -1 if no pattern is found
    Friend Shared Function PatternIndex(ByVal atPatternInfo() As CPatternSettings, ByVal sPatternID As String) As Integer

        Dim bFound As Boolean
        Dim nPattern As Integer
        Dim oPattern As CPatternSettings

        ' The first match wins. After Exit For, nPattern still holds the matching index. If the
        ' loop runs out, bFound stays False, so -1 is returned even though nPattern has passed the
        ' end. An empty array also gives -1.
        For nPattern = 0 To atPatternInfo.Length - 1

            oPattern = atPatternInfo(nPattern)

            If (oPattern.bCustom) Then
                bFound = (StrComp(oPattern.Pattern.CustomName, sPatternID, CompareMethod.Text) = 0)
            Else
                bFound = (StrComp(oPattern.Pattern.UniqueID, sPatternID, CompareMethod.Text) = 0)
            End If

            oPattern = Nothing
            If (bFound) Then Exit For

        Next nPattern

        If (bFound) Then
            PatternIndex = nPattern
        Else
            PatternIndex = -1
        End If

    End Function

    Public Shared Function PatternShortName(ByVal sPatternID As String) As String

        Dim oPattern As CPatternBase
        Dim sPatternName As String

        ' Custom patterns are matched by CustomName and all others by UniqueID, the same rule
        ' PatternIndex uses.
        For Each oPattern In gcolPatterns.Values

            sPatternName = IIf(oPattern.Custom, oPattern.CustomName, oPattern.UniqueID)
            If (StrComp(sPatternName, sPatternID, CompareMethod.Text) = 0) Then
                PatternShortName = oPattern.ShortName
                Exit Function
            End If

        Next oPattern

        'Not found??
        PatternShortName = "Not found"

    End Function

    Public Shared Function PatternName(ByVal sPatternID As String) As String

        Dim oPattern As CPatternBase

        ' Matches only on UniqueID, so a custom pattern's CustomName is not found here, unlike in
        ' PatternShortName.
        For Each oPattern In gcolPatterns.Values
            If (StrComp(oPattern.UniqueID, sPatternID, CompareMethod.Text) = 0) Then
                PatternName = oPattern.Name
                Exit Function
            End If
        Next oPattern

        'Not found??
        PatternName = "Not found"

    End Function

End Class
