' Wraps the support and resistance pattern as a system. Pattern parameters 0 and 11 are kept out
' of the user's editable list. The line names, colours and styles come from the pattern itself,
' and measurement names are tidied for display. Before each run, the editable system values are
' copied into the shared moPattern instance. Parameter 11 is then set directly: -1 for signal
' generation and measurements, 1 for plotting. Unlike the other pattern systems, the two bound
' arguments passed to RunSignals come from system parameters 3 and 4.
Imports System.Drawing
Imports CallaRo

Public Class CSystemPATSAR7
    Inherits CSystemBase

    Private moPattern As New SeldaTiaThree.CPatternSupportResistance3

    Public Sub New()

        With moPattern
            ' There are twelve flags, with the first and last False, so pattern parameters 0 and
            ' 11 get no system slot. The remaining ten keep their order, shifted down by one in
            ' system numbering.
            .mabParmIsEditable = {False, True, True, True, True, True, True, True, True, True, True, False}
        End With

        Dim lNIX As Integer
        Dim lNIY As Integer

        '+++ Set up common portion of parameters
        Dim lNumParms As Integer = moPattern.NumUserParms + 1
        ' Entry k of each array describes system parameter k. The arrays are sized NumUserParms +
        ' 1, with the final slot reserved for Strength.
        Dim sPN(lNumParms - 1) As String ' Parameter Names
        Dim oPT(lNumParms - 1) As CallaRo.enuParamType ' Parameter types
        Dim sPFV(lNumParms - 1) As Single ' Fixed values
        Dim sPDMIN(lNumParms - 1) As Single ' Display min values
        Dim sPDMAX(lNumParms - 1) As Single ' Display max values
        Dim bPUU(lNumParms - 1) As Boolean ' Display units?
        Dim bPO(lNumParms - 1) As Boolean ' Optimized?
        Dim sPSTEP(lNumParms - 1) As Single ' Optimization increment values
        Dim sPEV(lNumParms - 1)() As String
        Dim lPENUM(lNumParms - 1)() As Integer
        Dim lPENUMC(lNumParms - 1) As Integer

        ' lNIX advances only for editable pattern parameters. With pattern parameter 0 hidden,
        ' pattern parameter 1 becomes system parameter 0, and so on.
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
        ' Strength is appended as the last system parameter and read back as
        ' ParameterValue(NumParameters - 1). It is fixed at 1, displays from 1 to 5 in steps of 1,
        ' and is not optimized.
        sPN(lNIX) = "Strength"
        oPT(lNIX) = enuParamType.eFixed
        sPFV(lNIX) = 1.0F
        sPDMIN(lNIX) = 1.0F
        sPDMAX(lNIX) = 5.0F
        bPUU(lNIX) = False
        lPENUMC(lNIX) = 5
        bPO(lNIX) = False
        sPSTEP(lNIX) = 1.0F

        '+++ Setup line names and styles
        Dim sMeasurementNames(moPattern.NumMeasurements - 1) As String

        For lNIX = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(lNIX) = moPattern.MeasurementName(lNIX)
            ' Underscores become spaces for display, so a name such as "Max_Level" is shown as
            ' "Max Level".
            sMeasurementNames(lNIX) = sMeasurementNames(lNIX).Replace("_", " ")
        Next lNIX

        ' The line names, colours and styles all come from the pattern, so the display line count
        ' always matches moPattern.NumLines.
        Dim lNumLines As Integer = moPattern.NumLines
        Dim sLN(lNumLines - 1) As String ' Line names
        Dim oLC(lNumLines - 1) As Color ' Line colors
        Dim oLS(lNumLines - 1) As enuLineStyle ' Line styles

        For lNIX = 0 To lNumLines - 1
            sLN(lNIX) = moPattern.LineName(lNIX)
            oLC(lNIX) = moPattern.LineColor(lNIX)
            oLS(lNIX) = moPattern.LineStyle(lNIX)
        Next lNIX

        '+++ Description
        Dim sName As String = "CPS7: Support and Resistance Pattern"
        ' The short name is built from the pattern's own ShortName, and the same string is reused
        ' inside the description text.
        Dim sShortName As String = "PAT7-" & moPattern.ShortName
        Dim sDescription As String = moPattern.Description & "  The " & sShortName & " system fires signals when support and resistance patterns are recognized."

        '+++ Initialize the UI components
        InitializeSystem(enuSystemClass.ePatterns)
        InitializeDescription(293, sName, sShortName, sDescription)
        ' lNumParms is passed as the count, which is NumUserParms + 1 with Strength included.
        InitializeParameters(lNumParms, sPN, oPT, sPFV)
        InitializeDisplaySettings(lNumLines, sLN, oLC, oLS, Nothing)
        InitializeParameterDisplaySettings(sPDMIN, sPDMAX, bPUU, lPENUMC, lPENUM, sPEV)
        InitializeOptimization(sPDMIN, sPDMAX, sPSTEP, bPO)
        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Support and Resistance Pattern"
        End Get
    End Property


    ''' <summary>
    ''' Always returns 0, so no warm-up records are reserved.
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

    ''' <summary>
    ''' Copies the editable values into the pattern, then sets pattern parameter 11, which the loop
    ''' never touches because it is not editable. The two bound arguments to RunSignals are system
    ''' parameters 3 and 4 in editable-list numbering, not pattern indices.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lNIX As Integer
        Dim lNIY As Integer

        '+++ Populate the pattern with parameters from the system
        lNIX = 0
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
        ' This is set after the copy loop so that nothing overwrites it. Signal generation uses -1
        ' here, while CreatePlot sets 1.
        moPattern.ParameterValue(11) = -1

        '+++ Now run the signals
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, ParameterValue(NumParameters - 1), ParameterValue(3), ParameterValue(4))

    End Sub

    ''' <summary>
    ''' Copies styling and parameters, sets parameter 11 to 1, and runs over the full series with
    ''' plotting enabled. It passes system parameters 3 and 4 as the bounds, as CreateSignals does,
    ''' and then plots the results.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim oResult() As CPatternBase.TypePatternResult
        Dim lNIX As Integer
        Dim lNIY As Integer
        Dim lNIZ As Integer

        '+++ Initialize line styles and colors
        For lNIX = 0 To NumLines - 1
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
        ' The plotting path uses 1 for this hidden parameter, unlike the -1 used by signal
        ' generation and measurements.
        moPattern.ParameterValue(11) = 1

        '+++ Get the signals
        oResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, ParameterValue(NumParameters - 1), ParameterValue(3), ParameterValue(4))

        '+++ And plot them
        PlotSignals(oResult, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    ''' <summary>
    ''' Prepares the pattern the same way CreateSignals does, with the editable values copied and
    ''' parameter 11 set to -1. It then replaces the caller's afMeasurement array with what
    ''' RunSystemMeasurements returns for nIndex over lStartRec to lEndRec.
    ''' </summary>
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
        'This subroutine can assume that the UI is set

        Dim lNIX As Integer
        Dim lNIY As Integer

        '+++ Populate the pattern with parameters from the system
        lNIX = 0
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
        ' Measurements run with the same hidden setting as signal generation, not the plotting
        ' value.
        moPattern.ParameterValue(11) = -1

        '+++ Call the pattern's run function
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)

    End Sub

End Class
