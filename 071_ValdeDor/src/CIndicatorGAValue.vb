Imports CallaRo
Imports PelviLix

''' <summary>
''' Plots scaled long and short values from a GA Signals block. GetEntryFilterData reads parameter 0
''' as the statistic and 1 as the calculation, InitGABlock 2 as the ID and 3 as the strategy name.
''' </summary>
Public Class CIndicatorGAValue
    Inherits CIndicatorBase

    Private moGABlock As NSVotingEngine.CBlockGASignals

#Region " Indicator Initialization "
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
        ' ID 0 selects "GA Signals", and a positive ID is appended, so 2 gives "GA Signals2".
        ' Negative IDs are rejected here.
        If mafParamValue(2) < 0 Then
            sErrorDescription = "Invalid GA Signals ID value."
            Return False
        End If
        Dim oGA As New NSVotingEngine.CBlockGASignals
        oGA.UniqueID = "GA Signals"
        If Me.ParameterValue(2) > 0 Then
            oGA.UniqueID &= CInt(Me.ParameterValue(2))
        End If
        Dim oSettings As New PelviLix.CIni(sFile, oGA.UniqueID)
        ' The 1970 default comes back when the block's section is absent from the strategy.
        Dim dtSettings As Date = oSettings.LoadData("General", "SettingsDate", #1/1/1970#)
        oSettings.Dispose()
        If dtSettings = #1/1/1970# Then
            sErrorDescription = "GA Signals ID not found in strategy."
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
        Dim bFound As Boolean
        Try
            oCon.Open()
            ' Either the long or the short rules table shows that the block was trained.
            bFound = oCon.TableExists(oGA.UniqueID & "_Rules-L") OrElse _
                oCon.TableExists(oGA.UniqueID & "_Rules-S")
            oCon.Close()
        Finally
            oCon.Dispose()
        End Try

        If Not bFound Then
            sErrorDescription = "GA Signals block not trained."
            Return False
        End If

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

        For i As Integer = 0 To oDP.NumRec - 1
            ' The band spans the two values per bar. For example, long 1.25 and short -0.40 give a
            ' high of -0.40 and a low of 1.25.
            afBarHigh(i) = Math.Min(afLongIndicator(i), afShortIndicator(i))
            afBarLow(i) = Math.Max(afLongIndicator(i), afShortIndicator(i))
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
        ReDim afShortIndicator(oDP.NumRec - 1)

        Dim aiLongSignals() As Short
        Dim aiShortSignals() As Short
        Dim iDivisor As Integer

        ' If InitGABlock fails, Analyze is skipped, both signal arrays stay Nothing, and the
        ' function returns False. The block may be shared through the cache with indicators of
        ' other settings, so this indicator's statistic and calculation are applied and the block
        ' analyzed under the block's lock. CInt rounds to the nearest whole number, with halves
        ' going to even.
        If InitGABlock() Then
            SyncLock moGABlock
                moGABlock.Statistic = CInt(Me.ParameterValue(0))
                moGABlock.Calculation = CInt(Me.ParameterValue(1))
                moGABlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, _
                    0, oDP.NumRec, False, Nothing, Nothing, Nothing, Nothing, _
                    aiLongSignals, aiShortSignals)
            End SyncLock
        End If

        If aiLongSignals Is Nothing OrElse aiShortSignals Is Nothing Then
            Return False
        Else
            ' Reaching this point means InitGABlock succeeded and the block was analyzed with
            ' parameter 0 as its statistic.
            Select Case CInt(Me.ParameterValue(0))
                Case enuGAStatisticType.RuleAccuracy, enuGAStatisticType.ProfitPerRule, enuGAStatisticType.APR, enuGAStatisticType.HitRate, enuGAStatisticType.Excursion, enuGAStatisticType.DaysPerTrade
                    ' Signals arrive as Shorts scaled by 10^iDivisor. With a divisor of 2, 12345
                    ' plots as 123.45, and with 5 it plots as 0.12345. Statistics not listed use
                    ' 10^0 = 1 and plot unscaled.
                    iDivisor = 2
                Case enuGAStatisticType.StandardDeviation
                    iDivisor = 3
                Case enuGAStatisticType.SignalToNoise, enuGAStatisticType.WildersRisk
                    iDivisor = 5
                Case Else
                    iDivisor = 0
            End Select
            For i As Integer = 0 To oDP.NumRec - 1
                afLongIndicator(i) = aiLongSignals(i) / (10 ^ iDivisor)
                afShortIndicator(i) = aiShortSignals(i) / (10 ^ iDivisor)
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

    Private Function InitGABlock() As Boolean
        Dim dtLastLoaded As Date = Date.MinValue
        Dim sStrategy As String = Me.ParameterValueString(3)
        Dim sFile As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"

        Dim dtLastWritten As Date
        Dim oTmp As CStrategyBlockBase
        Dim bLoadBlock As Boolean = System.IO.File.Exists(sFile)
        If Not bLoadBlock Then
            Return False
        End If
        Dim sGAName As String

        sGAName = "GA Signals"
        If Me.ParameterValue(2) > 0 Then
            sGAName &= CInt(ParameterValue(2))
        End If
        Dim rwls As Threading.ReaderWriterLockSlim

        ' This is the same per-file lock the other indicators use. It is exclusive so the block
        ' and cache entry can be replaced, and it waits 60 seconds before throwing.
        rwls = gcolLocks.GetOrAdd(sFile, New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion))
        If Not rwls.TryEnterWriteLock(60000) Then
            Throw New Exception("GAValue indicator - GA initialize lock timeout.")
        End If
        Try
            If bLoadBlock Then
                dtLastLoaded = System.IO.File.GetLastWriteTime(sFile)
            End If

            oTmp = goGlobals.Utility.GASignals(sGAName, sStrategy, dtLastWritten)
            ' The block is reloaded when the cache has nothing under this name and strategy, or
            ' when its recorded write time differs from the file's.
            If oTmp Is Nothing OrElse dtLastLoaded <> dtLastWritten Then
                ' The previous block may still be shared through the cache, so it is not disposed here.
                moGABlock = New NSVotingEngine.CBlockGASignals
                moGABlock.UniqueID = sGAName
                moGABlock.LoadSettings(sFile, "", "", "")
                dtLastLoaded = System.IO.File.GetLastWriteTime(sFile)
                goGlobals.Utility.AddGASignalsToCache(sGAName, sStrategy, dtLastLoaded, moGABlock)
            Else
                moGABlock = CType(oTmp, NSVotingEngine.CBlockGASignals)
            End If

        Finally
            ' The lock is released in Finally, even if loading throws.
            rwls.ExitWriteLock()
        End Try
        Return True

    End Function
End Class
