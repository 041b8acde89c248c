Option Explicit On

''' <summary>
''' What the constructors of the pattern systems CSystemPATDM, CSystemPATHNS and CSystemPATTBM share
''' (in no folder: written for this project from the systems' own calls and the constructors of the
''' sibling pattern systems). The system's parameters are the pattern's editable parameters, in the
''' order CreateSignals hands them on, and a trailing Strength (1 to 5: the least strength a pattern
''' needs to give a signal); its lines are the pattern's. (The systems compute no measurements.)
''' </summary>
Friend Module modPatternSystemInit

    Friend Sub InitializePatternSystem(ByVal oSystem As CallaRo.CSystemBase, ByVal oPattern As CallaRo.CPatternBase, _
            ByVal sName As String, ByVal sShortName As String, ByVal sPatterns As String)

        Dim anEditable() As Integer = Enumerable.Range(0, oPattern.NumParameters).Where(Function(n) oPattern.ParameterEditable(n)).ToArray()
        Dim nParms As Integer = anEditable.Length + 1
        Dim asNames(nParms - 1) As String, aeTypes(nParms - 1) As CallaRo.enuParamType, afFixed(nParms - 1) As Single
        Dim afMin(nParms - 1) As Single, afMax(nParms - 1) As Single, afStep(nParms - 1) As Single, abOptimized(nParms - 1) As Boolean
        Dim i As Integer

        For i = 0 To anEditable.Length - 1
            asNames(i) = oPattern.ParameterName(anEditable(i))
            aeTypes(i) = oPattern.ParameterType(anEditable(i))
            afFixed(i) = oPattern.ParameterFixedValue(anEditable(i))
            afMin(i) = oPattern.ParameterDisplayMin(anEditable(i))
            afMax(i) = oPattern.ParameterDisplayMax(anEditable(i))
            afStep(i) = oPattern.ParameterIncrementValue(anEditable(i))
            abOptimized(i) = oPattern.ParameterOptimized(anEditable(i))
        Next
        asNames(nParms - 1) = "Strength"
        aeTypes(nParms - 1) = CallaRo.enuParamType.gn_LONG
        afFixed(nParms - 1) = 1
        afMin(nParms - 1) = 1
        afMax(nParms - 1) = 5
        afStep(nParms - 1) = 1

        oSystem.InitializeDescription(sName, sShortName, oPattern.Description & "  The " & sShortName & " system fires signals when " & sPatterns & " patterns are recognized.")
        oSystem.InitializeParameters(nParms, asNames, aeTypes, afFixed)
        oSystem.InitializeDisplaySettings(oPattern.NumLines, Enumerable.Range(0, oPattern.NumLines).Select(Function(n) oPattern.LineName(n)).ToArray(), _
            Enumerable.Range(0, oPattern.NumLines).Select(Function(n) oPattern.LineColor(n)).ToArray(), Enumerable.Range(0, oPattern.NumLines).Select(Function(n) oPattern.LineStyle(n)).ToArray(), Nothing)
        oSystem.InitializeParameterDisplaySettings(afMin, afMax)
        oSystem.InitializeOptimization(afMin, afMax, afStep, abOptimized)

    End Sub

End Module
