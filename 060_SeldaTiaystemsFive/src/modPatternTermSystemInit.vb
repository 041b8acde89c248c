#Region " Namespaces "

Imports CallaRo

#End Region

''' <summary>
''' What the constructors of CSystemPATFIB5, CSystemPATSAR5, CSystemPATSAU5 and CSystemPATTDL5 share
''' (in no folder: written for this project from the parameters their CreateSignals read and the
''' constructors of the sibling "5" systems). Parameter 0 picks the pattern (0 - All, n the pattern's
''' n-th code), 1 to 3 switch the short, medium and long terms on (not 0), 4 is the least strength a
''' pattern needs to give a signal (1 to 5); the lines are the pattern's.
''' </summary>
Friend Module modPatternTermSystemInit

    Friend Sub InitializeTermSystem(ByVal oSystem As CSystemBase, ByVal oPattern As CPatternBase, _
            ByVal sName As String, ByVal sShortName As String, ByVal sPatterns As String)

        Dim saPatterns() As String = oPattern.GetAllPatternCodes()
        Dim afMin() As Single = {0, 0, 0, 0, 1}
        Dim afMax() As Single = {saPatterns.Length, 1, 1, 1, 5}
        Dim anValueCount() As Integer = {saPatterns.Length + 1, 0, 0, 0, 0}
        Dim anValues()() As Integer = {Enumerable.Range(0, saPatterns.Length + 1).ToArray(), Nothing, Nothing, Nothing, Nothing}
        Dim saValueNames()() As String = {New String() {"0 - All"}.Concat(saPatterns.Select(Function(s, i) (i + 1).ToString & " - " & oPattern.PatternDescriptionFromCode(s).ToString)).ToArray(), Nothing, Nothing, Nothing, Nothing}
        Dim nLines As Integer = oPattern.NumLines

        oSystem.InitializeDescription(sName, sShortName, oPattern.Description & "  The " & sShortName & " system fires signals when " & sPatterns & " patterns are recognized.")
        oSystem.InitializeParameters(5, {"Pattern", "Short Term", "Medium Term", "Long Term", "Strength"}, _
            {enuParamType.ePPTList, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, enuParamType.ePPTInteger}, {0, 1, 1, 1, 1})
        oSystem.InitializeDisplaySettings(nLines, Enumerable.Range(0, nLines).Select(Function(i) oPattern.LineName(i)).ToArray(), _
            Enumerable.Range(0, nLines).Select(Function(i) oPattern.LineColor(i)).ToArray(), Enumerable.Range(0, nLines).Select(Function(i) oPattern.LineStyle(i)).ToArray(), Nothing)
        oSystem.InitializeParameterDisplaySettings(afMin, afMax, New Boolean(4) {}, anValueCount, anValues, saValueNames)
        oSystem.InitializeOptimization(afMin, afMax, New Single() {1, 1, 1, 1, 1}, New Boolean(4) {})

    End Sub

End Module
