' Adapts a saucer pattern object to the system framework by mirroring every pattern parameter as a
' system parameter and adding Strength at the end. The constructor reads names, types, ranges and
' enum lists from the pattern into parallel arrays and hands them to the base Initialize calls.
' CreateSignals and CreatePlot each copy the current system values back into the same pattern
' instance, then call RunSignals with the pattern and the rounded Strength. CreatePlot also copies
' the line settings first and then draws the returned results. Both run methods depend on the
' constructor having built moPattern.
Imports SeldaTiaThree
Imports CallaRo

''' <summary>
''' Saucer system: it exposes every pattern parameter plus Strength.
''' </summary>
Public Class CSystemPATSAU7
    Inherits CSystemBase

    ''' <summary>
    ''' Single pattern instance owned by this system; each run overwrites its parameter values, so
    ''' it holds whatever the last CreateSignals or CreatePlot call wrote.
    ''' </summary>
    Private moPattern As CPatternSaucer3

    Public Sub New()

        Dim i As Integer
        Dim j As Integer

        ' Created first because the array sizes, measurement names, description and line count
        ' below are all read from it.
        moPattern = New CPatternSaucer3

        ' All five flags are True. CreateSignals and CreatePlot filter on these flags, while the
        ' constructor copies every parameter. The two agree index for index only while every flag
        ' stays True.
        moPattern.mabParmIsEditable = { _
        True, _
        True, _
        True, _
        True, _
        True}
        moPattern.SystemRun = True

        Dim strLineDescription() As String = {"Shorts", "Longs"}
        Dim cColor() As System.Drawing.Color = {Drawing.Color.Red, Drawing.Color.LimeGreen}
        ' Two entries to match the Shorts and Longs descriptions and colors; both styles are left
        ' at the enum's default value.
        Dim eStyle(1) As enuLineStyle

        ' Sized from NumParameters rather than NumUserParms, because the loop below copies all
        ' parameters with no editable check.
        Dim lNumParm As Integer = moPattern.NumParameters + 1
        ' For a pattern with five parameters, lNumParm is 6 and each array runs from index 0 to 5,
        ' which leaves index 5 for Strength.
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

        ' When NumMeasurements is 0 this declares an empty array and the loop below does not run.
        Dim strMeasurementName(moPattern.NumMeasurements - 1) As String
        For i = 0 To moPattern.NumMeasurements - 1
            strMeasurementName(i) = moPattern.MeasurementName(i)
        Next

        j = 0
        ' j always equals i here.
        For i = 0 To moPattern.NumParameters - 1

            strParamName(j) = moPattern.ParameterName(i)
            aeParamType(j) = moPattern.ParameterType(i)
            afDefaultParam(j) = moPattern.ParameterFixedValue(i)
            afMin(j) = moPattern.ParameterDisplayMin(i)
            afMax(j) = moPattern.ParameterDisplayMax(i)
            abUsesUnit(j) = moPattern.ParameterUsesUnit(i)
            ' The call returns the enum list size and is handed this parameter's value and name
            ' slots of the jagged arrays.
            alEnumListSize(j) = moPattern.ParameterDisplayEnum(i, alEnumValue(j), astrEnumList(j))
            abOptimized(j) = moPattern.ParameterOptimized(i)
            afIncrement(j) = moPattern.ParameterIncrementValue(i)

            j = j + 1

        Next i

        ' Strength must stay last, because the run calls read it as ParameterValue(NumParameters -
        ' 1).
        strParamName(j) = "Strength"
        aeParamType(j) = enuParamType.etSingle
        ' Strength defaults to 1 and is shown from 1 to 5 in steps of 1, and it is kept out of
        ' optimization.
        afDefaultParam(j) = 1
        afMin(j) = 1
        afMax(j) = 5
        abUsesUnit(j) = False
        alEnumListSize(j) = 5
        abOptimized(j) = False
        afIncrement(j) = 1

        Dim strDescription As String = moPattern.Description & "  The PAT7-SAU system fires signals when Saucer patterns are recognized."
        InitializeDescription(293, "CPS7: Saucer Pattern", "PAT7-SAU", strDescription)
        ' The count passed is lNumParm, which is the pattern's parameters plus Strength.
        InitializeParameters(strParamName.Length, strParamName, aeParamType, afDefaultParam)
        InitializeDisplaySettings(moPattern.NumLines, strLineDescription, cColor, eStyle)
        InitializeParameterDisplaySettings(afMin, afMax, abUsesUnit, alEnumListSize, alEnumValue, astrEnumList)
        InitializeOptimization(afMin, afMax, afIncrement, abOptimized)
        InitializeSystemMeasurements(strMeasurementName.Length, strMeasurementName)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Consolidation Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' No warmup bars are requested, whatever maxima are passed.
        Return 0
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Every parameter combination is accepted, and sErrorDescription is left unchanged.
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lCounter As Integer
        ' lIndex starts at 0 and advances only on editable pattern parameters, so it indexes the
        ' system's parameter list while lCounter indexes the pattern's.
        Dim lIndex As Integer

        'Converts system parameters to pattern parameters
        For lCounter = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lCounter) Then
                ' Time span parameters are copied through their string form and all others as
                ' numbers.
                If moPattern.ParameterType(lCounter) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(lCounter) = Me.ParameterValueString(lIndex)
                Else
                    moPattern.ParameterValue(lCounter) = Me.ParameterValue(lIndex)
                End If
                lIndex = lIndex + 1
            End If
        Next

        ' CInt rounds half to even, so a Strength of 2.5 gives 2 and 3.5 gives 4.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CInt(Me.ParameterValue(Me.NumParameters - 1)), 0, 250)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim lCounter As Integer
        Dim lIndex As Integer

        Dim oResults() As CPatternBase.TypePatternResult

        ' The user's line settings are pushed into the pattern before the run, so the plotted
        ' results use them.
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

        ' Plots the whole series whatever range the signal runs used.
        oResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CInt(Me.ParameterValue(Me.NumParameters - 1)), 0, 250)
        ' Draws the results that RunSignals returned for the full series.
        PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    ''' <summary>
    ''' Leaves afMeasurement as the caller passed it.
    ''' </summary>
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)

    End Sub

End Class
