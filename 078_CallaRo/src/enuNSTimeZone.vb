Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

' *****************************************************************
' This list must be kept in sync with the list in VB\WorldTime.bas,
' the terminal's time zone list in VB\WorldTime.bas, and the terminal's
' daylight savings rule list in VB\TimeZoneProps.rc
' *****************************************************************

''' <summary>
''' Each zone's number comes from its position in the list. Inserting, removing or reordering a
''' member renumbers every zone after it, which changes what existing indexes mean.
''' </summary>
<Guid("0C125500-6BFF-4D58-98AB-2EF41D1F3CE9")> _
Public Enum enuNSTimeZone
    ''' <summary>
    ''' Invalid is below First, so a check against First and Last rejects it.
    ''' </summary>
    enuTZInvalid = -1

    ' The support file format uses the index of the time zone in this list
    ' for the time zone string. It should be stable, but if it is not then
    ' everyone will have to convert their support files to not reference the
    ' time zone by index (although they should anyways).
    enuTZFirst = 0

    ''' <summary>
    ''' Because System is 0, an unset zone means the machine's own zone, not GMT.
    ''' </summary>
    enuTZSystem = enuTZFirst '# Local time zone according to Windows system   # 
    ''' <summary>
    ''' From here each zone is one more than the one before: Dateline 1, Samoa 2, Hawaiian 3, and so
    ''' on.
    ''' </summary>
    enuTZDateline '# dateline                                             # 
    enuTZSamoa '# samoa                                                  # 
    enuTZHawaiian '# hawaiian                                               # 
    enuTZAlaskan '# alaskan                                                # 
    enuTZPacific '# pacific                                                # 
    enuTZMountain '# mountain                                               # 
    ''' <summary>
    ''' Mountain (6) and USArizona (7) are separate entries, as are Eastern (12) and USIndiana (14).
    ''' They must stay distinct.
    ''' </summary>
    enuTZUSArizona '# US mountain                                           # 
    enuTZCanadaCentral '# canada central                                         # 
    enuTZCentral '# central                                                # 
    enuTZMexico '# mexico                                                 # 
    enuTZCentralAmerica '# central america                                       # 
    enuTZEastern '# eastern                                                # 
    enuTZSAPacific '# s.a. pacific                                           # 
    enuTZUSIndiana '# US eastern                                            # 
    enuTZAtlantic '# atlantic                                               # 
    enuTZSAWestern '# s.a. western                                           # 
    enuTZPacificSA '# pacific s.a.                                          # 
    enuTZNewfoundland '# newfoundland                                          # 
    enuTZESouthAmerica '# e. south america                                      # 
    enuTZSAEastern '# s.a. eastern                                           # 
    enuTZGreenland '# greenland                                              # 
    enuTZMidAtlantic '# mid-atlantic                                          # 
    enuTZAzores '# azores                                                 # 
    enuTZCapeVerde '# cape verde                                             # 
    ''' <summary>
    ''' GMT is 25 and Greenwich is 26. A comparison against one of them will not match the other.
    ''' </summary>
    enuTZGMT '# gmt                                                   # 
    enuTZGreenwich '# greenwich                                             # 
    ''' <summary>
    ''' CentralEurope (27) and CentralEuropean (29) are separate indexes. Merging them would shift
    ''' every later zone.
    ''' </summary>
    enuTZCentralEurope '# central europe                                         # 
    enuTZRomance '# romance                                                # 
    enuTZCentralEuropean '# central european                                       # 
    enuTZWEurope '# w. europe                                               # 
    enuTZWCentralAfrica '# w. central africa                                      # 
    enuTZSouthAfrica '# south africa                                           # 
    enuTZEEurope '# e. europe                                               # 
    enuTZGTB '# gtb                                                   # 
    enuTZIsrael '# israel                                                # 
    enuTZEgypt '# egypt                                                 # 
    enuTZFLE '# fle                                                   # 
    enuTZEAfrica '# e. africa                                               # 
    enuTZRussian '# russian                                                # 
    enuTZIran '# iran                                                  # 
    enuTZCaucasus '# caucasus                                               # 
    ''' <summary>
    ''' Arab (42), Arabian (43) and Arabic (44) are separate indexes despite their similar names.
    ''' </summary>
    enuTZArab '# arab                                                  # 
    enuTZArabian '# arabian                                                # 
    enuTZArabic '# arabic                                                 # 
    enuTZAfghanistan '# afghanistan                                            # 
    enuTZWestAsia '# west asia                                             # 
    enuTZEkaterinburg '# ekaterinburg                                           # 
    enuTZIndia '# india                                                 # 
    enuTZNepal '# nepal                                                 # 
    enuTZSriLanka '# sri lanka                                             # 
    enuTZCentralAsia '# central asia                                           # 
    enuTZNCentralAsia '# n. central asia                                        # 
    enuTZMyanmar '# myanmar                                               # 
    enuTZSEAsia '# se asia                                                # 
    enuTZNorthAsia '# north asia                                            # 
    enuTZNorthAsiaEast '# north asia east                                       # 
    enuTZTaipei '# taipei                                                # 
    enuTZWAustralia '# w. australia                                           # 
    enuTZChina '# china                                                 # 
    enuTZSingapore '# singapore                                             # 
    enuTZTokyo '# tokyo                                                 # 
    enuTZYakutsk '# yakutsk                                               # 
    enuTZKorea '# korea                                                 # 
    ''' <summary>
    ''' CenAustralia (64) and AUSCentral (65) are separate entries, as are AUSEastern (66) and
    ''' EAustralia (70).
    ''' </summary>
    enuTZCenAustralia '# cen australia                                          # 
    enuTZAUSCentral '# aus central                                            # 
    enuTZAUSEastern '# aus eastern                                            # 
    enuTZWestPacific '# west pacific                                           # 
    enuTZVladivostok '# vladivostok                                            # 
    enuTZTasmania '# tasmania                                              # 
    enuTZEAustralia '# e. australia                                           # 
    enuTZCentralPacific '# central pacific                                        # 
    enuTZFiji '# fiji                                                  # 
    enuTZNewZealand '# new zealand                                           # 
    enuTZTonga '# tonga                                                 # 
    ''' <summary>
    ''' Last is an alias for Tonga (74), which gives 75 zones from 0. If a zone is added after
    ''' Tonga, Last must be moved to it, or loops ending at Last will skip the new zone.
    ''' </summary>
    enuTZLast = enuTZTonga
    All = 75
    cnsTZGMTOffset14 = 76
    enuNSTimeZone_Exchange = 77
    ACT = enuTZFirst
    cnsTZAlaska = enuTZAlaskan
    cnsTZAlmaty = enuTZNCentralAsia
    cnsTZAtlanticTime = enuTZAtlantic
    cnsTZBangkok = enuTZSEAsia
    cnsTZBeijing = enuTZChina
    cnsTZBerlin = enuTZWEurope
    cnsTZBrazilia = enuTZESouthAmerica
    cnsTZCapeVerde = enuTZCapeVerde
    cnsTZCentralTime = enuTZCentral
    cnsTZEasternTime = enuTZEastern
    cnsTZEniwetok = enuTZDateline
    cnsTZGMTOffset13 = enuTZTonga
    cnsTZGreenwichMeanTime = enuTZGMT
    cnsTZHawaii = enuTZHawaiian
    cnsTZMadras = enuTZIndia
    cnsTZMagadan = enuTZCentralPacific
    cnsTZMidAtlantic = enuTZMidAtlantic
    cnsTZMidwayIsland = enuTZSamoa
    cnsTZMoscow = enuTZRussian
    cnsTZMountainTime = enuTZMountain
    cnsTZPacificTime = enuTZPacific
    cnsTZSydney = enuTZAUSEastern
    cnsTZSystemTime = enuTZSystem
    cnsTZTeheran = enuTZIran
    cnsTZTokyo = enuTZTokyo
    cnsTZWellington = enuTZNewZealand
    enuTimeZoneUTC = enuTZGreenwich
    enuUnknown = enuTZInvalid
    enuUSEastern = enuTZEastern
    EST = enuTZEastern
    NS_TZ_CI_GMT_PLUS_1_00 = enuTZCentralEurope
    nsName_Local = enuTZSystem
    NST_EXCHANGE = enuNSTimeZone_Exchange
    NSTimeZone_Eastern = enuTZEastern
    NSTimeZone_UTC = enuTZGreenwich
    NSTZ_GMT = enuTZGMT
    SGT = enuTZLast
    UNKNOWN_TIMEZONE = enuTZInvalid
    USECT = enuTZCentral
    USEST = enuTZEastern
End Enum
