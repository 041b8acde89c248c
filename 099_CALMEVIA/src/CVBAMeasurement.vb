' Wraps a script function, named after the measurement file, as a plottable measurement that
' yields one value per record. Construction reads the optional "ghost" command-line value into
' BARS_BACK, registers for compile notifications and looks up the compiled function. After each
' relevant compile, UpdateDelegate looks the function up again. Transform evaluates it at a single
' record and can add a ghost value from data shortened by BARS_BACK records, while TransformAll
' and Plot use the whole returned series. Every call to the script sits between _PushObjects and
' _PopObjects, which hand the data to the script and then release it.
Imports VelsaNor
Imports System.IO
Imports CallaRo
Imports NSEditor

Public NotInheritable Class CVBAMeasurement
    Inherits CMeasurementBase
    Implements ICompileNotification

    ''' <summary>
    ''' Number of records dropped from the data before the ghost value is computed; it stays 2
    ''' unless Set_BARSBACK finds a numeric "ghost" argument.
    ''' </summary>
    Private BARS_BACK As Integer = 2

    Private Const msPARAMID As String = "ByVal _StartRec As Integer"
    ''' <summary>
    ''' GetProcInfo swaps "_Measurement" for the file name, so for "RSI2.vb" the script must declare
    ''' "Public Function RSI2(ByVal _StartRec As Integer) As Single()".
    ''' </summary>
    Private Const msPROCMEASUREMENT As String = "Public Function _Measurement(ByVal _StartRec As Integer) As Single()"

    ''' <summary>
    ''' Must match the DelegateMeasurement signature, or the lookup in GetDelegate finds nothing.
    ''' </summary>
    Private Shared matParamType() As Type = {GetType(Integer)}
    Private Shared ReadOnly moReturnType As Type = GetType(Single())

    Private mdelMeasurement As DelegateMeasurement
    Private msPath As String

    'ICompileNotifiation variables
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String = ""
    Private moStackTrace As Diagnostics.StackTrace


    Public Sub New(ByVal sPath As String)
        Dim asInputs(-1) As String
        Dim ofInputTypes(-1) As enuParamType
        Dim afFixedInputs(-1) As Single
        Dim afMin(-1) As Single, afMax(-1) As Single, afIncrement(-1) As Single
        Dim abOptimize(-1) As Boolean
        Dim afParamDisplayMin(-1) As Single, afParamDisplayMax(-1) As Single
        Dim abParamDisplay(-1) As Boolean
        Dim alParamSubGroupID(-1) As Integer

        Dim asLineNames() As String = {"Measurement"}
        Dim aclrLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue}

        ' Runs first so BARS_BACK is final before the object can be compiled or used.
        Set_BARSBACK()

        ' The counter is shared across the class and only ever grows, so each instance gets its
        ' own key, such as "CVBAMeasurement_3" for the third object created.
        mnNumObjects += 1
        msCompileKey = "CVBAMeasurement_" & mnNumObjects.ToString

        msPath = sPath
        Dim sName, sShortName, sDescription As String

        sName = IO.Path.GetFileNameWithoutExtension(sPath)
        sShortName = sName
        sDescription = "OM"

        'Initalize the instance with the key parameter values
        InitializeDescription("VBAMeasurement." & sName, sName, sShortName, sDescription)
        InitializeDisplaySettings(1, asLineNames, aclrLineColor)
        ' The measurement takes no parameters, so every parameter array is empty.
        InitializeParameters(0, asInputs, ofInputTypes, afFixedInputs)
        InitializeParameterDisplaySettings(afParamDisplayMin, afParamDisplayMax, abParamDisplay)
        InitializeOptimization(afMin, afMax, afIncrement, abOptimize)

        ' Registration comes before the first lookup; if the script is not compiled yet, the
        ' delegate stays Nothing and Compiled reports False until a later UpdateDelegate fills it.
        goIDE.AddCompileNotification(Me)
        GetDelegate()
    End Sub

    Private Sub Set_BARSBACK()
        Dim BarsBack = New PelviLix.CCommandLineArguments
        Dim Matched As String = ""
        Dim Errors As String

        BarsBack.AddArgument("ghost", True)

        ' BARS_BACK changes only when parsing succeeds and the match is non-blank and numeric;
        ' "abc" or "" keeps 2, and "2.5" passes IsNumeric and CInt rounds it to 2.
        If BarsBack.Parse(False, Errors) Then
            If BarsBack.Match("ghost", Matched) Then
                If (Matched.Trim.Length > 0) Then
                    If IsNumeric(Matched) Then
                        BARS_BACK = CInt(Matched)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        ' Global compiles and the three "all" project compiles leave the current delegate alone;
        ' any other compile type looks it up again.
        Select Case nCompileType
            Case enuVBACompileProject.eVBApcGlobal, enuVBACompileProject.eVBApcAllIndicators, enuVBACompileProject.eVBApcAllStops, enuVBACompileProject.eVBApcAllMeasurements
                Exit Sub
        End Select

        GetDelegate()
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If moStackTrace IsNot Nothing Then
            Return moStackTrace.ToString
        End If

        ' Placeholder text returned when no stack trace was captured.
        Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End Function

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, _
            ByRef sParamID As String, ByRef oReturnType As Type)

        sDelegateDeclaration = msPROCMEASUREMENT.Replace("_Measurement", sFileName)
        sParamID = msPARAMID
        oReturnType = moReturnType
    End Sub

    ''' <summary>
    ''' For the path "RSI2.vb" this looks up procedure "RSI2" in module "_modRSI2", using the
    ''' parameter and return types above.
    ''' </summary>
    Private Sub GetDelegate()
        Dim sFilename As String = IO.Path.GetFileNameWithoutExtension(msPath)
        mdelMeasurement = goIDE.GetDelegate("_mod" & sFilename, sFilename, GetType(DelegateMeasurement), _
            matParamType, moReturnType)
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return (mdelMeasurement IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return msPath
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return msShortName
        End Get
    End Property

    'fake out properties needed by the editor dialog
    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Return 0 'dummy out the default so no level boxes display
        End Get
    End Property

    Public Overrides ReadOnly Property NegativeThreshold() As Single
        Get
            Return 0 'dummy out the default so no level boxes display
        End Get
    End Property

    ''' <summary>
    ''' Reads return Nothing, which is 0 for Single, and writes are ignored, because the measurement
    ''' has no parameters.
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Return Nothing
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property

    Public Overrides Sub Dispose()
        ' Unregisters before the fields are cleared, so no compile notification reaches a
        ' half-disposed object.
        goIDE.RemoveCompileNotification(Me)

        msCompileKey = ""
        msPath = ""
        mdelMeasurement = Nothing

        MyBase.Dispose()
    End Sub

    Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean

        fValue = 0
        fGhostValue = 0

        If mdelMeasurement Is Nothing Then Return False
        ' At least three records are required, and lRec must be 2 or more.
        If oDP Is Nothing OrElse oDP.NumRec <= 2 OrElse (lRec < 2) Then Return False

        Dim oCopyDP As COTDPBase = oDP

        ' When lRec is not the last record, the data is cut to lRec + 1 records so the script
        ' cannot see later bars.
        If lRec < oCopyDP.NumRec - 1 Then
            oCopyDP = oCopyDP.Copy(lRec + 1)
        End If

        _PushObjects(enumVBAScriptType.VBAMeasurement, oCopyDP)
        Try
            ' The script returns a whole series, and only the element at lRec is kept.
            fValue = mdelMeasurement(lRec)(lRec)
            Transform = Not _GetVBAFailure()
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
            ' A Return inside Try still runs the Finally block, so _PopObjects always matches the
            ' push.
            Return False
        Finally
            _PopObjects()
        End Try

        'delegate was executed twice to calculate ghosts
        If bCalculateMaxValue Then
            ' Example: with lRec = 100 the shortened data has 101 records; with BARS_BACK = 2 the
            ' ghost copy has 99 records and is evaluated at index 98.
            Dim oCopy As COTDPBase = oCopyDP.Copy(oCopyDP.NumRec - BARS_BACK)

            _PushObjects(enumVBAScriptType.VBAMeasurement, oCopy)
            Try
                fGhostValue = mdelMeasurement(oCopy.NumRec - 1)(oCopy.NumRec - 1)
                ' The overall result is False if either script run reports a failure.
                Transform = Transform AndAlso Not _GetVBAFailure()
            Catch ex As Exception
                goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
                Return False
            Finally
                _PopObjects()
            End Try
        End If
    End Function

    Public Overrides Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        If mdelMeasurement Is Nothing Then Return False
        If oDP Is Nothing OrElse oDP.NumRec <= 2 Then Return False

        Dim oCopyDP As COTDPBase = oDP

        _PushObjects(enumVBAScriptType.VBAMeasurement, oCopyDP)
        Try
            ' Start record 0 asks for the full series, and the returned array becomes the output.
            afValues = mdelMeasurement(0)
            TransformAll = Not _GetVBAFailure()
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
            Return False
        Finally
            _PopObjects()
        End Try
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim afValues() As Single

        If TransformAll(oDP, oIndicators, afValues) Then
            ' The series is drawn from record 0 to the last record using the first line's colour,
            ' style and width.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afValues, afValues)
            oPlot.PlotFullScaleAuto(afValues, afValues)
        End If
    End Sub

    Public Overrides ReadOnly Property ProgID() As String
        Get
            Return "VBAMeasurement." & IO.Path.GetFileNameWithoutExtension(msPath)
        End Get
    End Property

    ''' <summary>
    ''' Signature that the script procedure must have; it must stay in step with matParamType and
    ''' moReturnType.
    ''' </summary>
    Private Delegate Function DelegateMeasurement(ByVal nStartRec As Integer) As Single()

End Class
