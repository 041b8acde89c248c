' Declares COM-identified structures and enums shared by sorting, pattern reporting, plotting,
' user scales and broker settings. String fields marked BStr marshal as COM BSTR strings when the
' structures cross into unmanaged code. Enums count up from 0, and alias members reuse an earlier
' member's value rather than adding new values.
Imports System.Runtime.InteropServices

'ottypes
#Region "Sort Record For User Column"
<Guid("DDD165A7-E07A-400C-B813-2057FC7F7E2A")>
Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    'symboltype is here to sort data as associated to the symbol's profile regardless the actual symbol orden in the list box
    Dim nSymbolType As enuSymbolType 'INSTypes
    Dim nRecord As Integer

    'sort data memebrs
    Dim fDataSingle As Single
    Dim nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Dim sDataString As String

End Structure
#End Region ' Sort Record For User Column

#Region "Correlation Structures"

<Guid("87AA2CB3-C538-4EE2-A97D-C4EBB1CA65B0")>
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sDescription As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
    Public nBarsAgo As Integer
End Structure
#End Region ' Correlation Structures

<Guid("F31EB0FB-8AC3-44A7-8385-D8F0A23B4F2F")>
Public Structure TypeResult
    Dim sItem As String
    Dim nNumValues As Integer
    ''' <summary>
    ''' afValues is Nothing in a new instance until the array is allocated. nNumValues is a separate
    ''' field, and the structure does not tie it to the array's length.
    ''' </summary>
    Dim afValues() As Single
End Structure

#Region "Plotting"
#Region "ENUMS"
#End Region ' ENUMS

#Region "MISCELANEOUS STRUCTURES"
<Guid("F69F9B89-5E06-48FC-A164-B019F673FB69")>
Public Structure TypePlotTemplate
    Public nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    ''' <summary>
    ''' Holds an interface reference, so copying the structure copies only the reference, and both
    ''' copies point at the same plottable object.
    ''' </summary>
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone
End Structure

#End Region ' MISCELANEOUS STRUCTURES

#End Region ' Plotting

#Region "User Scales"
<Guid("145CE27D-F15A-469D-836C-D9239CA8D58D")>
Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean    ' only used to tell user controls whether they can see the scale
End Structure

#End Region ' User Scales

#Region "BROKER"
'*******************************************************************************
'*THE FOLLOWING CLASSES WILL HAVE TO BE MOVED FROM THIS ASSEMBLY********
'*WHENEVER A BETTER LOCATION CAN BE FOUND********
'*******************************************************************************

<Guid("8A1CD21F-55D0-4298-91CB-5D724EABBFEB")>
Public Enum enuCalculationMethod
    ''' <summary>
    ''' Only two underlying values exist: 0 for enuCalculationMethodNet and 1 for
    ''' enuCalculationMethodPercent. The thirteen members below are aliases, eight equal to 0 and
    ''' five equal to 1. For example, kPerShare and Flat compare equal, and a Select Case can
    ''' separate only the two values.
    ''' </summary>
    enuCalculationMethodNet
    enuCalculationMethodPercent
    Absolute = enuCalculationMethodNet
    calcDollar = enuCalculationMethodNet
    calcPercent = enuCalculationMethodPercent
    CommissionNoCharge = enuCalculationMethodNet
    enuCMPercent = enuCalculationMethodPercent
    enuDollarsPerTrade = enuCalculationMethodNet
    enuPctOfValue = enuCalculationMethodPercent
    Fixed = enuCalculationMethodNet
    Flat = enuCalculationMethodNet
    kFlat = enuCalculationMethodNet
    kPerShare = enuCalculationMethodNet
    Percentage = enuCalculationMethodPercent
    Relative = enuCalculationMethodPercent
End Enum

<Guid("35A8BAC6-B48A-411C-BE73-44CDE7802A93")>
Public Enum enuEuroApprox
    enuGD
    enuJW
    enuTian
    enuCT
    enuLBR
End Enum

<Guid("B1146157-E2A7-4768-BCB7-2F829C1D5394")>
Public Enum enuRho
    TradeTimeRaise
    SleepRaise
End Enum

<Guid("22B154A6-0DDC-4acc-9F7D-1AE6E5CA13CF")>
Public Enum enuOptionsDeltaStyle
    enuOptionsDelta
    enuOptionsDeltaXStockPrice
End Enum

<Guid("D68F7AC7-DE53-4E5C-9108-5928E05E0C1A")>
Public Enum enuProgrammingLang
    ''' <summary>
    ''' Members count up from 0 to 13 in declaration order, with enuToOther last at 13.
    ''' </summary>
    enuToSchwab
    enuToTDAmerichase
    enuToThinkOrSwim
    enuToIB
    enuToAM
    enuToIG
    enuToTS
    enuToComputerSE
    enuToSterling
    enuToFXCM
    enuToOanda
    enuToInternal
    enuToPushStop
    enuToOther
End Enum

<Guid("E60E7F39-9A03-43ec-8967-94F47461D850")>
Public Enum enuProgrammingMethod
    ''' <summary>
    ''' Twelve members valued 0 to 11; enuSim is 11.
    ''' </summary>
    enuCSV
    enuHTML
    enuFIX
    enuDirectIPC
    enuDirectAPI
    enuCommandLine
    enuClipBoard
    enuOT
    enuOT7
    enu1819
    enuFOREX
    enuSim
End Enum


#End Region ' BROKER
