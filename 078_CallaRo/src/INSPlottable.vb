' Defines what a plottable item must offer: identity and flags, a set of parameters indexed by
' nIndex with ranges and display hints, heatmap, MarketVision and cloud settings, output lines
' with styles, and the symbol and timeframe it is bound to. Symbol and timeframe values are
' exposed read-only; SetSymbol and the three timeframe Set methods are this interface's only way
' to change them. Array and error outputs come back through ByRef parameters.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing

<GuidAttribute("ED5CA013-5D61-4278-9B22-62BAD36B0E48")>
Public Interface INSPlottable

    ReadOnly Property LibraryID() As Integer

    ReadOnly Property Proprietary() As Boolean

    ReadOnly Property Cloud() As Boolean

    ReadOnly Property Heatmap() As Boolean

    ReadOnly Property MarketVision() As Boolean

    Property Hidden() As Boolean

    Property Enabled() As Boolean

    ReadOnly Property Name() As String

    ReadOnly Property ShortName() As String

    ReadOnly Property Abbreviation() As String

    ReadOnly Property Description() As String

    ReadOnly Property Summary() As String

    ReadOnly Property SignalsBased() As Boolean

    'Parameters --------------------------------------------------------
    Property NumParameters() As Integer

    ''' <summary>
    ''' Every per-parameter member from here through ParameterDisplayMax takes the same nIndex, and
    ''' NumParameters is writable, so callers can change the count as well as read it.
    ''' </summary>
    ReadOnly Property ParameterName(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    Property ParameterValue(ByVal nIndex As Integer) As Single

    Property ParameterValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean

    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single

    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single

    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single

    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single

    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single

    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' Returns an Integer and fills anValues and asNames ByRef, so the implementation may allocate
    ''' both arrays for the caller.
    ''' </summary>
    Function ParameterDisplayEnum _
        (ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer

    'Heatmap --------------------------------------------------------
    Property HeatmapParameterIndex() As Integer

    Property HeatmapParameterMinimum() As Single

    Property HeatmapParameterMaximum() As Single

    Property HeatmapParameterIncrement() As Single

    Property HeatmapLowColor() As Color

    Property HeatmapMiddleColor() As Color

    Property HeatmapHighColor() As Color

    ''' <summary>
    ''' Takes no arguments; the Heatmap properties above are the interface's only means of
    ''' configuring it.
    ''' </summary>
    Sub MakeHeatmap()
    'MarketVision --------------------------------------------------------
    Sub MakeMarketVision()

    Property MTVBinMethod() As enuMTVisionBinMethod

    Property MTVBinMinimum() As Single

    Property MTVBinMaximum() As Single

    Property MTVBinNumbers() As Integer

    Property MTVBinCustom() As String

    'Cloud --------------------------------------------------------
    Sub MakeCloud()

    'Methods and properties --------------------------------------------------------
    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' afMaxParm is ByRef, so the implementation can replace the caller's array as well as
    ''' returning an Integer.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    ''' <summary>
    ''' The error text comes back through the ByRef string alongside the Boolean result.
    ''' </summary>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ReadOnly Property NumLines() As Integer

    ReadOnly Property LineName(ByVal nIndex As Integer) As String

    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle

    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short

    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle

    Property LineWidth(ByVal nIndex As Integer) As Short

    ReadOnly Property PlotType() As enuPlotType

    ReadOnly Property SupportsHeatmap() As Boolean

    ReadOnly Property SupportsMarketVision() As Boolean

    ReadOnly Property SupportsTimeframe() As Boolean

    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType have no setters, so this one call is the only way
    ''' the interface offers to set all four together.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ReadOnly Property Symbol() As String

    ReadOnly Property Country() As String

    ReadOnly Property Exchange() As String

    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property Timeframe() As Integer

    ReadOnly Property FixedTimeframe() As String

    ReadOnly Property TimeframeMethod() As enuHigherTimeframesMethod

    Sub SetTimeframe(ByVal nTimeframe As Integer)

    Sub SetFixedTimeframe(ByVal sTimeframe As String)

    Sub SetTimeframeMethod(ByVal nTimeframeMethod As enuHigherTimeframesMethod)

    ''' <summary>
    ''' CompareTo is a plain member here; the interface does not inherit IComparable.
    ''' </summary>
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer

    ReadOnly Property ShortNameParam() As String

    ''' <summary>
    ''' Parent is typed as CSystemPlotBase, so every implementation must reference that type.
    ''' </summary>
    Property Parent() As CSystemPlotBase

    Property CrosshairValue() As Single

    ''' <summary>
    ''' Dispose is declared directly rather than inherited from IDisposable, so a variable typed as
    ''' INSPlottable cannot be used in a Using block.
    ''' </summary>
    Sub Dispose()

End Interface
