Imports System.Drawing
Imports CallaRo
Imports SeldaTiaThree
Imports TorveRo
Imports JalmeRo


''' <summary>
''' Signal system that runs a top and bottom pattern. It forwards its own parameters into the
''' pattern object, then runs and draws the matches the pattern reports.
''' </summary>
Public Class CSystemPATDM3
    Inherits CSystemBase

    Dim moPattern As CPatternTopBottom

    Public Sub New()
        moPattern = New CPatternTopBottom
        InitializeSystem(enuSystemClass.Pattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS3: Double and Multiple Tops and Bottoms Pattern", "PAT3-DM", "double and multiple top and bottom")
    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Runs the pattern over every record in the data, not a requested range, and draws the
        ' results on oPlot.
        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nParamNum As Integer
        Dim j As Integer

        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        ' The system's parameter list maps onto the pattern's editable parameters in the same
        ' order. nParamNum counts only editable ones, so system parameter k feeds the k-th
        ' editable pattern parameter. Pattern parameters that are not editable keep their own
        ' values.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.ePPTString Then
                    ' String parameters travel through ParameterValueString, and all other types
                    ' through ParameterValue. Sending a string parameter by value would lose its
                    ' text.
                    moPattern.ParameterValueString(j) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' The last system parameter is always read as the pattern power, whatever the mapping loop
        ' consumed. It has to stay after every parameter that feeds an editable pattern parameter.
        ' The two numbers are the minimum and maximum strength bounds, here 0 and 100000.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

        ' RunSignals is called with oPlot and True here, so its results can be drawn.
        ' CreateSignals calls it with Nothing and False and ignores the returned array.
        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim i As Integer
        Dim nParamNum As Integer

        ' Same parameter mapping as CreatePlot. Both must be kept identical, or signals and
        ' drawings would come from different pattern settings.
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = enuParamType.ePPTString Then
                    moPattern.ParameterValueString(i) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(i) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' Unlike CreatePlot, this honours the caller's nStartRec to nEndRec range and draws
        ' nothing.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

    End Sub

    '********************************************************************************************
    'WarmupPeriod
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' The warmup is the sixth entry of the maximum parameter values, so afMaxParam needs at
        ' least six elements. CInt rounds to the nearest whole number, with halves going to even,
        ' so 12.5 gives 12.
        Return CInt(afMaxParam(5))

    End Function

End Class


'*******************************************************************************
'Display code follows below
'*******************************************************************************

Public Class CSystemPATFIB5
    Inherits CSystemBase

    ''' <summary>
    ''' Each instance holds its own Fibonacci pattern object. The line settings are written into it
    ''' on every plot.
    ''' </summary>
    Dim moPattern As CPatternFibonacci3

    Public Sub New()
        moPattern = New CPatternFibonacci3
        InitializeSystem(enuSystemClass.Pattern)
        InitializeTermSystem(Me, moPattern, "CPS5: Fibonacci Retracement Pattern", "PAT5-" & moPattern.ShortName, "Fibonacci retracement")
    End Sub

    '********************************************************************************************
    'AdvisorText
    '
    'Description: returns the advisor text for the system
    '
    'Parameters: none
    '   
    'Returns: the advisor text
    '
    'Modification history:
    ' 07/02/15 - Created
    '********************************************************************************************
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Fibonacci Retracement Pattern"
        End Get
    End Property

    '********************************************************************************************
    'WarmupPeriod
    '
    'Description: Finds the maximum lookback length of the system.
    '
    'Parameters:
    '   a[Maximum param]       - the maximum parameters.
    '
    'Returns: an integer - the total warmup period
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' No warmup is requested, so the system has no lookback before its first signal.
        Return 0

    End Function

    '********************************************************************************************
    'ValidParameters()
    '
    'Description: Tests the validity of the system parameters.  That is, the function combination 
    'of parameters must compile.  If not, the routine returns False and gives a description
    'of the problem in the error description.
    '
    'Parameters:
    '   sErrorDescription - description of the error if the parameters are invalid.
    '
    'Returns: True if the parameters are valid, else false.
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Every parameter combination is accepted, and sErrorDescription is left as passed in.
        Return True

    End Function

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' The Fibonacci system uses five parameters. Index 0 picks the pattern, indexes 1 to 3
        ' switch the plotted terms on or off, and index 4 is the power.
        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim eTermsToPlot As CPatternPlotManager.enuPatternTerm
        Dim enuPower As enuPatternPower

        nPatternToRun = moPattern.GetAllPatternCodes()

        ' A pattern value of 0 leaves sPattern empty, which is the same value the list systems
        ' show as "All". A value n from 1 upward picks code n - 1. For example, 3 selects
        ' nPatternToRun(2).
        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        ' eTermsToPlot starts at zero because it is never assigned before this point. Each switch
        ' adds a separate bit, 1, 2 or 4, so the sum works like a bitwise Or. For example,
        ' switches 1 and 3 on give 1 + 4 = 5, and all switches off give 0. Each bit is added at
        ' most once, so no sum can spill into another bit.
        If ParameterValue(1) <> 0 Then eTermsToPlot += 1
        If ParameterValue(2) <> 0 Then eTermsToPlot += 2
        If ParameterValue(3) <> 0 Then eTermsToPlot += 4

        ' The power is the fifth parameter here, not the last one as in the mapping systems.
        enuPower = CType(ParameterValue(4), enuPatternPower)

        ' Strength bounds of 0 to 1000 are applied here. The selected pattern and plot terms are
        ' passed on as well.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, eTermsToPlot)

    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description: Creates variables to hold trading signals based on system parameters and the 
    'data passed to it.  The trading signals are returned to the calling program to be drawn
    'on the screen or used for additional calculations.
    '
    'Parameters:
    '   oDP - a data structure containing DateTime, open, close, high, low and volume information
    '
    'Modification history:
    ' 02/01/15 - Created
    ' 02/18/15 - Change in signal call
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Same parameter decoding as CreateSignals, but it runs over every record and draws. Any
        ' change to the decoding must be made in both places.
        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim eTermsToPlot As CPatternPlotManager.enuPatternTerm
        Dim enuPower As enuPatternPower

        ' Copies the user's line colour, style and width into the pattern before running it, so
        ' the drawing follows the system's display settings. The loop uses the system's NumLines,
        ' so the pattern must have at least that many lines.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        nPatternToRun = moPattern.GetAllPatternCodes()

        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        If ParameterValue(1) <> 0 Then eTermsToPlot += 1
        If ParameterValue(2) <> 0 Then eTermsToPlot += 2
        If ParameterValue(3) <> 0 Then eTermsToPlot += 4

        enuPower = CType(ParameterValue(4), enuPatternPower)

        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, eTermsToPlot)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CalculateSystemMeasurements
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
    End Sub

End Class

''' <summary>
''' Gap pattern system with two parameters: which gap pattern to use (0 means all), and the power
''' from 1 to 5. All plot terms are always drawn.
''' </summary>
Public Class CSystemPATGAP5
    Inherits CSystemBase

    ''' <summary>
    ''' This field initializer runs before the rest of the constructor body, so New can already
    ''' query the pattern's codes, lines and names.
    ''' </summary>
    Dim moPattern As CPatternGap3 = New CPatternGap3

    'Constructor
    Public Sub New()

        Dim i As Integer
        Dim j As Integer
        Dim nNumPatterns As Integer
        Dim anPatClassArray() As String
        Dim lNumParams As Integer
        Dim sParamNames() As String
        Dim aeProperty() As enuParamType
        Dim afDefaultValues() As Single
        Dim afMinValues() As Single
        Dim afMaxValues() As Single
        Dim abLogStep() As Boolean
        Dim afOptStepValue() As Single
        Dim abOptDefault() As Boolean
        Dim nNumLines As Integer
        Dim sLineNames() As String
        Dim aColors() As Color
        Dim aeStyles() As enuLineStyle
        Dim anColsPerParam() As Integer
        Dim asColTitles()() As String
        Dim anColNums()() As Integer


        'Define some arrays
        anPatClassArray = moPattern.GetAllPatternCodes()

        'Input system properties
        lNumParams = 2
        ' The list range and its column table below are both sized from this count. Adding or
        ' removing a pattern code changes both of them.
        nNumPatterns = anPatClassArray.Length

        'Define the parameters
        ReDim sParamNames(1)
        ReDim aeProperty(1)
        ReDim afDefaultValues(1)
        ReDim afMinValues(1)
        ReDim afMaxValues(1)
        ReDim abLogStep(1)
        ReDim afOptStepValue(1)
        ' abOptDefault is never filled in, so both entries stay False.
        ReDim abOptDefault(1)

        'Parameter names
        sParamNames(0) = "Pattern"
        sParamNames(1) = "Strength"

        'Define the parameter types
        aeProperty(0) = enuParamType.ePPTList
        aeProperty(1) = enuParamType.ePPTInteger

        'Define min and max values
        afMinValues(0) = 0
        ' The maximum pattern value equals the number of codes, because 0 is reserved for "All"
        ' and 1 to n map to codes 0 to n - 1.
        afMaxValues(0) = nNumPatterns

        'Define min and max values
        afMinValues(1) = 1
        ' Range 1 to 5 limits the power that CreateSignals and CreatePlot cast to enuPatternPower.
        afMaxValues(1) = 5

        'Defaults
        afDefaultValues(0) = 0
        afDefaultValues(1) = 1

        'False for most
        abLogStep(0) = False
        abLogStep(1) = False

        afOptStepValue(0) = 1
        ' A step of 1 keeps optimised values whole, so the list index and the power stay whole
        ' numbers.
        afOptStepValue(1) = 1


        'The number of lines displayed on the price graph
        nNumLines = moPattern.NumLines

        'Names of the lines.  Will be plotted based on a pretty complex routine.
        ReDim sLineNames(nNumLines - 1)
        ' These arrays are sized from the pattern's own line count, so the system shows exactly
        ' the pattern's lines. A count of 0 gives empty arrays, not an error.
        ReDim aColors(nNumLines - 1)
        ReDim aeStyles(nNumLines - 1)
        For i = 0 To nNumLines - 1
            sLineNames(i) = moPattern.LineName(i)
            aColors(i) = moPattern.LineColor(i)
            aeStyles(i) = moPattern.LineStyle(i)
        Next

        'Set the form definitions
        ' Define the input arrays
        Dim sSystemName As String                   'The name of the system
        Dim sShortName As String                    'The short name of the system
        Dim sDescription As String                  'A description of the system

        ' Only the list parameter gets column titles and numbers. The strength entries stay
        ' Nothing.
        ReDim asColTitles(lNumParams - 1)
        ReDim anColNums(lNumParams - 1)
        ReDim anColsPerParam(lNumParams - 1)

        ' The list has one more entry than there are codes. Entry 0 is "All", and entry j
        ' describes code j - 1. For example, with 4 codes there are 5 entries, numbered 0 to 4.
        anColsPerParam(0) = nNumPatterns + 1
        asColTitles(0) = New String(nNumPatterns) {}
        ' anColNums(0)(0) keeps the Integer default of 0, which matches the "All" entry.
        anColNums(0) = New Integer(nNumPatterns) {}

        asColTitles(0)(0) = "0 - " & "All"
        For j = 1 To nNumPatterns
            asColTitles(0)(j) = j.ToString() & " - " & moPattern.PatternDescriptionFromCode(anPatClassArray(j - 1)).ToString()
            anColNums(0)(j) = j
        Next

        sSystemName = "CPS5: Gap Pattern"       'The name of the system
        ' The short name is built from the pattern's own short name, and it is then reused inside
        ' the description text.
        sShortName = "PAT5-" & moPattern.ShortName      'The short name of the system
        sDescription = moPattern.Description & "  The " & sShortName & " system fires signals when gap patterns are recognized."       'A description of the system

        'Call the base classes to initialize
        InitializeSystem(enuSystemClass.ePATUnknown)
        InitializeDescription(sSystemName, sShortName, sDescription)
        InitializeParameters(lNumParams, sParamNames, aeProperty, afDefaultValues)
        InitializeDisplaySettings(nNumLines, sLineNames, aColors, aeStyles, Nothing)
        ' The same min and max arrays define both the editor ranges and the optimisation ranges,
        ' so one change moves both.
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abLogStep, anColsPerParam, anColNums, asColTitles)
        InitializeOptimization(afMinValues, afMaxValues, afOptStepValue, abOptDefault)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Gap Pattern"
        End Get
    End Property

    '********************************************************************************************
    'WarmupPeriod
    '
    'Description: Finds the maximum lookback length of the system.
    '
    'Parameters:
    '   a[Maximum param]       - the maximum parameters.
    '
    'Returns: an integer - the total warmup period
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return 0

    End Function

    '********************************************************************************************
    'ValidParameters()
    '
    'Description: Tests the validity of the system parameters.  That is, the function combination 
    'of parameters must compile.  If not, the routine returns False and gives a description
    'of the problem in the error description.
    '
    'Parameters:
    '   sErrorDescription - description of the error if the parameters are invalid.
    '
    'Returns: True if the parameters are valid, else false.
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return True

    End Function

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        nPatternToRun = moPattern.GetAllPatternCodes()

        ' The pattern value is decoded the same way as in FIB5 and CreatePlot: 0 means all, and n
        ' selects code n - 1.
        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        enuPower = CType(ParameterValue(1), enuPatternPower)

        ' Gap systems always pass AllTerms, so there are no term switches to decode.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description: Creates variables to hold trading signals based on system parameters and the 
    'data passed to it.  The trading signals are returned to the calling program to be drawn
    'on the screen or used for additional calculations.
    '
    'Parameters:
    '   oDP - a data structure containing DateTime, open, close, high, low and volume information
    '
    'Modification history:
    ' 02/01/15 - Created
    ' 02/18/15 - Change in signal call
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        ' The user's line settings are pushed into the pattern before running, so the drawn lines
        ' match the system's display settings.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        nPatternToRun = moPattern.GetAllPatternCodes()

        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        enuPower = CType(ParameterValue(1), enuPatternPower)

        ' Strength bounds of 0 to 1000 are used, the same as in CreateSignals. Only this call
        ' draws.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CalculateSystemMeasurements
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
    End Sub

End Class

''' <summary>
''' Head and shoulders system that forwards its parameters to the pattern in the same way as the top
''' and bottom system.
''' </summary>
Public Class CSystemPATHNS3
    Inherits CSystemBase

    Dim moPattern As CPatternHeadShoulders

    Public Sub New()
        moPattern = New CPatternHeadShoulders
        InitializeSystem(enuSystemClass.Pattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS3: Head and Shoulders Pattern", "PAT3-HNS", "head and shoulders")
    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nParamNum As Integer
        Dim j As Integer

        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        ' System parameter k maps to the k-th editable pattern parameter, in order. Non-editable
        ' pattern parameters are skipped and keep their own values.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.ePPTString Then
                    moPattern.ParameterValueString(j) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' The power is read from the last system parameter, so it must stay last. The strength
        ' bounds are 0 and 100000.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim i As Integer
        Dim nParamNum As Integer

        ' This mapping must stay identical to the one in CreatePlot.
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = enuParamType.ePPTString Then
                    moPattern.ParameterValueString(i) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(i) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' Only the requested record range is processed, and nothing is drawn.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

    End Sub

    '********************************************************************************************
    'WarmupPeriod
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Needs at least six maximum parameter values. CInt rounds halves to even.
        Return CInt(afMaxParam(5))

    End Function

End Class

'*******************************************************************************
'Display code follows below
'*******************************************************************************

Public Class CSystemPATHNS5
    Inherits CSystemBase

    ''' <summary>
    ''' Head and shoulders system with a single parameter, the power. It has no pattern list, so
    ''' every pattern code is always run.
    ''' </summary>
    Dim moPattern As New CPatternHeadShoulders


    'Constructor
    Public Sub New()

        Dim i As Integer
        Dim anPatClassArray() As String
        Dim lNumParams As Integer
        Dim sParamNames() As String
        Dim aeProperty() As enuParamType
        Dim afDefaultValues() As Single
        Dim afMinValues() As Single
        Dim afMaxValues() As Single
        Dim abLogStep() As Boolean
        Dim afOptStepValue() As Single
        Dim abOptDefault() As Boolean
        Dim nNumLines As Integer
        Dim sLineNames() As String
        Dim aColors() As Color
        Dim aeStyles() As enuLineStyle

        'Define some arrays
        anPatClassArray = moPattern.GetAllPatternCodes()

        'Input system properties
        lNumParams = 1

        'Define the parameters
        ReDim sParamNames(0)
        ReDim aeProperty(0)
        ReDim afDefaultValues(0)
        ReDim afMinValues(0)
        ReDim afMaxValues(0)
        ReDim abLogStep(0)
        ReDim afOptStepValue(0)
        ReDim abOptDefault(0)

        'Parameter names
        sParamNames(0) = "Strength"

        'Define the parameter types
        aeProperty(0) = enuParamType.ePPTInteger

        'Define min and max values
        afMinValues(0) = 1
        ' Range 1 to 5 limits the power that is cast to enuPatternPower.
        afMaxValues(0) = 5

        'Defaults
        afDefaultValues(0) = 1

        'False for most
        abLogStep(0) = False

        afOptStepValue(0) = 1


        'The number of lines displayed on the price graph
        nNumLines = moPattern.NumLines

        'Names of the lines.  Will be plotted based on a pretty complex routine.
        ReDim sLineNames(nNumLines - 1)
        ' These arrays are sized from the pattern's line count. A count of 0 gives empty arrays.
        ReDim aColors(nNumLines - 1)
        ReDim aeStyles(nNumLines - 1)
        For i = 0 To nNumLines - 1
            sLineNames(i) = moPattern.LineName(i)
            aColors(i) = moPattern.LineColor(i)
            aeStyles(i) = moPattern.LineStyle(i)
        Next

        'Set the form definitions

        ' Define the input arrays
        Dim sSystemName As String                   'The name of the system
        Dim sShortName As String                    'The short name of the system
        Dim sDescription As String                  'A description of the system

        sSystemName = "CPS5: Head and Shoulders Pattern"       'The name of the system
        sShortName = "PAT5-" & moPattern.ShortName      'The short name of the system
        sDescription = moPattern.Description & "  The " & sShortName & " system fires signals when head and shoulders patterns are recognized."       'A description of the system

        'Call the base classes to initialize
        InitializeSystem(enuSystemClass.ePATUnknown)
        InitializeDescription(sSystemName, sShortName, sDescription)
        InitializeParameters(lNumParams, sParamNames, aeProperty, afDefaultValues)
        InitializeDisplaySettings(nNumLines, sLineNames, aColors, aeStyles, Nothing)
        ' Uses the short form with no column tables, because the only parameter is an integer.
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abLogStep)
        InitializeOptimization(afMinValues, afMaxValues, afOptStepValue, abOptDefault)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Head and Shoulders Pattern"
        End Get
    End Property


    '********************************************************************************************
    'WarmupPeriod
    '
    'Description: Finds the maximum lookback length of the system.
    '
    'Parameters:
    '   a[Maximum param]       - the maximum parameters.
    '
    'Returns: an integer - the total warmup period
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return 0

    End Function

    '********************************************************************************************
    'ValidParameters()
    '
    'Description: Tests the validity of the system parameters.  That is, the function combination 
    'of parameters must compile.  If not, the routine returns False and gives a description
    'of the problem in the error description.
    '
    'Parameters:
    '   sErrorDescription - description of the error if the parameters are invalid.
    '
    'Returns: True if the parameters are valid, else false.
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return True

    End Function

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        ' With a single parameter, the power is at index 0.
        enuPower = CType(ParameterValue(0), enuPatternPower)

        ' An empty sPattern is the same value the list systems use for "All".
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description: Creates variables to hold trading signals based on system parameters and the 
    'data passed to it.  The trading signals are returned to the calling program to be drawn
    'on the screen or used for additional calculations.
    '
    'Parameters:
    '   oDP - a data structure containing DateTime, open, close, high, low and volume information
    '
    'Modification history:
    ' 02/01/15 - Created
    ' 02/18/15 - Change in signal call
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        ' The user's line settings are pushed into the pattern before drawing.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        enuPower = CType(ParameterValue(0), enuPatternPower)

        ' Covers every record, with strength bounds of 0 to 1000.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CalculateSystemMeasurements
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
    End Sub

End Class

''' <summary>
''' Range pattern system that forwards its parameters to the pattern in the same way as the top and
''' bottom system.
''' </summary>
Public Class CSystemPATRNG3
    Inherits CSystemBase

    Dim moPattern As CPatternRanges

    Public Sub New()
        moPattern = New CPatternRanges
        InitializeSystem(enuSystemClass.Pattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS3: Range Pattern", "PAT3-RNG", "range")
    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nParamNum As Integer
        Dim j As Integer

        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        ' System parameter k maps to the k-th editable pattern parameter. String parameters go
        ' through ParameterValueString.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.ePPTString Then
                    moPattern.ParameterValueString(j) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' The power is taken from the last system parameter, so it must stay last. The strength
        ' bounds are 0 and 100000.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim i As Integer
        Dim nParamNum As Integer

        ' This mapping must stay identical to the one in CreatePlot.
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = enuParamType.ePPTString Then
                    moPattern.ParameterValueString(i) = ParameterValueString(nParamNum)
                Else
                    moPattern.ParameterValue(i) = ParameterValue(nParamNum)
                End If
                nParamNum = nParamNum + 1
            End If
        Next

        ' Only the requested record range is processed, and nothing is drawn.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(NumParameters - 1), enuPatternPower), 0, 100000)

    End Sub

    '********************************************************************************************
    'WarmupPeriod
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' The warmup here is the second maximum parameter value, unlike the sixth used by the
        ' other mapping systems. afMaxParam needs at least two elements.
        Return CInt(afMaxParam(1))

    End Function

End Class

'*******************************************************************************
'Display code follows below
'*******************************************************************************

Public Class CSystemPATRNG5
    Inherits CSystemBase

    ''' <summary>
    ''' This field initializer runs before the constructor body, so New can read pattern codes,
    ''' lines and names.
    ''' </summary>
    Dim moPattern As New CPatternRanges

    '********************************************************************************************
    'Constructor
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Sub New()

        Dim i As Integer
        Dim j As Integer
        Dim nNumPatterns As Integer
        Dim anPatClassArray() As String
        Dim lNumParams As Integer
        Dim sParamNames() As String
        Dim aeProperty() As enuParamType
        Dim afDefaultValues() As Single
        Dim afMinValues() As Single
        Dim afMaxValues() As Single
        Dim abLogStep() As Boolean
        Dim afOptStepValue() As Single
        Dim abOptDefault() As Boolean
        Dim nNumLines As Integer
        Dim sLineNames() As String
        Dim aColors() As Color
        Dim aeStyles() As enuLineStyle
        Dim anColsPerParam() As Integer
        Dim asColTitles()() As String
        Dim anColNums()() As Integer


        'Define some arrays
        anPatClassArray = moPattern.GetAllPatternCodes()

        'Input system properties
        lNumParams = 2
        ' The list range and the column table are both sized from this count.
        nNumPatterns = anPatClassArray.Length

        'Define the parameters
        ReDim sParamNames(1)
        ReDim aeProperty(1)
        ReDim afDefaultValues(1)
        ReDim afMinValues(1)
        ReDim afMaxValues(1)
        ReDim abLogStep(1)
        ReDim afOptStepValue(1)
        ReDim abOptDefault(1)

        'Parameter names
        sParamNames(0) = "Pattern"
        sParamNames(1) = "Strength"

        'Define the parameter types
        aeProperty(0) = enuParamType.ePPTList
        aeProperty(1) = enuParamType.ePPTInteger

        'Define min and max values
        afMinValues(0) = 0
        ' The maximum equals the number of codes, because 0 means "All" and 1 to n select codes 0
        ' to n - 1.
        afMaxValues(0) = nNumPatterns

        'Define min and max values
        afMinValues(1) = 1
        ' Limits the power cast to enuPatternPower to the range 1 to 5.
        afMaxValues(1) = 5

        'Defaults
        afDefaultValues(0) = 0
        afDefaultValues(1) = 1

        'False for most
        abLogStep(0) = False
        abLogStep(1) = False

        afOptStepValue(0) = 1
        afOptStepValue(1) = 1


        'The number of lines displayed on the price graph
        nNumLines = moPattern.NumLines

        'Names of the lines.  Will be plotted based on a pretty complex routine.
        ReDim sLineNames(nNumLines - 1)
        ReDim aColors(nNumLines - 1)
        ReDim aeStyles(nNumLines - 1)
        For i = 0 To nNumLines - 1
            sLineNames(i) = moPattern.LineName(i)
            aColors(i) = moPattern.LineColor(i)
            aeStyles(i) = moPattern.LineStyle(i)
        Next

        'Set the form definitions
        ' Define the input arrays
        Dim sSystemName As String                   'The name of the system
        Dim sShortName As String                    'The short name of the system
        Dim sDescription As String                  'A description of the system

        ReDim asColTitles(lNumParams - 1)
        ReDim anColNums(lNumParams - 1)
        ReDim anColsPerParam(lNumParams - 1)

        ' There are n + 1 entries. Entry 0 is "All" with column number 0 by default, and entry j
        ' describes code j - 1.
        anColsPerParam(0) = nNumPatterns + 1
        asColTitles(0) = New String(nNumPatterns) {}
        anColNums(0) = New Integer(nNumPatterns) {}

        asColTitles(0)(0) = "0 - " & "All"
        For j = 1 To nNumPatterns
            asColTitles(0)(j) = j.ToString() & " - " & moPattern.PatternDescriptionFromCode(anPatClassArray(j - 1)).ToString()
            anColNums(0)(j) = j
        Next

        sSystemName = "CPS5: Range Pattern"       'The name of the system
        sShortName = "PAT5-" & moPattern.ShortName      'The short name of the system
        sDescription = moPattern.Description & "  The " & sShortName & " system fires signals when range patterns are recognized."       'A description of the system

        'Call the base classes to initialize
        InitializeSystem(enuSystemClass.ePATUnknown)
        InitializeDescription(sSystemName, sShortName, sDescription)
        InitializeParameters(lNumParams, sParamNames, aeProperty, afDefaultValues)
        InitializeDisplaySettings(nNumLines, sLineNames, aColors, aeStyles, Nothing)
        ' The same min and max arrays set both the editor ranges and the optimisation ranges.
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abLogStep, anColsPerParam, anColNums, asColTitles)
        InitializeOptimization(afMinValues, afMaxValues, afOptStepValue, abOptDefault)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Range Pattern"
        End Get
    End Property


    '********************************************************************************************
    'WarmupPeriod
    '
    'Description: Finds the maximum lookback length of the system.
    '
    'Parameters:
    '   a[Maximum param]       - the maximum parameters.
    '
    'Returns: an integer - the total warmup period
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' No warmup is requested.
        Return 0

    End Function

    '********************************************************************************************
    'ValidParameters()
    '
    'Description: Tests the validity of the system parameters.  That is, the function combination 
    'of parameters must compile.  If not, the routine returns False and gives a description
    'of the problem in the error description.
    '
    'Parameters:
    '   sErrorDescription - description of the error if the parameters are invalid.
    '
    'Returns: True if the parameters are valid, else false.
    '
    'Modification history:
    ' 02/01/15 - Created
    '********************************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Every parameter combination is accepted, and sErrorDescription is left unchanged.
        Return True

    End Function

    '********************************************************************************************
    'CreateSignals
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        nPatternToRun = moPattern.GetAllPatternCodes()

        ' 0 leaves sPattern empty for all patterns, and n selects code n - 1. For example, 1
        ' selects the first code.
        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        enuPower = CType(ParameterValue(1), enuPatternPower)

        ' All plot terms are always passed, with strength bounds of 0 to 1000.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

    End Sub

    '********************************************************************************************
    'CreatePlot
    '
    'Description: Creates variables to hold trading signals based on system parameters and the 
    'data passed to it.  The trading signals are returned to the calling program to be drawn
    'on the screen or used for additional calculations.
    '
    'Parameters:
    '   oDP - a data structure containing DateTime, open, close, high, low and volume information
    '
    'Modification history:
    ' 02/01/15 - Created
    ' 02/18/15 - Change in signal call
    '********************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim aoRes() As CPatternBase.TypePatternResult
        Dim nMinStrength As Integer = 0
        Dim nMaxStrength As Integer = 1000
        Dim nPatternToRun() As String
        Dim sPattern As String = ""
        Dim enuPower As enuPatternPower

        ' The user's line settings are pushed into the pattern before running.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = MyBase.LineColor(i)
            moPattern.LineStyle(i) = MyBase.LineStyle(i)
            moPattern.LineWidth(i) = MyBase.LineWidth(i)
        Next

        nPatternToRun = moPattern.GetAllPatternCodes()

        If ParameterValue(0) > 0 Then
            sPattern = nPatternToRun(CInt(ParameterValue(0)) - 1)
        End If

        enuPower = CType(ParameterValue(1), enuPatternPower)

        ' Covers every record with the same decoding as CreateSignals. Only this call draws.
        aoRes = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, enuPower, nMinStrength, nMaxStrength, sPattern, CPatternPlotManager.enuPatternTerm.AllTerms)

        PlotSignals(aoRes, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    '********************************************************************************************
    'CalculateSystemMeasurements
    '
    'Description:
    '
    'Parameters:
    '   
    '
    'Returns:
    '
    'Modification history:
    ' 04/30/15 - Created
    '********************************************************************************************
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
    End Sub

End Class
