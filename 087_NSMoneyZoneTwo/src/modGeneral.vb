Option Strict On
Option Explicit On

Imports CallaRo

Module modGeneral
    Public Const VBTRACETXTFILE As String = "MoneyZone2.txt"
    Friend goMouse As INSMouse

    ''' <summary>
    ''' The money-zone parameters that the indicators, systems and the stop of this library share,
    ''' in the order the routines read them: 0 Size and 1 Unit (the profile's row height), 2 and 3
    ''' the lookback in days for daily and for intraday bars. The boundary of a period follows as
    ''' parameter 4 (6 in the stop).
    ''' </summary>
    Friend ReadOnly masMZParamNames() As String = {"Size", "Unit", "Lookback EOD", "Lookback RT"}
    Friend ReadOnly maenuMZParamTypes() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
    Friend ReadOnly mafMZParamDefaults() As Single = {10, enuMoneyZoneUnit.Ticks, 20, 1}
    Friend ReadOnly mafMZParamMin() As Single = {0.0001F, 0, 1, 1}
    Friend ReadOnly mafMZParamMax() As Single = {1000, 3, 250, 20}

    ''' <summary>
    ''' Sets up a plottable of this library: the shared money-zone parameters followed by its own
    ''' (asParamNames, afDefaults, afMin, afMax), and its lines.
    ''' </summary>
    Friend Sub InitializeMZPlottable(ByVal oPlottable As CPlottableBase, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, _
                ByVal asLineNames() As String, ByVal acolLines() As Drawing.Color, ByVal asParamNames() As String, ByVal aenuParamTypes() As enuParamType, _
                ByVal afDefaults() As Single, ByVal afMin() As Single, ByVal afMax() As Single)
        Dim asNames() As String = masMZParamNames.Concat(asParamNames).ToArray()
        Dim afMinAll() As Single = mafMZParamMin.Concat(afMin).ToArray()
        Dim afMaxAll() As Single = mafMZParamMax.Concat(afMax).ToArray()
        oPlottable.InitializeDescription(sName, sShortName, sDescription)
        oPlottable.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolLines, New enuLineStyle(asLineNames.Length - 1) {}, Enumerable.Repeat(CShort(1), asLineNames.Length).ToArray())
        oPlottable.InitializeParameters(asNames.Length, asNames, maenuMZParamTypes.Concat(aenuParamTypes).ToArray(), mafMZParamDefaults.Concat(afDefaults).ToArray())
        oPlottable.InitializeParameterDisplaySettings(afMinAll, afMaxAll, New Boolean(asNames.Length - 1) {})
        oPlottable.InitializeOptimization(afMinAll, afMaxAll, Enumerable.Repeat(1.0F, asNames.Length).ToArray(), New Boolean(asNames.Length - 1) {})
    End Sub

    ''' <summary>
    ''' The three systems' parameters after the money-zone ones: 4 the boundary, then as RunSystemSignal
    ''' takes them: 5
    ''' anchor size and 7 ARM level, 8 cushion and 9 trigger distance in ATRs; 6 anchor lookback
    ''' and 10 trigger time in bars; 11 the ATR period.
    ''' </summary>
    Friend Sub InitializeMZSystem(ByVal oSystem As CSystemBase, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        InitializeMZPlottable(oSystem, sName, sShortName, sDescription, {"Money Zone Upper", "Money Zone Lower"}, {Drawing.Color.Green, Drawing.Color.Red}, _
            {"Boundary", "Anchor Size", "Anchor Lookback", "ARM Level", "Cushion Size", "Trigger Distance", "Trigger Time", "ATR Period"}, _
            {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            {0, 1.5F, 10, 0.5F, 0.5F, 1, 5, 14}, {0, 0, 1, 0, 0, 0, 1, 1}, {3, 10, 100, 10, 10, 10, 100, 100})
    End Sub
    ''' <summary>
    ''' afParams needs at least seven values: indices 0 to 3 and 6 are read.
    ''' </summary>
    Friend Function GetMZLevels(oDp As CNSDPBase, oIndicators As CIndicatorLibBase, _
                bPlot As Boolean, oPlot As CSystemPlotBase, nEntryRec As Integer, _
                afParams() As Single, ByRef afMZHigh() As Single, _
                ByRef afMZLow() As Single) As Boolean

        Dim i As Integer
        Dim bReversalBaseCase As Boolean

        Dim oMZ As New CMoneyZone
        If oMZ Is Nothing Then Return False


        ' Run the Money Zone indicator (1 calculation)
        For i = 0 To 3
            oMZ.ParameterValue(i) = afParams(i)
        Next i
        oMZ.ParameterValue(oMZ.NumParameters - 1) = 100.0F
        ' This is written after the last parameter, so if NumParameters is 5 it overwrites the 100
        ' set above.
        oMZ.ParameterValue(4) = afParams(6)
        If Not oMZ.GetEntryFilterDataWithStartRec(oDp, nEntryRec, oIndicators, _
                    afMZHigh, afMZLow, bReversalBaseCase) Then
            Return False
        End If

        oMZ = Nothing
        Return True

    End Function
End Module
