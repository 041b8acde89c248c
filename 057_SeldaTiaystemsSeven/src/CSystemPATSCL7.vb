' Three trading systems each wrap one chart-pattern object (scallops, trendlines, volume) and
' present it through CSystemBase, and CSystemsLib names the library they belong to. Each
' constructor builds the system's parameter list from the pattern: the pattern's editable
' parameters come first, and the trendline and volume systems add a trailing Strength slot. Before
' every run, CreateSignals, CreatePlot and (for trendlines) CalculateSystemMeasurements copy the
' current system parameters back into the shared moPattern field, so that field holds whatever the
' last call wrote. CreatePlot runs RunSignals over every record with plotting enabled and then
' passes the results to PlotSignals, while CreateSignals runs the requested range with no plot.
Imports SeldaTiaThree
Imports TorveRo
Imports CallaRo

Public Class CSystemPATSCL7
    Inherits CSystemBase

    ''' <summary>
    ''' The single pattern instance this system drives; each run method overwrites its parameters
    ''' and line settings before using it.
    ''' </summary>
    Private moPattern As CPatternScallops

    Public Sub New()
        moPattern = New CPatternScallops
        InitializeSystem(enuSystemClass.scPattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS7: Scallop Pattern", "PAT7-SCL", "scallop")
        InitializeDescription(293, Name, ShortName, Description)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Copies the user's current line colors, styles and widths into the pattern so the plot
        ' drawn by PlotSignals matches the system's display settings.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next i

        ' k walks the system parameters while j walks the pattern parameters, and k starts at VB's
        ' default of 0. Only editable pattern parameters consume a system value, so with flags
        ' False, True, True the pattern indices 1 and 2 take system values 0 and 1.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                ' Time-span parameters are transferred as strings rather than Singles, through
                ' ParameterValueString on both sides.
                If moPattern.ParameterType(j) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(j) = ParameterValueString(k)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(k)
                End If
                k = k + 1
            Else
                ' Non-editable parameters are reset to their fixed value on every run, so an
                ' earlier direct write to them does not carry over.
                moPattern.ParameterValue(j) = moPattern.ParameterFixedValue(j)
            End If
        Next j

        ' Covers every record from 0 to NumRec - 1. The last system parameter and the fixed bounds
        ' 0 and 100000 are passed straight through, and the returned results feed PlotSignals on
        ' the next line.
        Dim oResults() As CPatternBase.TypePatternResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, Me.ParameterValue(Me.NumParameters - 1), 0, 100000)
        PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim i As Integer

        Dim j As Integer
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(j)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(j)
                End If
                j = j + 1
            Else
                moPattern.ParameterValue(i) = moPattern.ParameterFixedValue(i)
            End If
        Next i

        Dim oPlot As CSystemPlotBase = Nothing
        ' With no plot object and the flag set to False, this call only produces signals for
        ' nStartRec through nEndRec, and its result is discarded.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, False, moPattern, Me.ParameterValue(Me.NumParameters - 1), 0, 100000)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Assigning the Single to the Integer return rounds to the nearest whole number, with
        ' halves going to even (20.5 gives 20, 21.5 gives 22). afMaxParam must therefore hold at
        ' least two elements.
        Return afMaxParam(1)

    End Function

End Class

Public Class CSystemPATTDL7
    Inherits CSystemBase

    Private moPattern As CPatternTrendlines3

    Public Sub New()

        Dim i As Integer
        Dim j As Integer

        moPattern = New CPatternTrendlines3

        ' Seventeen flags, one per pattern parameter. Only indices 0, 10 and 16 are False, so
        ' those three never become system parameters, and index 16 is instead written directly by
        ' the run methods.
        moPattern.mabParmIsEditable = { _
        False, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        False, _
        True, _
        True, _
        True, _
        True, _
        True, _
        False}

        ' One slot more than the user parameters, to hold the Strength parameter appended after
        ' the loop.
        Dim lNumParm As Integer = moPattern.NumUserParms + 1
        Dim strParamName(lNumParm - 1) As String
        Dim aeParamType(lNumParm - 1) As enuParamType
        Dim afDefaultParam(lNumParm - 1) As Single
        Dim afMin(lNumParm - 1) As Single
        Dim afMax(lNumParm - 1) As Single
        Dim abUsesUnit(lNumParm - 1) As Boolean
        Dim abOptimized(lNumParm - 1) As Boolean
        Dim afIncrement(lNumParm - 1) As Single
        Dim astrEnumList(lNumParm - 1)() As String
        Dim alEnumValue(lNumParm - 1)() As Integer
        Dim alEnumListSize(lNumParm - 1) As Integer

        'Get values from pattern and map to system...
        j = 0
        ' This loop compacts the arrays: j advances only for editable parameters. With the flags
        ' above, pattern 1 to 9 become system 0 to 8 and pattern 11 to 15 become system 9 to 13.
        For i = 0 To moPattern.NumParameters - 1

            If moPattern.ParameterEditable(i) Then

                strParamName(j) = moPattern.ParameterName(i)
                aeParamType(j) = moPattern.ParameterType(i)
                afDefaultParam(j) = moPattern.ParameterFixedValue(i)
                afMin(j) = moPattern.ParameterDisplayMin(i)
                afMax(j) = moPattern.ParameterDisplayMax(i)
                abUsesUnit(j) = moPattern.ParameterUsesUnit(i)
                ' The returned list size is stored for the same compacted slot, and the enum value
                ' and name arrays are handed over for that slot as well.
                alEnumListSize(j) = moPattern.ParameterDisplayEnum(i, alEnumValue(j), astrEnumList(j))
                abOptimized(j) = moPattern.ParameterOptimized(i)
                afIncrement(j) = moPattern.ParameterIncrementValue(i)

                j = j + 1

            End If

        Next i

        ' Strength lands at index j, just after the last editable parameter. That makes it the
        ' final system parameter, which the run methods read back as ParameterValue(NumParameters
        ' - 1). It stays inside the arrays only while the editable count does not exceed
        ' NumUserParms.
        strParamName(j) = "Strength"
        aeParamType(j) = enuParamType.etSingle
        afDefaultParam(j) = 1
        afMin(j) = 1
        afMax(j) = 5
        abUsesUnit(j) = False
        alEnumListSize(j) = 5
        abOptimized(j) = False
        afIncrement(j) = 1

        ' The line names, colors and styles offered for display are taken from the pattern, so the
        ' system shows exactly as many lines as the pattern defines.
        Dim lNumLines As Integer = moPattern.NumLines

        Dim strLineDescription(lNumLines - 1) As String
        Dim cColor(lNumLines - 1) As System.Drawing.Color
        Dim eStyle(lNumLines - 1) As enuLineStyle

        For i = 0 To lNumLines - 1
            strLineDescription(i) = moPattern.LineName(i)
            cColor(i) = moPattern.LineColor(i)
            eStyle(i) = moPattern.LineStyle(i)
        Next i

        Dim strMeasurementName(moPattern.NumMeasurements - 1) As String
        For i = 0 To moPattern.NumMeasurements - 1
            strMeasurementName(i) = moPattern.MeasurementName(i)
            ' Underscores become spaces for display, so a name such as Max_Gain is shown as Max
            ' Gain.
            strMeasurementName(i) = strMeasurementName(i).Replace("_", " ")
        Next

        Dim strName As String = "CPS7: Trendline Pattern"
        Dim strShortName As String = "PAT7-" & moPattern.ShortName
        Dim strDescription As String = moPattern.Description & "  The " & strShortName & " system fires signals when trendline patterns are recognized."

        'Initialize the base class members...
        InitializeSystem(enuSystemClass.scPattern)
        InitializeDescription(293, strName, strShortName, strDescription)
        ' All arrays passed from here on are parallel, indexed by system parameter position rather
        ' than by pattern parameter position.
        InitializeParameters(lNumParm, strParamName, aeParamType, afDefaultParam)
        InitializeDisplaySettings(lNumLines, strLineDescription, cColor, eStyle)
        InitializeParameterDisplaySettings(afMin, afMax, abUsesUnit, alEnumListSize, alEnumValue, astrEnumList)
        InitializeOptimization(afMin, afMax, afIncrement, abOptimized)
        InitializeSystemMeasurements(strMeasurementName.Length, strMeasurementName)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Trendline Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim lRange As Integer

        lRange = 0

        ' No warmup is requested whatever the maximum parameters are.
        WarmupPeriod = lRange

    End Function

    ''' <summary>
    ''' Accepts every parameter combination and leaves sErrorDescription unchanged.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRet As Boolean

        bRet = True

        ValidParameters = bRet

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lCounter As Integer
        Dim lIndex As Integer
        Dim lOnlyLast As Integer
        Dim oPlot As CSystemPlotBase

        oPlot = Nothing

        'Converts system parameters to pattern parameters
        For lCounter = 0 To moPattern.NumParameters - 1
            ' Unlike the scallop system, non-editable pattern parameters are not reset to their
            ' fixed values here. They keep whatever they held before, apart from index 16, which
            ' is set just below.
            If moPattern.ParameterEditable(lCounter) Then
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        '+ Pass -1 for MaxDaysUntilExit to avoid Exits firing during System Optimizations...
        moPattern.ParameterValue(16) = -1

        ' The Strength value is rounded to an Integer, with halves going to even, before it is
        ' passed on.
        lOnlyLast = Me.ParameterValue(Me.NumParameters - 1)
        ' By the compacting in the constructor, system parameters 3 and 4 are pattern parameters 4
        ' and 5, so the user's values for those two bound this run.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, oPlot, False, moPattern, lOnlyLast, Me.ParameterValue(3), Me.ParameterValue(4))

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim lCounter As Integer
        Dim lIndex As Integer
        Dim lOnlyLast As Integer

        Dim oResults() As CPatternBase.TypePatternResult

        For lCounter = 0 To Me.NumLines - 1
            moPattern.LineColor(lCounter) = LineColor(lCounter)
            moPattern.LineStyle(lCounter) = LineStyle(lCounter)
            moPattern.LineWidth(lCounter) = LineWidth(lCounter)
        Next

        'Converts system parameters to pattern parameters
        For lCounter = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lCounter) Then
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        '+ Pass 1 for MaxDaysUntilExit to insure Exits are created for the last signal if it is a short or long...
        moPattern.ParameterValue(16) = 1

        lOnlyLast = Me.ParameterValue(Me.NumParameters - 1)
        ' The run covers all records with plotting enabled, using the same Strength and system
        ' parameters 3 and 4 as CreateSignals.
        oResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, lOnlyLast, Me.ParameterValue(3), Me.ParameterValue(4))
        PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)

        Dim lCounter As Integer
        Dim lIndex As Integer

        For lCounter = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lCounter) Then
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        '+ Pass -1 for MaxDaysUntilExit to avoid Exits firing during System Optimizations...
        moPattern.ParameterValue(16) = -1

        ' The caller's afMeasurement array is replaced by the array that RunSystemMeasurements
        ' returns, so its original length does not matter.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)

    End Sub

End Class

Public Class CSystemPATVOL7
    Inherits CSystemBase

    Private moPattern As CPatternVolume3

    Public Sub New()

        Dim i As Integer
        Dim j As Integer

        moPattern = New CPatternVolume3

        ' Every flag is True, so the parameter mapping is one-to-one: system parameter i feeds
        ' pattern parameter i, and Strength follows the last of them.
        moPattern.mabParmIsEditable = { _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True, _
        True}

        Dim lNumParm As Integer = moPattern.NumUserParms + 1
        Dim strParamName(lNumParm - 1) As String
        Dim aeParamType(lNumParm - 1) As enuParamType
        Dim afDefaultParam(lNumParm - 1) As Single
        Dim afMin(lNumParm - 1) As Single
        Dim afMax(lNumParm - 1) As Single
        Dim abUsesUnit(lNumParm - 1) As Boolean
        Dim abOptimized(lNumParm - 1) As Boolean
        Dim afIncrement(lNumParm - 1) As Single
        Dim astrEnumList(lNumParm - 1)() As String
        Dim alEnumValue(lNumParm - 1)() As Integer
        Dim alEnumListSize(lNumParm - 1) As Integer

        ' Two display lines are fixed here rather than read from the pattern. Shorts are red and
        ' longs are lime green, and the styles stay at the enum's default value.
        Dim strLineDescription(1) As String
        Dim cColor(1) As System.Drawing.Color
        Dim eStyle(1) As enuLineStyle

        strLineDescription(0) = "Shorts"
        strLineDescription(1) = "Longs"

        cColor(0) = Drawing.Color.Red
        cColor(1) = Drawing.Color.LimeGreen

        ' Measurement names are used exactly as the pattern reports them, with no underscore
        ' replacement.
        Dim strMeasurementName(moPattern.NumMeasurements - 1) As String
        For i = 0 To moPattern.NumMeasurements - 1
            strMeasurementName(i) = moPattern.MeasurementName(i)
        Next

        j = 0
        For i = 0 To moPattern.NumParameters - 1

            If moPattern.ParameterEditable(i) Then

                strParamName(j) = moPattern.ParameterName(i)
                aeParamType(j) = moPattern.ParameterType(i)
                afDefaultParam(j) = moPattern.ParameterFixedValue(i)
                afMin(j) = moPattern.ParameterDisplayMin(i)
                afMax(j) = moPattern.ParameterDisplayMax(i)
                abUsesUnit(j) = moPattern.ParameterUsesUnit(i)
                alEnumListSize(j) = moPattern.ParameterDisplayEnum(i, alEnumValue(j), astrEnumList(j))
                abOptimized(j) = moPattern.ParameterOptimized(i)
                afIncrement(j) = moPattern.ParameterIncrementValue(i)

                j = j + 1

            End If

        Next i

        strParamName(j) = "Strength"
        aeParamType(j) = enuParamType.etSingle
        afDefaultParam(j) = 1
        afMin(j) = 1
        afMax(j) = 5
        abUsesUnit(j) = False
        alEnumListSize(j) = 5
        abOptimized(j) = False
        afIncrement(j) = 1

        Dim strDescription As String = moPattern.Description & "  The " & "PAT7-VOL" & " system fires signals when Volume patterns are recognized."
        InitializeDescription(293, "CPS7: Volume Pattern", "PAT7-VOL", strDescription)
        ' j + 1 is the number of editable parameters plus the Strength slot.
        InitializeParameters(j + 1, strParamName, aeParamType, afDefaultParam)
        InitializeDisplaySettings(moPattern.NumLines, strLineDescription, cColor, eStyle)
        InitializeParameterDisplaySettings(afMin, afMax, abUsesUnit, alEnumListSize, alEnumValue, astrEnumList)
        InitializeOptimization(afMin, afMax, afIncrement, abOptimized)
        InitializeSystemMeasurements(strMeasurementName.Length, strMeasurementName)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Volume Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRet As Boolean

        bRet = True

        ValidParameters = bRet

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lCounter As Integer
        Dim lIndex As Integer
        Dim lOnlyLast As Integer
        Dim oPlot As CSystemPlotBase

        oPlot = Nothing

        'Converts system parameters to pattern parameters
        For lCounter = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lCounter) Then
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        lOnlyLast = Me.ParameterValue(Me.NumParameters - 1)
        ' Fixed bounds of 0 and 250 are passed here instead of user parameters. CreatePlot passes
        ' the same values, so plotted and generated signals use identical bounds.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, oPlot, False, moPattern, lOnlyLast, 0, 250)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim lCounter As Integer
        Dim lIndex As Integer
        Dim lOnlyLast As Integer

        Dim oResults() As CPatternBase.TypePatternResult

        For lCounter = 0 To Me.NumLines - 1
            moPattern.LineColor(lCounter) = LineColor(lCounter)
            moPattern.LineStyle(lCounter) = LineStyle(lCounter)
            moPattern.LineWidth(lCounter) = LineWidth(lCounter)
        Next

        'Converts system parameters to pattern parameters
        For lCounter = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lCounter) Then
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        lOnlyLast = Me.ParameterValue(Me.NumParameters - 1)
        oResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, lOnlyLast, 0, 250)
        PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)


    End Sub

End Class

''' <summary>
''' Library identity for these systems. LibraryID 293 is the same value each system passes as the
''' first argument of InitializeDescription.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = 293
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Chart Pattern Systems 7"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            MenuCategory = "CPS"
        End Get
    End Property

End Class
