' Defines a support-and-resistance pattern system that adapts a CPatternSupportResistance object
' to the CSystemBase framework. The constructor builds the parameter list from the pattern's
' editable parameters plus a trailing "Strength" slot. It takes line definitions and measurement
' names from the pattern itself instead of hard-coding them. Before each signal, plot or
' measurement run, the current base values are pushed into the pattern and pattern parameter 9 is
' forced to a run-specific value. Base parameters 3 and 4 are also passed straight to RunSignals
' as its two trailing integers.
Option Strict On

Imports System.Drawing
Imports CallaRo
Imports SeldaTia

Public Class CSystemPATSAR
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' A single pattern instance is reused across calls. Every run method rewrites its parameters,
    ''' and index 9 in particular, before using it.
    ''' </summary>
    Private moPattern As New CPatternSupportResistance

    Public Sub New()

        Dim nPm As Integer
        Dim nParm As Integer

        '****Declarations****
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

        Dim nNumLines As Integer
        Dim saDispNames() As String
        Dim aDispColors() As Color
        Dim anDispStyle() As enuLineStyle
        Dim sName As String
        Dim sDescrip As String
        Dim i As Integer

        ' One extra slot is reserved for Strength. It sits at index NumUserParms, which is the
        ' index CreateSignals and CreatePlot read it from.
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

        nPm = 0
        ' Copies only the editable pattern parameters into consecutive base slots. The base index
        ' nPm lags nParm whenever a parameter is skipped, so base slot k is not necessarily
        ' pattern parameter k.
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) = True Then
                asParmNames(nPm) = moPattern.ParameterName(nParm)
                aeParmTypes(nPm) = moPattern.ParameterType(nParm)
                afFixedValues(nPm) = moPattern.ParameterFixedValue(nParm)
                afMinValues(nPm) = moPattern.ParameterDisplayMin(nParm)
                afMaxValues(nPm) = moPattern.ParameterDisplayMax(nParm)
                abMasksProcSquare(nPm) = moPattern.ParameterUsesUnit(nParm)
                ' The returned count and the ByRef jagged rows together describe this slot's
                ' enumerated display values.
                numUnits(nPm) = moPattern.ParameterDisplayEnum(nParm, anUnitIndexes(nPm), asUnits(nPm))
                abOptimized(nPm) = moPattern.ParameterOptimized(nParm)
                afStepValues(nPm) = moPattern.ParameterIncrementValue(nParm)
                nPm = nPm + 1
            End If
        Next

        ' When the loop ends, nPm equals the editable count. That count must be NumUserParms for
        ' Strength to land in the last slot, which is where the run methods look for it.
        asParmNames(nPm) = "Strength"
        aeParmTypes(nPm) = enuParamType.gn_LONG
        afFixedValues(nPm) = 1
        afMinValues(nPm) = 1
        afMaxValues(nPm) = 5
        abMasksProcSquare(nPm) = False
        ' Five choices, matching the range 1 to 5 with step 1. Strength is never optimized.
        numUnits(nPm) = 5
        abOptimized(nPm) = False
        afStepValues(nPm) = 1

        '****Create measurement name list****
        Dim saMeasurementNames(moPattern.NumMeasurements - 1) As String
        ' Measurement names come from the pattern, in the pattern's order, so nIndex passed to
        ' RunSystemMeasurements lines up with this list.
        For i = 0 To moPattern.NumMeasurements - 1
            saMeasurementNames(i) = moPattern.MeasurementName(i)
            ' Each underscore becomes a space, so "A_B" displays as "A B". Only the displayed name
            ' changes, not the order.
            saMeasurementNames(i) = saMeasurementNames(i).Replace("_", " ")
        Next

        '****Create display settings****
        nNumLines = moPattern.NumLines
        ' Line definitions are taken from the pattern, so the display line count always follows
        ' the pattern's NumLines. A NumLines of 0 gives empty arrays.
        ReDim saDispNames(nNumLines - 1)
        ReDim aDispColors(nNumLines - 1)
        ReDim anDispStyle(nNumLines - 1)
        For i = 0 To nNumLines - 1
            saDispNames(i) = moPattern.LineName(i)
            aDispColors(i) = moPattern.LineColor(i)
            anDispStyle(i) = moPattern.LineStyle(i)
        Next

        '****Create name and description****
        sName = "CPS: Support and Resistance Pattern"
        sDescrip = "PAT-" & moPattern.ShortName
        ' sDescrip first holds the short code ("PAT-" plus the pattern's ShortName) and is then
        ' reused inside the full sentence, after the pattern's own description.
        sDescrip = moPattern.Description & "  The " & sDescrip & " system fires signals when support and resistance patterns are recognized."

        '****Initialize the base object****
        InitializeSystem(enuSystemClass.gcPatternSystem)
        ' The short code is rebuilt the same way as in the description, so both stay in step with
        ' moPattern.ShortName.
        InitializeDescription(sName, "PAT-" & moPattern.ShortName, sDescrip)
        InitializeParameters(numParms, asParmNames, aeParmTypes, afFixedValues)
        InitializeDisplaySettings(saDispNames.Length, saDispNames, aDispColors, anDispStyle, Nothing)
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abMasksProcSquare, numUnits, anUnitIndexes, asUnits)
        InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimized)
        InitializeSystemMeasurements(saMeasurementNames.Length, saMeasurementNames)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Support and Resistance Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Reports no warm-up records.
        Return CInt(0)
    End Function

    ''' <summary>
    ''' Returns True and leaves sErrorDescription untouched.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ValidParameters = True

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup pattern****
        nPm = 0
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) = True Then
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next
        ' Set after the mapping loop so that this value wins over anything the loop wrote to
        ' pattern index 9. Signal and measurement runs use -1, and the plot run uses 1.
        moPattern.ParameterValue(9) = -1

        ' Strength is read from slot NumUserParms, the last slot, and cast to enuPatternPower.
        ' Base slots 3 and 4 are rounded by CInt (half to even) into the two trailing integers. No
        ' plot object is passed and the result is discarded.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern,
                           CType(CInt(ParameterValue(moPattern.NumUserParms)), enuPatternPower), CInt(ParameterValue(3)), CInt(ParameterValue(4)))

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)

        Dim nLine As Integer
        Dim udtResults() As CPatternBase.TypePatternResult
        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup line info****
        For nLine = 0 To NumLines - 1
            ' Line settings are pushed first here. The order relative to the parameter mapping
            ' does not matter, because both finish before RunSignals.
            moPattern.LineColor(nLine) = LineColor(nLine)
            moPattern.LineStyle(nLine) = LineStyle(nLine)
            moPattern.LineWidth(nLine) = LineWidth(nLine)
        Next

        '****Setup pattern****
        nPm = 0
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) = True Then
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next
        ' The plot run sets pattern index 9 to 1, where the signal and measurement runs set -1. It
        ' is applied after the mapping loop for the same reason as in CreateSignals.
        moPattern.ParameterValue(9) = 1

        ' Covers every record, 0 through NumRec - 1, with plotting enabled. The trailing arguments
        ' are built the same way as in CreateSignals.
        udtResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern,
                           CType(CInt(ParameterValue(moPattern.NumUserParms)), enuPatternPower), CInt(ParameterValue(3)), CInt(ParameterValue(4)))

        ' Draws the results of the RunSignals call just above, using the line settings copied
        ' earlier.
        PlotSignals(udtResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase,
                                                         ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
                                                         ByVal nIndex As Integer, ByRef afMeasurement() As Single)

        Dim nPm As Integer
        Dim nParm As Integer

        '****Setup pattern****
        nPm = 0
        For nParm = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(nParm) = True Then
                If moPattern.ParameterType(nParm) = enuParamType.enuParamTypeString Then
                    moPattern.ParameterValueString(nParm) = ParameterValueString(nPm)
                Else
                    moPattern.ParameterValue(nParm) = ParameterValue(nPm)
                End If
                nPm = nPm + 1
            End If
        Next
        ' Uses the same -1 as CreateSignals, so measurements are taken under the same pattern
        ' setting as signal generation.
        moPattern.ParameterValue(9) = -1

        ' The helper's returned array replaces the caller's array through the ByRef argument.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)

    End Sub

End Class
