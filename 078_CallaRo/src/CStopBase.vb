' Abstract base for stop rules: it holds the settings every stop shares, exposes them through
' INorriVo, and supplies overridable exit, parameter, threshold and plot hooks that do nothing
' until a concrete stop overrides them. Interface calls land on bridging members that cast the
' interface arguments to the project's base classes and dispatch to the overridable typed methods,
' so a subclass overrides only the typed versions. Each position-aware overload drops the
' positions array and forwards to its shorter sibling, so a stop that ignores positions needs to
' override just one of each pair. The constructor sets defaults that any InitializeStop overload
' then replaces.
Option Strict On
Option Explicit On


Public MustInherit Class CStopBase
  Inherits CPlottableBase
  Implements INorriVo

  Protected mnUnit As enuPriceUnit
  Protected mnEntryCalcOption As INorriVo.enuEntryCalcOptions
  Protected mbStopLossType As Boolean
  Protected mbPriceBased As Boolean
  Protected mbUseClosePrice As Boolean
  ''' <summary>
  ''' Reached only through the UseEntryPrice property; no constructor or InitializeStop overload
  ''' assigns it, so it starts False.
  ''' </summary>
  Protected mbUseEntryPrice As Boolean
  ''' <summary>
  ''' The term starts at medium, and mbTermUsed stays False unless the term-taking InitializeStop
  ''' overload runs, so TermUsed tells whether mnTerm was actually chosen by the caller.
  ''' </summary>
  Protected mnTerm As enuTerm = enuTerm.enuTermMedium
  Protected mbTermUsed As Boolean = False
  Protected mbUseCalcOption As Boolean
  Protected mbUseActiveOption As Boolean
  ''' <summary>
  ''' Set only through the Active property; neither the constructor nor any InitializeStop overload
  ''' touches it, so it starts False.
  ''' </summary>
  Protected mbActive As Boolean
  Protected mbHasThreshold As Boolean
  ''' <summary>
  ''' Both always-side flags are assigned only by the ten-argument InitializeStop; the other
  ''' overloads keep whatever value they already held, which is False from the constructor.
  ''' </summary>
  Protected mbAlwaysBelow As Boolean
  Protected mbAlwaysAbove As Boolean


  Public Sub New()
    mbStopLossType = True
    mbPriceBased = True
    mnUnit = enuPriceUnit.enuPriceUnitNone
    ' The constructor defaults to Entry, while the optional parameter of the second InitializeStop
    ' defaults to HighLow, so the effective default depends on which initializer ran.
    mnEntryCalcOption = INorriVo.enuEntryCalcOptions.enuEntry
    mbUseClosePrice = False
    ' mbSignalsBased is declared in the inherited class; every stop is marked signals-based here.
    mbSignalsBased = True
    mbUseCalcOption = False
    mbHasThreshold = False
    mbAlwaysBelow = False
    mbAlwaysAbove = False

  End Sub


  ''' <summary>
  ''' The only overload that records a caller-chosen term and sets mbTermUsed True; it leaves
  ''' AlwaysBelow and AlwaysAbove as they were.
  ''' </summary>
  Public Sub InitializeStop(ByVal bUseClosePrice As Boolean, ByVal bStopLossType As Boolean, _
    ByVal nUnit As enuPriceUnit, ByVal nTerm As enuTerm, ByVal bUseCalcOption As Boolean, _
    ByVal bPriceBased As Boolean, ByVal bUseActiveOption As Boolean, _
    ByVal nEntryCalcOption As INorriVo.enuEntryCalcOptions, ByVal bHasThreshold As Boolean)

    mbUseClosePrice = bUseClosePrice
    mbStopLossType = bStopLossType
    mbPriceBased = bPriceBased
    mnUnit = nUnit
    mbTermUsed = True
    mnTerm = nTerm
    mbUseCalcOption = bUseCalcOption
    mbUseActiveOption = bUseActiveOption
    mnEntryCalcOption = nEntryCalcOption
    mbHasThreshold = bHasThreshold

  End Sub

  ''' <summary>
  ''' Resets the term to medium and marks it unused, so calling this after the term overload
  ''' discards the earlier term; omitted trailing arguments give HighLow and no threshold.
  ''' </summary>
  Public Sub InitializeStop(ByVal bUseClosePrice As Boolean, ByVal bStopLossType As Boolean, ByVal nUnit As enuPriceUnit, _
    ByVal bUseCalcOption As Boolean, ByVal bPriceBased As Boolean, ByVal bUseActiveOption As Boolean, _
    Optional ByVal nEntryCalcOption As INorriVo.enuEntryCalcOptions = INorriVo.enuEntryCalcOptions.enuHighLow, Optional ByVal bHasThreshold As Boolean = False)

    mbUseClosePrice = bUseClosePrice
    mbStopLossType = bStopLossType
    mbPriceBased = bPriceBased
    mnUnit = nUnit
    mbTermUsed = False
    mnTerm = enuTerm.enuTermMedium
    mbUseCalcOption = bUseCalcOption
    mbUseActiveOption = bUseActiveOption
    mnEntryCalcOption = nEntryCalcOption
    mbHasThreshold = bHasThreshold

  End Sub

  ''' <summary>
  ''' Like the term-less overload but with every argument required, and the only path that can make
  ''' AlwaysBelow or AlwaysAbove True.
  ''' </summary>
  Public Sub InitializeStop(ByVal bUseClosePrice As Boolean, ByVal bStopLossType As Boolean, ByVal nUnit As enuPriceUnit, _
    ByVal bUseCalcOption As Boolean, ByVal bPriceBased As Boolean, ByVal bUseActiveOption As Boolean, _
    ByVal nEntryCalcOption As INorriVo.enuEntryCalcOptions, ByVal bHasThreshold As Boolean, ByVal bAlwaysBelow As Boolean, ByVal bAlwaysAbove As Boolean)

    mbUseClosePrice = bUseClosePrice
    mbStopLossType = bStopLossType
    mbPriceBased = bPriceBased
    mnUnit = nUnit
    mbTermUsed = False
    mnTerm = enuTerm.enuTermMedium
    mbUseCalcOption = bUseCalcOption
    mbUseActiveOption = bUseActiveOption
    mnEntryCalcOption = nEntryCalcOption
    mbHasThreshold = bHasThreshold
    mbAlwaysBelow = bAlwaysBelow
    mbAlwaysAbove = bAlwaysAbove

  End Sub


  ''' <summary>
  ''' The base version does nothing, so tExitInfo comes back exactly as the caller passed it.
  ''' </summary>
  Public Overridable Sub CalculateExit(ByVal bLong As Boolean, _
    ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As INorriVo.TypeExitInfo)
  End Sub

  Public Overridable Sub CalculateExit(ByVal bLong As Boolean, _
    ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByVal aoPositions() As CPositionInfo, _
        ByRef tExitInfo As INorriVo.TypeExitInfo)

    ' Positions are dropped here, so a stop that overrides only the shorter overload still answers
    ' calls that pass positions.
    CalculateExit(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
  End Sub

  Public Overridable Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)
  End Sub


  Public Overridable Function GetPlotInfo(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef afX()() As Single, _
        ByRef afY()() As Single, _
        ByRef anStyleIndex() As Short, _
        ByRef anNumPoints() As Integer) As Integer

    ' Nothing converts to 0 for an Integer return, and the ByRef arrays are left as passed.
    Return Nothing
  End Function


  ''' <summary>
  ''' No-op by default: fStopLevel keeps the value the caller passed in.
  ''' </summary>
  Public Overridable Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
    ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

  End Sub

  Public Overridable Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
    ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, _
    ByVal aoPositions() As CPositionInfo)

    CalculateParam(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
  End Sub

  ''' <summary>
  ''' This is not part of INorriVo, so it can only be reached through a CStopBase reference.
  ''' </summary>
  Public Overridable Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
    ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

  End Sub

  Public Overridable Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
    ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As CPositionInfo)

    ' As with CalculateParam, positions are discarded before dispatching to the seven-argument
    ' overload.
    CalculateThreshold(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)

  End Sub

  Public ReadOnly Property StopLossType() As Boolean Implements INorriVo.StopLossType
    Get
      Return mbStopLossType
    End Get
  End Property

  Public ReadOnly Property PriceBased() As Boolean Implements INorriVo.PriceBased
    Get
      Return mbPriceBased
    End Get
  End Property

  Public ReadOnly Property AlwaysBelow() As Boolean Implements INorriVo.AlwaysBelow
    Get
      Return mbAlwaysBelow
    End Get
  End Property

  Public ReadOnly Property AlwaysAbove() As Boolean Implements INorriVo.AlwaysAbove
    Get
      Return mbAlwaysAbove
    End Get
  End Property

  Public Property UseClosePrice() As Boolean Implements INorriVo.UseClosePrice
    Get
      Return mbUseClosePrice
    End Get
    Set(ByVal Value As Boolean)
      mbUseClosePrice = Value
    End Set
  End Property

  Public Property UseEntryPrice() As Boolean
    Get
      Return mbUseEntryPrice
    End Get
    Set(ByVal Value As Boolean)
      mbUseEntryPrice = Value
    End Set
  End Property

  ''' <summary>
  ''' Reports False unless overridden; the UseEntryPrice setter does not consult this, so the flag
  ''' can be stored either way.
  ''' </summary>
  Public Overridable ReadOnly Property UseEntryPriceEnabled() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property PositionBased() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Property Unit() As enuPriceUnit Implements INorriVo.Unit
    Get
      Return mnUnit
    End Get
    Set(ByVal Value As enuPriceUnit)
      mnUnit = Value
    End Set
  End Property

  Public Property EntryCalcOption() As INorriVo.enuEntryCalcOptions Implements INorriVo.EntryCalcOption
    Get
      Return mnEntryCalcOption
    End Get
    Set(ByVal Value As INorriVo.enuEntryCalcOptions)
      mnEntryCalcOption = Value
    End Set
  End Property

  Public Property Term() As enuTerm Implements INorriVo.Term
    Get
      Return mnTerm
    End Get
    Set(ByVal Value As enuTerm)
      mnTerm = Value
    End Set
  End Property

  Public ReadOnly Property TermUsed() As Boolean Implements INorriVo.TermUsed
    Get
      Return mbTermUsed
    End Get
  End Property

  Public ReadOnly Property CalcOptionUsed() As Boolean Implements INorriVo.CalcOptionUsed
    Get
      Return (mbUseCalcOption)
    End Get
  End Property

  Public ReadOnly Property ActiveOptionUsed() As Boolean Implements INorriVo.ActiveOptionUsed
    Get
      Return (mbUseActiveOption)
    End Get
  End Property

  Public Property Active() As Boolean Implements INorriVo.Active
    Get
      Return (mbActive)
    End Get
    Set(ByVal Value As Boolean)
      mbActive = Value
    End Set
  End Property

  Public Overridable ReadOnly Property HasThreshold() As Boolean
    Get
      Return (mbHasThreshold)
    End Get
  End Property

  ''' <summary>
  ''' Default indexed property, so stop(n) reads it; every index reports not adjustable unless a
  ''' subclass overrides.
  ''' </summary>
  Default Public Overridable ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
    Get
      Return False
    End Get
  End Property


  Private Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo) Implements INorriVo.CalculateExit
    ' DirectCast throws InvalidCastException unless the provider and library derive from CNSDPBase
    ' and CIndicatorLibBase; the advisor arrays go on to ByVal parameters, so an override that
    ' reassigns them is not seen by the interface caller.
    CalculateExit(bLong, DirectCast(oDP, CNSDPBase), DirectCast(oIndicators, CIndicatorLibBase), lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)

  End Sub

  Public Sub Plot1(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short) Implements INorriVo.Plot
    ' Same casting rule as the exit bridge; Plot dispatches virtually, so the subclass's override
    ' runs.
    Plot(DirectCast(oDP, CNSDPBase), DirectCast(oSignals, CSignalsBase), DirectCast(oIndicators, CIndicatorLibBase), DirectCast(oPlot, CSystemPlotBase), anLongAdvisor, anShortAdvisor)

  End Sub

  ''' <summary>
  ''' Only the seven-argument CalculateParam is reachable through INorriVo; the position-aware
  ''' overload is not.
  ''' </summary>
  Private Sub CalculateParam1(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean) Implements INorriVo.CalculateParam
    CalculateParam(fEntryValue, fStopLevel, DirectCast(oDP, CNSDPBase), DirectCast(oIndicators, CIndicatorLibBase), lEntryRec, lEndRec, bLong)
  End Sub


  '===History===
  'version 33 (11/30/01)
  'version 34 (12/18/01)
  '  rounding sometimes caused overflow

  Public Shared Function RoundLevel(ByVal fLevel As Single, ByVal dTickSize As Double) As Single
    ' A zero or negative tick size means there is no rounding grid, so the level comes back
    ' unchanged.
    If dTickSize <= 0 Then
      Return fLevel
    ElseIf (fLevel / dTickSize >= Integer.MaxValue) Or (fLevel / dTickSize <= Integer.MinValue) Then
      'leave alone, since we can't do the operation and since presumably all such values would be irrationally large (above, e.g., 2,147,483,648)
      Return fLevel
    Else
      ' CInt rounds to the nearest whole tick count, halves going to the even count: 101.37 with
      ' tick 0.25 is 405.48, rounded to 405, giving 101.25; 101.125 is 404.5, rounded to 404,
      ' giving 101.0.
      Return CSng(CInt(fLevel / dTickSize) * dTickSize)
    End If

  End Function

#Region " IOTSystem Returns Proper Type "

  Public NotOverridable Overrides ReadOnly Property PlotType() As CallaRo.enuPlotType
    Get
      ' NotOverridable, so every stop subclass reports the stops plot type.
      Return enuPlotType.enuPlotTypeStops
    End Get
  End Property


#End Region

End Class
