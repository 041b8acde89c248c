' Defines a gap-pattern trading system that wraps a single CPatternGap instance and exposes it
' through the CSystemBase parameter, display, optimization and measurement framework. The
' constructor copies the pattern's editable parameters into the base class's parameter list and
' appends a "Strength" parameter. The signal, plot and measurement routines each copy the current
' base parameter values back into the pattern before handing it to the base helpers. Base index
' nPm and pattern index nParm differ, because only editable pattern parameters get a base slot.
Option Strict On

Imports System.Drawing
Imports CallaRo
Imports SeldaTia

Public Class CSystemPATGAP
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' One pattern object is shared by every call on this system. Its parameters are rewritten at
    ''' the start of each signal, plot and measurement run, so values left over from an earlier run
    ''' never reach the helpers.
    ''' </summary>
    Private moPattern As New CPatternGap

    Public Sub New()

        Dim nParm As Integer
        Dim nPm As Integer
        Dim i As Integer
        Dim sDescrip As String

        '****Declarations****
        Dim saDispNames() As String = {"Shorts", "Longs"}
        ' Two output lines, with names and colors paired by index: 0 is Shorts in red and 1 is
        ' Longs in green. anDispStyle has two entries, left at the enum's default value.
        Dim aDispColors() As Color = {Color.Red, Color.LimeGreen}
        Dim anDispStyle(1) As enuLineStyle

        Dim numParms As Integer
        Dim asParmNames() As String
        Dim aeParmTypes() As enuParamType
        Dim afFixedValues() As Single
        Dim afMinValues() As Single
        Dim afMaxValues() As Single
        Dim abMasksProcSquare() As Boolean
        Dim abOptimized() As Boolean
        Dim afStepValues() As Single

        Dim numUnits() As Integer
        Dim asUnits()() As String
        Dim anUnitIndexes()() As Integer

        Dim asMeasurements() As String

        ' Reserves one slot beyond the pattern's user parameters for the Strength value appended
        ' below. For example, NumUserParms = 3 gives numParms = 4: slots 0..2 hold pattern
        ' parameters and slot 3 holds Strength.
        numParms = moPattern.NumUserParms + 1

        ReDim asParmNames(numParms - 1)
        ReDim aeParmTypes(numParms - 1)
        ReDim afFixedValues(numParms - 1)
        ReDim afMinValues(numParms - 1)
        ReDim afMaxValues(numParms - 1)
        ReDim abMasksProcSquare(numParms - 1)
        ReDim abOptimized(numParms - 1)
        ReDim afStepValues(numParms - 1)

        ReDim asUnits(numParms - 1)
        ReDim anUnitIndexes(numParms - 1)
        ReDim numUnits(numParms - 1)

        ' Measurement names are passed through unchanged, in the pattern's own order, so nIndex in
        ' CalculateSystemMeasurements addresses the same list.
        ReDim asMeasurements(moPattern.NumMeasurements - 1)

        For i = 0 To moPattern.NumMeasurements - 1
            asMeasurements(i) = moPattern.MeasurementName(i)
        Next

        '****Define parameters****
        nPm = 0
        ' Packs the editable pattern parameters into consecutive base slots. If pattern parameters
        ' 0..4 have 1 and 3 not editable, then nParm 0, 2 and 4 map to nPm 0, 1 and 2. The
        ' editable count has to match NumUserParms so that the arrays are filled exactly up to the
        ' Strength slot.
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) Then
                asParmNames(nPm) = moPattern.ParameterName(nParm)
                aeParmTypes(nPm) = moPattern.ParameterType(nParm)
                afFixedValues(nPm) = moPattern.ParameterFixedValue(nParm)
                afMinValues(nPm) = moPattern.ParameterDisplayMin(nParm)
                afMaxValues(nPm) = moPattern.ParameterDisplayMax(nParm)
                abMasksProcSquare(nPm) = moPattern.ParameterUsesUnit(nParm)
                ' ParameterDisplayEnum fills this slot's jagged rows through its ByRef arguments
                ' and returns the number of enumerated choices.
                numUnits(nPm) = moPattern.ParameterDisplayEnum(nParm, anUnitIndexes(nPm), asUnits(nPm))
                abOptimized(nPm) = moPattern.ParameterOptimized(nParm)
                afStepValues(nPm) = moPattern.ParameterIncrementValue(nParm)
                nPm = nPm + 1
            End If
        Next

        ' After the loop, nPm equals the editable count, which is numParms - 1. Strength therefore
        ' takes the last base slot, and the run methods read it from NumParameters - 1.
        asParmNames(nPm) = "Strength"
        aeParmTypes(nPm) = enuParamType.gn_LONG
        afFixedValues(nPm) = 1
        afMinValues(nPm) = 1
        afMaxValues(nPm) = 5
        abMasksProcSquare(nPm) = False
        ' Five choices match the range 1 to 5 in steps of 1. Strength is excluded from
        ' optimization and stays fixed at its default of 1 unless the user changes it.
        numUnits(nPm) = 5
        abOptimized(nPm) = False
        afStepValues(nPm) = 1

        '****Create description****
        sDescrip = moPattern.Description & "  The PAT-GAP system fires signals when gap patterns are recognized."

        '****Initialize the base object****
        InitializeSystem(enuSystemClass.gcPatternSystem)
        ' Gives the display name and the short code "PAT-GAP". The description puts the pattern's
        ' own text before the system sentence.
        InitializeDescription("CPS: Gap Pattern", "PAT-GAP", sDescrip)
        InitializeParameters(numParms, asParmNames, aeParmTypes, afFixedValues)
        ' Passes the two hard-coded line definitions. The line count comes from the names array,
        ' so the three arrays must keep the same length.
        InitializeDisplaySettings(saDispNames.Length, saDispNames, aDispColors, anDispStyle, Nothing)
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abMasksProcSquare, numUnits, anUnitIndexes, asUnits)
        InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimized)
        InitializeSystemMeasurements(asMeasurements.Length, asMeasurements)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Gap Pattern"
        End Get
    End Property

    ''' <summary>
    ''' Reads base parameter slot 3 and rounds it with CInt, which rounds half to even (2.5 becomes
    ''' 2). afMaxParm is not read.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(ParameterValue(3))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                     ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup pattern parameters****
        nPm = 0
        ' The parameter mapping is repeated before every run, so the pattern sees the user's
        ' current values, including values set by an optimizer between runs.
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) Then
                ' String-typed parameters travel through the string accessors. Every other type is
                ' carried as a Single.
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next

        ' Strength comes from the last base slot and is converted to enuPatternPower. CInt runs
        ' first because Option Strict requires an explicit conversion. Passing Nothing and False
        ' means no plot, and the result array is discarded. The trailing 0 and 250 are fixed here,
        ' whereas PAT-SAR passes its parameters 3 and 4 in these positions.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(CInt(ParameterValue(NumParameters - 1)), enuPatternPower), 0, 250)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)

        Dim nLine As Integer
        Dim udtResults() As CPatternBase.TypePatternResult
        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup pattern parameters****
        nPm = 0
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) Then
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next

        ' Copies the user's line color, style and width into the pattern so that the drawn output
        ' reflects the current display settings.
        For nLine = 0 To NumLines - 1
            moPattern.LineColor(nLine) = LineColor(nLine)
            moPattern.LineStyle(nLine) = LineStyle(nLine)
            moPattern.LineWidth(nLine) = LineWidth(nLine)
        Next

        ' Plots always run over every record, 0 through NumRec - 1, regardless of any test range.
        ' The results returned here are the exact input that PlotSignals draws.
        udtResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CType(CInt(ParameterValue(NumParameters - 1)), enuPatternPower), 0, 250)
        ' Drawing runs after RunSignals because it consumes that call's result array.
        PlotSignals(udtResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase,
                                                         ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
                                                         ByVal nIndex As Integer, ByRef afMeasurement() As Single)


        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup pattern parameters****
        nPm = 0
        ' The same mapping as in the other runs. The Strength slot is not needed here, because
        ' RunSystemMeasurements takes no strength argument.
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) Then
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next

        ' The helper returns a new array, which replaces the caller's array through the ByRef
        ' parameter.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)

    End Sub

End Class
