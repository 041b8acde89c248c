' Chart zone numbers: -1 for none, -2 for the system plot above the chart, 1 to 5 for the price,
' volume and stops areas, 17 to 32 for sixteen indicator plots with their scales at 33 to 48, and
' 49 to 52 for the Fib and chevron areas. Every name after the chevron is an alias that resolves
' to one of -1, -2, 1, 3, 17 or 32, so many names share each of those values.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("8F488BE8-0F43-4A1F-B6E1-4EED281DAAF1")> _
Public Enum enuPCDChartZone
    ' Chart Zone enumerations 
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2 ' This is the System Plot on top of the chart (Symbol, OCHLVO… bar that the user can change color scheme, font outline etc) 
    ''' <summary>
    ''' Values 1 to 5 cover price plot, price scale, volume plot, volume scale and stops; 0 and 6 to
    ''' 15 name no zone, so 0, the default of the type, is not a valid zone.
    ''' </summary>
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5 ' Stops Number on the right of the chart 
    ''' <summary>
    ''' 16 is the count of indicator plots, not a zone itself, and sits just below the first plot at
    ''' 17.
    ''' </summary>
    enuNumPlotAreas = 16
    ''' <summary>
    ''' Plot n is 16 + n, from Plot1 at 17 up to Plot16 at 32.
    ''' </summary>
    enuChartZonePlot1 = 17
    enuChartZonePlot2 = 18
    enuChartZonePlot3 = 19
    enuChartZonePlot4 = 20
    enuChartZonePlot5 = 21
    enuChartZonePlot6 = 22
    enuChartZonePlot7 = 23
    enuChartZonePlot8 = 24
    enuChartZonePlot9 = 25
    enuChartZonePlot10 = 26
    enuChartZonePlot11 = 27
    enuChartZonePlot12 = 28
    enuChartZonePlot13 = 29
    enuChartZonePlot14 = 30
    enuChartZonePlot15 = 31
    enuChartZonePlot16 = 32
    ''' <summary>
    ''' Scale n is 32 + n, so a plot's scale is its plot value plus 16: Plot5 at 21 pairs with
    ''' PlotScale5 at 37.
    ''' </summary>
    enuChartZonePlotScale1 = 33
    enuChartZonePlotScale2 = 34
    enuChartZonePlotScale3 = 35
    enuChartZonePlotScale4 = 36
    enuChartZonePlotScale5 = 37
    enuChartZonePlotScale6 = 38
    enuChartZonePlotScale7 = 39
    enuChartZonePlotScale8 = 40
    enuChartZonePlotScale9 = 41
    enuChartZonePlotScale10 = 42
    enuChartZonePlotScale11 = 43
    enuChartZonePlotScale12 = 44
    enuChartZonePlotScale13 = 45
    enuChartZonePlotScale14 = 46
    enuChartZonePlotScale15 = 47
    enuChartZonePlotScale16 = 48
    enuChartZoneFibST = 49 ' FibST number on top of the chart
    enuChartZoneFibMT = 50 ' FibMT number on top of the chart
    enuChartZoneFibLT = 51 ' FibLT number on top of the chart
    ''' <summary>
    ''' Chevron at 52 is the highest zone value.
    ''' </summary>
    enuChartZoneChevron = 52
    ''' <summary>
    ''' From here every member is an alias of an earlier zone, so turning a stored value back into a
    ''' name can return any of several names for the same number.
    ''' </summary>
    am_PriceZone = enuChartZonePricePlot
    ''' <summary>
    ''' AUTO, FULL_SCALE, NotSpecified and the Indicator names all equal -2, the system plot, not an
    ''' indicator plot at 17 or above.
    ''' </summary>
    AUTO = enuChartZoneSystemPlot
    Automatic = enuChartZonePricePlot
    BELOW_CHART = enuChartZoneSystemPlot
    CenterZone = enuChartZonePricePlot
    CHART = enuChartZonePricePlot
    ChartZone = enuChartZonePricePlot
    chrInPlot = enuChartZonePricePlot
    cPrice = enuChartZonePricePlot
    CURRENT_ZONE = enuChartZonePricePlot
    cZone3 = enuChartZoneVolumePlot
    czSystem = enuChartZoneSystemPlot
    eDefaultEndChartZone = enuChartZonePricePlot
    eLeft = enuChartZoneSystemPlot
    enmPriceChartZone = enuChartZonePricePlot
    enuChartZone1 = enuChartZonePricePlot
    enuChartZonePatterns = enuChartZonePricePlot
    enuPCDChartBottomPane = enuChartZoneVolumePlot
    ''' <summary>
    ''' Pane1 and Pane16, like zero-based enuPCDChartZone_0 and _15, equal the first and last
    ''' indicator plots, 17 and 32.
    ''' </summary>
    enuPCDChartIndicatorGroup1Pane1 = enuChartZonePlot1
    enuPCDChartIndicatorGroup1Pane16 = enuChartZonePlot16
    enuPCDChartNone = enuChartZoneNone
    enuPCDChartTopPane = enuChartZonePricePlot
    enuPCDChartZone_0 = enuChartZonePlot1
    enuPCDChartZone_15 = enuChartZonePlot16
    enuPCDChartZone_Main = enuChartZonePricePlot
    enuPCDChartZoneMiddle = enuChartZonePricePlot
    enuPCDCZ_PRICE = enuChartZonePricePlot
    enuPCDZ_DEFAULT = enuChartZonePricePlot
    ePriceChart = enuChartZonePricePlot
    ePrimaryChart = enuChartZonePricePlot
    eRSIZone = enuChartZoneSystemPlot
    FULL_SCALE = enuChartZoneSystemPlot
    ''' <summary>
    ''' Hidden and None equal -1, the no-zone value, which is distinct from the system plot at -2.
    ''' </summary>
    Hidden = enuChartZoneNone
    Indicator = enuChartZoneSystemPlot
    Indicator_1 = enuChartZoneSystemPlot
    IndicatorZone = enuChartZoneSystemPlot
    IndicatorZoneOne = enuChartZoneSystemPlot
    kDefault = enuChartZonePricePlot
    LastBarOfDay = enuChartZonePricePlot
    LowerIndicator0 = enuChartZoneSystemPlot
    MAIN_RANGE = enuChartZonePricePlot
    MainChart = enuChartZonePricePlot
    MainPrice = enuChartZonePricePlot
    nczINDICATOR = enuChartZoneSystemPlot
    None = enuChartZoneNone
    NotSpecified = enuChartZoneSystemPlot
    onLONGCurve = enuChartZoneSystemPlot
    OSCOverZone = enuChartZoneSystemPlot
    OT_ZONE_AUTO_CALCULATED = enuChartZoneSystemPlot
    PCD_PRIMARY_CHART_ZONE = enuChartZonePricePlot
    PCDCHART_ZONE_FULL = enuChartZoneSystemPlot
    PCDCHART_ZONE_PRICE = enuChartZonePricePlot
    PRI = enuChartZonePricePlot
    Price = enuChartZonePricePlot
    PriceChart = enuChartZonePricePlot
    PriceZone = enuChartZonePricePlot
    Primary = enuChartZonePricePlot
    tAboveMainZone = enuChartZoneSystemPlot
    TOP = enuChartZonePricePlot
    tUpper = enuChartZonePricePlot
    ''' <summary>
    ''' Volume aliases resolve to 3, the volume plot, not its scale at 4.
    ''' </summary>
    Volume = enuChartZoneVolumePlot
    VOLUME_COMPARISON = enuChartZoneVolumePlot
    XPRICE_ZONE = enuChartZonePricePlot
    ZoneMinus2 = enuChartZoneSystemPlot
    ZonePriceChart = enuChartZonePricePlot
    ZoneVolume = enuChartZoneVolumePlot
End Enum
