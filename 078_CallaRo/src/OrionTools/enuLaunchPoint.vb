Option Explicit

Namespace OrionTools
'==============================================================================
' File:   Launch.bas
' Module: Launch
'
' Description: Defines the enumerated values listing all the launch points
' provided by the OrionTools User Interface.
'==============================================================================

#Region "Launch Enums"

''' <summary>
''' enuNothing (-1) is the unset marker, not enuNone.
''' </summary>
Public Enum enuLaunchPoint

    ' -1 is the default value to indicate that the user has not
    '       set this launch point.
    enuNothing = -1

    ' 0 is the Orionnet menu point
    enuORIONnetDevTool = 0

    ' 1 is the OrionTools menu point
    enuProgramBuildDevTool = 1

    ' 2 is the OrionTools UI menu point
    enuUserInterfaceDevTool = 2

    ' 3 is the Database menu point
    enuORIONnetDataBrowser = 3

    ' 4 is the Analysis menu point
    enuAnalysisDevToolADT = 4

    ' 5 is the Profile menu point
    enuProfile = 5

    ' 6 is the Analysis Manager
    enuAnalysisManager = 6

    ' 7 is the World Class
    enuWorld = 7

    '8 is the Portfolio Class
    enuPortfolio = 8

    '9 is the Visual Configuration Table
    enuVisualStrategyScan = 9

    ' 10 - Symbol
    enuSymbol = 10

    ' 11- Productivity Timer
    enuProductivityTimer = 11

    ' 12 is the startup point of the Workstation
    enuWorkstation = 12

    ' 13 this point can be used for any other piece of Launch Code.
    enuLaunchCodeUsedWithMenus = 13

    ''' <summary>
    ''' From here each value is given explicitly.
    ''' </summary>
    enuOrdersToolbar = 14
    enuInstaller = 15

    ' Launch Points that appear in the Chart
    enuFieldNameOpt = 16
    enuCommissionsOpt = 17
    enuLineParm = 18
    enuParm = 19
    enuFillSizeOpt = 20
    enuBoxStyleOpt = 21
    enuPaddingOpt = 22
    enuTickFlowOpt = 23
    enuTickFlowSpeed = 24
    enuTickFlowPercent = 25
    enuSymbolPendingLaunch = 26
    enuSymbolFocusListApp = 27
    enuTimer = 28
    enuActiveChart = 29
    enuSubMAIN_BROKER = 30
    enuSubMAIN_ORDERS = 31
    enuSubMSyms = 32
    enuChartBackscrollingScrollbar = 33
    enuChartBackscrollingScrollbarSubForm = 34
    ''' <summary>
    ''' This alias equals 34, the same value as enuChartBackscrollingScrollbarSubForm, so it does
    ''' not mean unset. enuQuickTapeCtl is given 35 explicitly.
    ''' </summary>
    enuNone = enuChartBackscrollingScrollbarSubForm
    enuQuickTapeCtl = 35
    enuTalonOptions = 36
    enuOmniScan = 37
    enuChartPrefSheetBox = 38
End Enum
#End Region ' Launch Enums

End Namespace
