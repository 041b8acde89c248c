' Collects compile-time constants for the product's identity, its version strings, its file names
' and extensions, and the names of trading systems with their namespaces. Several constants are
' built from others by concatenation, so changing a base value such as the build number or the
' executable name changes every string derived from it. Being Const, each value is fixed when
' compiled and substituted wherever it is used.
Option Explicit On
Option Strict On
Public Module modGlobalConstants

    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.OFFICIALRELEASE
    Public Const PRODUCT_MAJOR As String = "1"
    Public Const PRODUCT_VERSION_RELEASE As String = "1"
    Public Const PRODUCT_VERSION_BUILD As String = "33"
    Public Const REVISION_LETTER As String = ""
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 1
    Public Const PRODUCT_NAME As String = "BrivaNo"
    Public Const PRODUCT_NAME_SHORT As String = "NS"
    Public Const PRODUCT_XPRESS_NAME As String = "BrivaNo Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = "NSX"
    Public Const DISPLAY_VER As String = ""
    Public Const PRODUCT_DISPLAY_VERSION As String = DISPLAY_VER
    ''' <summary>
    ''' Takes only the release component, not the major number, so it evaluates to "1" here.
    ''' </summary>
    Public Const PRODUCT_VERSION_MAIN As String = PRODUCT_VERSION_RELEASE
    Public Const PRODUCT_VERSION_FULL As String = PRODUCT_MAJOR & "." & PRODUCT_VERSION_RELEASE & "." &
                                                PRODUCT_VERSION_BUILD & "." & "0"
    ''' <summary>
    ''' Adds a trailing space after the name, as the Xpress full name also does, while the short
    ''' full name adds none.
    ''' </summary>
    Public Const PRODUCT_NAME_FULL As String = PRODUCT_NAME & " "
    Public Const PRODUCT_NAME_FULL_SHORT As String = PRODUCT_NAME_SHORT
    Public Const PRODUCT_XPRESS_NAME_FULL As String = PRODUCT_XPRESS_NAME & " "
    Public Const COMPANY_NAME As String = "Norverix, LLC"
    Public Const COMPANY_NAME_SHORT As String = "Norverix"
    Public Const COPYWRITE_DATE As String = "2019"
    Public Const COPYWRITE As String = "Copyright(c) 2019 " & COMPANY_NAME
    Public Const PRODUCTEXENAME As String = "NS"
    ''' <summary>
    ''' Built from the executable name, so it evaluates to "NS.lfi".
    ''' </summary>
    Public Const LICENSE_FILE As String = PRODUCTEXENAME & ".lfi"
    Public Const PRODUCT_DRIVE As String = "C:\Dev\NSSignalsEngine"
    Public Const WEBINI_FILE As String = "OTWeb.INI"
    Public Const INDI_NAMESPACE As String = "NSIndi"
    Public Const SYSTEM_NAMESPACE As String = "BraveLor"
    Public Const LIBRARY_EXT As String = ".nsl"
    ''' <summary>
    ''' Directory constants begin with a backslash so they can be appended directly to a base path,
    ''' and extension constants carry their leading dot.
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".otp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"

    ''' <summary>
    ''' Short names of the trading systems; the block below declares a namespace constant for each
    ''' of these twenty names.
    ''' </summary>
    Public Const GMMA As String = "GMMA"
    Public Const WELVOVEX As String = "Welvovex"
    Public Const FVE As String = "FVE"
    Public Const DBOX As String = "DBox"
    Public Const VOLUMESYSTEM As String = "VolumeSystems"
    Public Const ARMSUPPORT As String = "ARMSupport"
    Public Const CAM As String = "CamPivot"
    Public Const RISINGSTOP As String = "RisingStop"
    Public Const RSITLB As String = "RSITLB"
    Public Const NSP31 As String = "NSP31"
    Public Const TB = "TrendBreak"
    Public Const TLB As String = "TLBSystems"
    Public Const TLB2 As String = "TLBSystemsTwo"
    Public Const CANDLEPS As String = "CandlePatternSystems"
    Public Const CPS As String = "PatternSystems"
    Public Const CPS2 As String = "PatternSystemsTwo"
    Public Const VALIDTL As String = "ValidTrendLine"
    Public Const RMSTOP As String = "RMStop"
    Public Const TRADABILITY As String = "TradabilityIndex"
    Public Const WOODIES As String = "WoodiesCCI"

    ''' <summary>
    ''' Only some namespaces are "NS" plus the system name; others are unrelated words and the last
    ''' three equal their system names, so no namespace can be derived from its name by rule.
    ''' </summary>
    Public Const GMMA_NAMESPACE As String = "NSGMMA"
    Public Const WELVOVEX_NAMESPACE As String = "NSWelvovex"
    Public Const FVE_NAMESPACE As String = "NSFVE"
    Public Const DBOX_NAMESPACE As String = "TelbeTor"
    Public Const VOLUMESYSTEM_NAMESPACE As String = "NSVolumeSystems"
    Public Const ARMSUPPORT_NAMESPACE As String = "ValdeDor"
    Public Const CAMPIVOT_NAMESPACE As String = "NSCamPivot"
    Public Const RISINGSTOP_NAMESPACE As String = "NSRisingStop"
    Public Const RSITLB_NAMESPACE As String = "NSRSITLB"
    Public Const NSP31_NAMESPACE As String = "ZALTEVEX"
    Public Const TRENDBREAK_NAMESPACE As String = "NSTrendBreak"
    Public Const WOODIESCCI_NAMESPACE As String = "NSWoodiesCCI"
    Public Const TLB_NAMESPACE As String = "ElbeLor"
    Public Const TLB2_NAMESPACE As String = "ElbeLorTwo"
    Public Const CANDLEPS_NAMESPACE As String = "NSCandlePatternSystems"
    Public Const CPS_NAMESPACE As String = "SeldaTiaystems"
    Public Const CPS2_NAMESPACE As String = "SeldaTiaystemsTwo"
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine"
    Public Const RMSTOP_NAMESPACE As String = "RMStop"
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex"
End Module
