' Holds the plug-in library names as public string constants and does no work itself. Since it is
' a Module, the project can use its members without the module name in front. Since they are
' Const, each value is copied into calling code at compile time, so an assembly built against an
' old value keeps it until rebuilt.
Option Explicit On
Option Strict On

''' <summary>
''' Marks the module as not CLS-compliant, because its name begins with an underscore, which CLS
''' naming rules do not allow for a public identifier.
''' </summary>
<System.CLSCompliant(False)>
Public Module _modConstants

    ''' <summary>
    ''' These are the names of the plug-in libraries. Several identifiers do not match their
    ''' strings, for example gsVWAP, gsMarketProfile and gsFusedMomentum. The string value is what
    ''' any lookup uses, so go by the value, not the constant's name.
    ''' </summary>
    Public Const gsIndicatorLib As String = "NSIndi"
    Public Const gsGMMA As String = "NSGMMA"
    Public Const gsWELVOVEX As String = "NSWelvovex"
    Public Const gsTrendBreak As String = "NSTrendBreak"
    Public Const gsFVE As String = "NSFVE"
    ''' <summary>
    ''' Unlike most values, this one lacks the "NS" prefix, as do gsTradability, gsARMSupport,
    ''' gsGuppyTwo, gsVWAP, gsZenreFen and gsPatterbraveLorSeven.
    ''' </summary>
    Public Const gsDarvas As String = "TelbeTor"
    Public Const gsTradability As String = "TradabilityIndex"
    Public Const gsVolumeSys As String = "NSVolumeSystems"

    Public Const gsARMSupport As String = "ValdeDor"
    Public Const gsWoodiesCCI As String = "NSWoodiesCCI"
    Public Const gsCamPivot As String = "NSCamPivot"
    Public Const gsTURTLE As String = "NSTurtle"
    Public Const gsDalnoTia As String = "NSDalnoTia"
    Public Const gsSeasonalityModule As String = "NSSeasonalityModule"
    Public Const gsSeasonalityModuleTwo As String = "NSSeasonalityModuleTwo"
    Public Const gsHurstCycleTrader As String = "NSHurstCycleTrader"
    ''' <summary>
    ''' This constant and gsMoneyZoneTwo and gsMoneyZoneThree have different identifiers but share
    ''' the "NSMoneyZone" prefix in their values.
    ''' </summary>
    Public Const gsMarketProfile As String = "NSMoneyZone"
    Public Const gsMoneyZoneTwo As String = "NSMoneyZoneTwo"
    ''' <summary>
    ''' This is gsVolumeSys's value with "Two" appended. An exact-match lookup tells the two apart,
    ''' but a prefix match on "NSVolumeSystems" would hit both.
    ''' </summary>
    Public Const gsVolumeSystemsTwo As String = "NSVolumeSystemsTwo"
    Public Const gsGuppyTwo As String = "LanmeRio"
    Public Const gsPairTrader As String = "NSPairTrader"
    Public Const gsDynamicTarget As String = "NSDynamicTarget"
    Public Const gsVWAP As String = "ElmeMex"
    Public Const gsOptionModuleTwo As String = "NSOptionSupportTwo"
    Public Const gsAdvancedCycleTrader As String = "NSAdvancedCycleTrader"
    Public Const gsVelveZo As String = "NSVelveZo"
    Public Const gsOTUPatterns101 As String = "NSOTUPatterns101"
    Public Const gsGapTrader As String = "NSGapTrader"
    Public Const gsIntrinsicTrend As String = "NSIntrinsicTrend"
    Public Const gsIchiCloud As String = "NSIchiCloud"
    Public Const gsSnapAnalyzer As String = "NSSnapAnalyzer"
    ''' <summary>
    ''' Extends gsAdvancedCycleTrader's value with "Two". Every value in this module is distinct, so
    ''' no two constants name the same library.
    ''' </summary>
    Public Const gsAdvancedCycleTraderTwo As String = "NSAdvancedCycleTraderTwo"
    Public Const gsRS1 As String = "NSRS1"
    Public Const gsSecretSauce As String = "NSSecretSauce"
    Public Const gsZenreFen As String = "BraleTec"
    Public Const gsMoneyZoneThree As String = "NSMoneyZoneThree"
    Public Const gsTradeScope As String = "NSTradeScope"
    Public Const gsMVX15 As String = "NSMVX15"
    Public Const gsUltimateIndicatorSuite As String = "NSUltimateIndicatorSuite"
    Public Const gsFusedMomentum As String = "NSConnorsRSI"
    Public Const gsSqueezeTrader As String = "NSSqueezeTrader"
    Public Const gsiZones As String = "NSiZones"
    ''' <summary>
    ''' Same "Two" suffix pattern as the line above, paired with gsUltimateIndicatorSuite.
    ''' </summary>
    Public Const gsUltimateIndicatorSuiteTwo As String = "NSUltimateIndicatorSuiteTwo"
    Public Const gsVortex As String = "NSVortex"
    Public Const gs12Days As String = "NS12Days"
    Public Const gsVATS As String = "NSVATS"
    Public Const gsMarketPulse As String = "NSMarketPulse"
    Public Const gsPatterbraveLorSeven As String = "SeldaTiaystemsSeven"
    Public Const gsRhino As String = "NSRhinoSuite"

End Module
