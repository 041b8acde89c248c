Imports CallaRo
Imports PelviLix

''' <summary>
''' Plots long and short scores from a trained NN Score block on a fixed 0 to 100 scale.
''' </summary>
Public Class CIndicatorNNScore
    Inherits CIndicatorBase

    ''' <summary>
    ''' Holds the scoring block that InitNNBlock loads from the strategy or takes from the shared
    ''' cache.
    ''' </summary>
    Private moNNBlock As NSVotingEngine.CBlockScoring

#Region " Indicator Initialization "
    ''' <summary>
    ''' There are two display lines and two parameters. Parameter 0 is the integer NN Score ID and
    ''' parameter 1 is the strategy name.
    ''' </summary>
    Sub New()
        MyBase.New()

        Const sName As String = "NN Score Indicator"
        Dim asDisplayNames(1) As String
        Dim alDisplayColors(1) As System.Drawing.Color
        Dim aeDisplayTypes(1) As CallaRo.enuLineStyle
        Dim alLineWidth(1) As Int16
        Dim asParamNames(1) As String
        Dim aeParamTypes(1) As CallaRo.enuParamType
        Dim afParamValue(0) As Single
        Dim afParamPriorDayValue(0) As Single
        Dim afParamIncrement(0) As Single
        Dim afParamMin(0) As Single
        Dim afParamMax(0) As Single
        Dim afParamStep(0) As Single
        Dim abUseParam(0) As Boolean
        Dim abDisplayParam(0) As Boolean
        Dim alParamDigits(0) As Integer
        Dim asParamValue(0) As String

        'sets the total number of indicators that are returned
        ' if this function returns more than a single indicator then modIndicatorStudy.debug(), 
        ' and optimization will need modified.
        SeparateArrays = True

        'Call the base class routine for initialization
        ' Required to set the optimization values properly
        MyBase.InitializeIndicator(enuIndicatorType.ChartIndicator)

        'Set all of the properties that identify this indicator
        MyBase.InitializeDescription("NN Score", "NNS", sName)

        'specify the number of displayed values and their titles
        ' These will appear on the indicator settings tab and
        ' in the data window.
        ' All plotting is done by the plot subroutine, it is not automated
        asDisplayNames(0) = "Long Score"
        asDisplayNames(1) = "Short Score"
        alDisplayColors(0) = System.Drawing.Color.Green
        alDisplayColors(1) = System.Drawing.Color.Red

        alLineWidth(0) = 1
        alLineWidth(1) = 1

        MyBase.InitializeDisplaySettings(2, asDisplayNames, _
                                         alDisplayColors, aeDisplayTypes, _
                                         alLineWidth)

        'Change these two lines to define your parameters
        asParamNames(0) = "NN Score ID"
        asParamNames(1) = "Strategy"
        aeParamTypes(0) = enuParamType.ptInteger
        aeParamTypes(1) = enuParamType.ptString

        ' The ID ranges from 0 to 5. ID 0 selects "NN Score", and a positive ID is appended, so 4
        ' gives "NN Score4".
        afParamMax(0) = 5
        afParamStep(0) = 5
        afParamPriorDayValue(0) = 1
        alParamDigits(0) = 1
        asParamValue(0) = ""

        'Call the base routine to generate the appropriate arrays
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamValue)

        'Call the base routine to generate the appropriate arrays
        ' For string parameters.  Note that the alParamDigits.Length is 1, not 0
        '   according to MSDN
        MyBase.InitializeParametersString(alParamDigits.Length, alParamDigits, asParamValue)

        'Set the display properities and ranges for your parameters.
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abDisplayParam)

        'Set the optimization settings for your parameters.
        MyBase.InitializeOptimization(afParamIncrement, afParamStep, _
                                    afParamPriorDayValue, abUseParam)
    End Sub

    'This function validates the parameters prior to performing
    ' any significant calculations.  This helps in avoiding problems
    ' in the optimization proces, if executed.
    ' If ValidParameters returns False, then Analyze should not be called
    '   and the optimizer will avoid calling analyze
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sFile As String = UserAppPath & "\Strategies\" & Me.masParamValueString(0) & ".ots"
        If Not FileIO.FileSystem.FileExists(sFile) Then
            sErrorDescription = "Invalid Strategy name."
            Return False
        End If
        If mafParamValue(0) < 0 Then
            sErrorDescription = "Invalid NN Score ID value."
            Return False
        End If
        Dim oNN As New NSVotingEngine.CBlockScoring
        oNN.UniqueID = "NN Score"
        If Me.ParameterValue(0) > 0 Then
            oNN.UniqueID &= CInt(Me.ParameterValue(0))
        End If
        Dim rwls As Threading.ReaderWriterLockSlim
        ' This check holds the file's write lock while reading both the settings and the tables.
        ' Every Return inside the Try still passes through Finally, so the lock is always
        ' released.
        rwls = gcolLocks.GetOrAdd(sFile, New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion))
        If Not rwls.TryEnterWriteLock(60000) Then
            Throw New Exception("CBScore indicator - CB initialize lock timeout.")
        End If
        Try

            Dim oSettings As New PelviLix.CIni(sFile, oNN.UniqueID)
            ' The 1970 default means this block ID has no section in the strategy.
            Dim dtSettings As Date = oSettings.LoadData("General", "SettingsDate", #1/1/1970#)
            oSettings.Dispose()
            If dtSettings = #1/1/1970# Then
                sErrorDescription = "NN Score ID not found in strategy."
                Return False
            End If
            Dim oCon As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                "Jet OLEDB:Engine Type=5;" & _
                "Jet OLEDB:Compact Without Replica Repair=False;" & _
                "Jet OLEDB:Create System Database=False;" & _
                "Jet OLEDB:Database Locking Mode=1;" & _
                "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                "Jet OLEDB:Encrypt Database=False;" & _
                "Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                "Jet OLEDB:Registry Path=;" & _
                "Jet OLEDB:SFP=False;" & _
                "Jet OLEDB:System database=;" & _
                "Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" & _
                "Data Source=" & sFile)
            oCon.Open()
            ' Either the -L or the -S Whiddenoutput table for this ID counts as trained.
            Dim bFound As Boolean = oCon.TableExists(oNN.UniqueID & "_Whiddenoutput-L") OrElse _
                oCon.TableExists(oNN.UniqueID & "_Whiddenoutput-S")
            oCon.Close()
            oCon.Dispose()

            If Not bFound Then
                sErrorDescription = "NN Score block not trained."
                Return False
            End If
        Finally
            ' The lock is released on the False returns and on exceptions such as a failed Open.
            rwls.ExitWriteLock()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the data required for Indicator Display
    ''' </summary>
    ''' <param name="oDP">Data object that contains the security price data.</param>
    ''' <param name="oIndicators">All indicators in the system collection</param>
    ''' <param name="oPlot">An object used to plot</param>
    ''' <param name="oSignals">Signal object used to identify the trades</param>
    ''' <remarks>Uses the GetEntryFilterData routine to obtain the base price data and rules clipping line information, then plots them.</remarks>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afLongIndicator(oDP.NumRec - 1) As Single 'Data used to clip the price data
        Dim afShortIndicator(oDP.NumRec - 1) As Single 'Data used to clip the price data
        Dim afBarHigh(oDP.NumRec - 1) As Single 'Used to plot the limit line below the price data
        Dim afBarLow(oDP.NumRec - 1) As Single  'Used to plot the limit line above the price data
        Dim bSeperateArrays As Boolean

        If Not GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Exit Sub

        ' The band is fixed at 0 to 100 on every bar, so the scale does not follow the scores.
        For i As Integer = 0 To oDP.NumRec - 1
            afBarHigh(i) = 0
            afBarLow(i) = 100
        Next i

        'Plot the 'Long' values
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, _
            Me.ArrLineColor(0), Me.ArrLineColor(0), Me.ArrLineWidth(0), _
            afBarHigh, afBarLow)

        'Plot the 'Short' values
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, _
            Me.ArrLineColor(1), Me.ArrLineColor(1), Me.ArrLineWidth(1), _
            afBarHigh, afBarLow)
        'This sets the scale to fit the upper and lower lines and maximizes screen space.
        oPlot.PlotFullScaleAuto(afBarHigh, afBarLow)
    End Sub

    ''' <summary>
    ''' Returns a short and long indicator used to validate entry into the 
    ''' market by the voting blocks.
    ''' </summary>
    ''' <param name="oDP">Security price data object</param>
    ''' <param name="oIndicators">Indicator collection</param>
    ''' <param name="afLongIndicator">Indicator used to exclude longs</param>
    ''' <param name="afShortIndicator">Indicator used to exclude shorts</param>
    ''' <param name="bSeperateArrays">If True the Short and long entries are on different sides of a clip line.</param>
    ''' <returns>True if completes without error.  False otherwise.</returns>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = True  'Defines whether long and short data are drawn on the same 
        'side of the clip line or different sides.
        ReDim afLongIndicator(oDP.NumRec - 1)
        ' ReDim without Preserve returns fresh zero-filled arrays of NumRec entries, whatever the
        ' caller passed in.
        ReDim afShortIndicator(oDP.NumRec - 1)

        Dim aiLongSignals() As Short
        Dim aiShortSignals() As Short

        ' If InitNNBlock fails, Analyze is skipped, the arrays stay Nothing, and False is
        ' returned.
        If InitNNBlock() Then
            moNNBlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, _
                0, oDP.NumRec, False, Nothing, Nothing, Nothing, Nothing, _
                aiLongSignals, aiShortSignals)
        End If

        If aiLongSignals Is Nothing OrElse aiShortSignals Is Nothing Then
            Return False
        Else
            ' Scores are copied unscaled. This assumes Analyze returned at least NumRec values per
            ' side.
            For i As Integer = 0 To oDP.NumRec - 1
                afLongIndicator(i) = aiLongSignals(i)
                afShortIndicator(i) = aiShortSignals(i)
            Next i
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns False.  Entry Filters do not work on other timeframes.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Always returns False.</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns False only when the strategy file is missing, and a lock timeout throws instead.
    ''' </summary>
    Private Function InitNNBlock() As Boolean
        Dim dtLastLoaded As Date = Date.MinValue
        Dim sStrategy As String = Me.ParameterValueString(1)
        Dim sFile As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"

        Dim dtLastWritten As Date
        Dim oTmp As CStrategyBlockBase
        Dim bLoadBlock As Boolean = System.IO.File.Exists(sFile)
        If Not bLoadBlock Then
            Return False
        End If
        Dim sGAName As String

        sGAName = "NN Score"
        If Me.ParameterValue(0) > 0 Then
            sGAName &= CInt(ParameterValue(0))
        End If

        Dim rwls As Threading.ReaderWriterLockSlim

        ' This is the same per-file lock used by ValidParameters and the GA indicators.
        ' NoRecursion makes a nested entry from the same thread throw, and the wait is 60 seconds.
        rwls = gcolLocks.GetOrAdd(sFile, New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion))
        If Not rwls.TryEnterWriteLock(60000) Then
            Throw New Exception("GAValue indicator - GA initialize lock timeout.")
        End If
        Try

            If bLoadBlock Then
                dtLastLoaded = System.IO.File.GetLastWriteTime(sFile)
            End If

            ' NN blocks share the GA Signals cache, and the "NN Score" prefix keeps their keys
            ' apart from "GA Signals" entries. A cached block is reused only when dtLastWritten
            ' matches the file's current write time.
            oTmp = goGlobals.Utility.GASignals(sGAName, sStrategy, dtLastWritten)
            If oTmp Is Nothing OrElse dtLastLoaded <> dtLastWritten Then
                ' The previous block may still be shared through the cache, so it is not disposed here.
                moNNBlock = New NSVotingEngine.CBlockScoring
                moNNBlock.UniqueID = sGAName
                moNNBlock.LoadSettings(sFile, "", "", "")
                ' The write time is read again after loading. This is the time cached with the
                ' block and compared on the next call.
                dtLastLoaded = System.IO.File.GetLastWriteTime(sFile)
                goGlobals.Utility.AddGASignalsToCache(sGAName, sStrategy, dtLastLoaded, moNNBlock)
            Else
                ' CType throws InvalidCastException if the entry cached under this name is not a
                ' CBlockScoring.
                moNNBlock = CType(oTmp, NSVotingEngine.CBlockScoring)
            End If
        Finally
            rwls.ExitWriteLock()
        End Try
        Return True
    End Function
End Class
