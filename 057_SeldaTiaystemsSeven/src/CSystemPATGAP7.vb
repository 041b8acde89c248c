' Wraps the gap pattern object as a trading system. It builds system parameters from the pattern's
' editable ones plus a trailing fixed Strength parameter. It refreshes the shared moPattern
' instance from the system before every run. CreateSignals runs the pattern over the requested
' record range. CreatePlot first copies line styling into the pattern, then runs over the full
' series and plots the resulting pattern results. The Strength value is passed to RunSignals along
' with the fixed bounds 0 and 250.
Imports System.Drawing
Imports CallaRo

Public Class CSystemPATGAP7
    Inherits CSystemBase

    ''' <summary>
    ''' Every method reads and writes this one instance, so its parameter values always reflect the
    ''' most recent CreateSignals or CreatePlot call.
    ''' </summary>
    Private moPattern As New SeldaTiaThree.CPatternGap3

    Public Sub New()
        With moPattern
            ' There are thirteen flags, all True, one per pattern parameter. They are assigned
            ' before the metadata loop and the run methods consult ParameterEditable.
            .mabParmIsEditable = {True, True, True, True, True, True, True, True, True, True, True, True, True}

        End With

        Dim lNIX As Integer
        Dim lNIY As Integer
        Dim sDescription As String

        '+++ Setup shorts/longs as display lines
        Dim sOLNames() As String = {"Shorts", "Longs"}
        ' Index 0 is Shorts in red and index 1 is Longs in lime green. oOLStyles is allocated with
        ' two entries that stay at the enum's default value.
        Dim oOLColors() As Drawing.Color = {Color.Red, Color.LimeGreen}
        Dim oOLStyles(sOLNames.Length - 1) As enuLineStyle

        '+++ Set up common portion of parameters
        Dim lNumParms As Integer = moPattern.NumUserParms + 1
        ' Entry k of each of these parallel arrays describes system parameter k. The arrays are
        ' sized NumUserParms + 1 to leave room for the Strength slot appended after the loop.
        Dim sPN(lNumParms - 1) As String ' Parameter Names
        Dim oPT(lNumParms - 1) As CallaRo.enuParamType ' Parameter types
        Dim sPFV(lNumParms - 1) As Single ' Fixed values
        Dim sPDMIN(lNumParms - 1) As Single ' Display min values
        Dim sPDMAX(lNumParms - 1) As Single ' Display max values
        Dim bPUU(lNumParms - 1) As Boolean ' Display units?
        Dim bPO(lNumParms - 1) As Boolean ' Optimized?
        Dim sPSTEP(lNumParms - 1) As Single ' Optimization increment values
        ' Each jagged row starts as Nothing and is handed to ParameterDisplayEnum in the same call
        ' that fills lPENUMC. The Strength row is never handed over.
        Dim sPEV(lNumParms - 1)() As String
        Dim lPENUM(lNumParms - 1)() As Integer
        Dim lPENUMC(lNumParms - 1) As Integer
        Dim sMeasurementNames(moPattern.NumMeasurements - 1) As String

        For lNIX = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(lNIX) = moPattern.MeasurementName(lNIX)
        Next lNIX

        ' Only editable pattern parameters get a system slot. lNIX advances only on those, so
        ' after the loop it equals the number copied, which is also the index where Strength goes.
        lNIX = 0
        For lNIY = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(lNIY) Then
                sPN(lNIX) = moPattern.ParameterName(lNIY)
                oPT(lNIX) = moPattern.ParameterType(lNIY)
                sPFV(lNIX) = moPattern.ParameterFixedValue(lNIY)
                sPDMIN(lNIX) = moPattern.ParameterDisplayMin(lNIY)
                sPDMAX(lNIX) = moPattern.ParameterDisplayMax(lNIY)
                bPUU(lNIX) = moPattern.ParameterUsesUnit(lNIY)
                lPENUMC(lNIX) = moPattern.ParameterDisplayEnum(lNIY, lPENUM(lNIX), sPEV(lNIX))
                bPO(lNIX) = moPattern.ParameterOptimized(lNIY)
                sPSTEP(lNIX) = moPattern.ParameterIncrementValue(lNIY)
                lNIX += 1
            End If
        Next lNIY
        ' Strength becomes the last system parameter, which is why the run methods read it as
        ' ParameterValue(NumParameters - 1). Its value is fixed at 1, its display range is 1 to 5
        ' with step 1, and it is not optimized.
        sPN(lNIX) = "Strength"
        oPT(lNIX) = enuParamType.eFixed
        sPFV(lNIX) = 1.0F
        sPDMIN(lNIX) = 1.0F
        sPDMAX(lNIX) = 5.0F
        bPUU(lNIX) = False
        lPENUMC(lNIX) = 5
        bPO(lNIX) = False
        sPSTEP(lNIX) = 1.0F

        '+++ Description
        sDescription = moPattern.Description & "  The PAT7-GAP system fires signals when Gap patterns are recognized."

        '+++ Initialize the UI components
        InitializeDescription(293, "CPS7: Gap Pattern", "PAT7-GAP", sDescription)
        ' lNIX + 1 is the number of filled entries: the editable parameters plus Strength. If all
        ' 13 flags take effect, that count is 14.
        InitializeParameters(lNIX + 1, sPN, oPT, sPFV)
        ' The line count is taken from the pattern, while the names and colours cover only two
        ' lines.
        InitializeDisplaySettings(moPattern.NumLines, sOLNames, oOLColors, oOLStyles, Nothing)
        InitializeParameterDisplaySettings(sPDMIN, sPDMAX, bPUU, lPENUMC, lPENUM, sPEV)
        InitializeOptimization(sPDMIN, sPDMAX, sPSTEP, bPO)
        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Gap Pattern"
        End Get
    End Property

    ''' <summary>
    ''' Always returns 0, so the base class reserves no warm-up records for this system.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        '+++ Return the maximum lookback period required for valid calculations
        Return 0

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        '+++ Return true if parameters are OK, false otherwise.  If false
        '    also return a description of the problem in sErrorDescription.

        Return True ' For this system assume it uses valid parameters defined by the user interface

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lNIX As Integer
        Dim lNIY As Integer

        '+++ Populate the pattern with parameters from the system
        lNIX = 0
        ' Pushes the current system values into the pattern using the constructor's editable-only
        ' order. Enum-typed parameters go through ParameterValueString and all others through
        ' ParameterValue. This has to happen before RunSignals, because the shared pattern would
        ' otherwise keep the previous run's values.
        With moPattern
            For lNIY = 0 To .NumParameters - 1
                If .ParameterEditable(lNIY) Then
                    If moPattern.ParameterType(lNIY) = enuParamType.eDisplayEnum Then
                        moPattern.ParameterValueString(lNIY) = ParameterValueString(lNIX)
                    Else
                        .ParameterValue(lNIY) = ParameterValue(lNIX)
                    End If
                    lNIX += 1
                End If
            Next lNIY
        End With

        '+++ Now run the signals
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, ParameterValue(NumParameters - 1), 0, 250)

    End Sub

    ''' <summary>
    ''' Syncs styling, then parameters, then runs from record 0 to oDP.NumRec - 1 with plotting
    ''' enabled. PlotSignals receives the same result array that RunSignals returned.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim oResult() As CPatternBase.TypePatternResult
        Dim lNIX As Integer
        Dim lNIY As Integer
        Dim lNIZ As Integer

        '+++ Initialize line styles and colors
        For lNIX = 0 To NumLines - 1
            ' Copies the system's colour, style and width for each line index into the pattern
            ' before the signals are generated and drawn.
            With moPattern
                .LineColor(lNIX) = LineColor(lNIX)
                .LineStyle(lNIX) = LineStyle(lNIX)
                .LineWidth(lNIX) = LineWidth(lNIX)
            End With
        Next lNIX

        '+++ Populate the pattern with parameters from the system
        lNIY = 0
        With moPattern
            For lNIZ = 0 To .NumParameters - 1
                If .ParameterEditable(lNIZ) Then
                    If moPattern.ParameterType(lNIZ) = enuParamType.eDisplayEnum Then
                        moPattern.ParameterValueString(lNIZ) = ParameterValueString(lNIY)
                    Else
                        .ParameterValue(lNIZ) = ParameterValue(lNIY)
                    End If
                    lNIY += 1
                End If
            Next lNIZ
        End With

        '+++ Get the signals
        oResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, ParameterValue(NumParameters - 1), 0, 250)

        '+++ And plot them
        PlotSignals(oResult, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    ''' <summary>
    ''' Does nothing, so the caller's afMeasurement array is left unchanged.
    ''' </summary>
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
        'This subroutine can assume that the UI is set

    End Sub

End Class
