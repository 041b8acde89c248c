Imports System.Threading

Imports C1.Win.C1Chart

Imports CallaRo

''' <summary>
''' This module contains global variables for the MelriVan system
''' </summary>
Public Module modUtilityMain

	Friend Const PROJECT_NAME As String = "Utility"
	Friend Const PROJECT_NAME_SHORT As String = "Utility"   'No Spaces
	Friend Const PROJECT_NAMESPACE As String = "PelviLix"

	''' <summary>
	''' Whose texts a TL call translates (096's option finder passes Client, the program's own texts).
	''' </summary>
	Public Enum enuLocalizeType
		Client
	End Enum

#Region "Global Variables - General"

	''' <summary>
	''' Manager references stay Nothing until the application assigns them, so code running
	''' earlier must not use them.
	''' </summary>
	Public goGlobals As CGlobals

	Public goVote As IStrategyManager

	Public goTradePeriodMgr As ITradePeriodMgr

	Public goProfile As CProfile
	Public goProfileIni As CIni
	Public gbAutoTesting As Boolean
	Public gbDebug As Boolean
	Public goTraceSwitch As New TraceSwitch("Trace", "Trace level of the program's logs")


	''' <summary>
	'''  market system running
	'''</summary>
	Public goWorld As IWorld

	'''<summary>
	'''  Trading method manager
	'''</summary>     
	Public goBrokerManager As IBrokerManager

	'''<summary>
	'''  the manager for the alerts
	'''</summary>
	Public goAlertManager As IAlertManager

	'''<summary>
	'''Last/invoked Chart/Window
	'''</summary>       
	Public goMainWindow As IWindowInfo

	Public goChartTemplateManager As IChartTemplateManager

	Public goEasySetupManager As IEasySetupManager

	Public goDynamicTrendManager As IDynamicTrendManager

	Public goOmniDataDownload As IOmniDataDownload

	Public goOmniDataBatchDownload As IOmniDataBatchDownload

	Public goOptionsDataManager As IOptionsDataManager

	Public goOmniScans As IOmniScans

	Public goDSSManager As IDSSManager

	Public goMarketScans As IMarketScans

	Public goStrategyRunnerManager As IStrategyRunnerManager

	Public goCIDE As ICIDE

	Public goITSManager As IITSManager

	Public goPositionsDatabase As IPositionDatabase

	Public goOTProcessCallback As IOTProcessCallback

	''' <summary>
	''' Created when the module is first used, unlike the interface references above.
	''' </summary>
	Public gfrmThreadSynch As frmThreadSynch = New frmThreadSynch()

	Public goEventProcessingManager As CEventProcessingManager

	''' <summary>
	''' Starts unsignalled, so any wait blocks until the entitlement check calls Set.
	''' </summary>
	Public goCheckEntitlementsFinished As New ManualResetEvent(False)

	Public goRTTracing As CTracing

	Public goOptionsDataTracing As CTracing

	''' <summary>
	''' Global data arrays cache
	''' </summary>
	Public goDataArraysCache As New CCustomDataCache

#End Region

End Module
