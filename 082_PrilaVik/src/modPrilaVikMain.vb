' Declares constants and process-wide shared variables. The module has no methods, so only the
' fields with inline values start initialized; the rest stay at Nothing, zero or False until other
' code assigns them.
Imports System.Collections.Generic
Imports System.Threading
Imports CallaRo
Imports NSIndicators
Imports PelviLix
Imports DorteZo

Public Module modPrilaVikMain

    ' constants
    Friend Const PROJECT_NAME As String = "DataFeed"
    Friend Const PROJECT_NAME_SHORT As String = "PrilaVik"
    Friend Const PROJECT_NAMESPACE As String = "NSNSData"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\VB60\Dlls\PrilaVik.snk"

    ''' <summary>
    ''' The path constants begin with a backslash, so they join onto a folder path by plain
    ''' concatenation.
    ''' </summary>
    Friend Const VENDORSDATABASE As String = "\Database\Vendors.otd"
    ' indexes
    Friend Const INDEXTRANSLATIONID As String = "PrilaVik"
    Friend Const VENDORTRANSLATIONID As String = "11"
    Friend Const VENDORTRANSLATIONIDFUTURES As String = "14"

    ' OTWeb.INI
    Friend Const WEBINI As String = "\Database\OTWeb.INI"
    Friend Const INI_DB As String = "\OT.otd"
    Friend Const INI_TABLE As String = "INI"

    ' module variables
    Friend mnConnectionHandle As Integer

    ' app memory variables
    Public gsRootPath As String
    Public gsPath As String
    Public goDPMgr As IOTDPMgr
    Public goIndiLib As CIndicatorLibBase
    Public gnAppWindow As IntPtr
    Public gnFLAppWindow As IntPtr
    Public gsAdminMessageTitle As String = ""
    Public gsAdminMessageText As String = ""
    Public gbServerScans As Boolean
    Public gnAdminMessageId As Integer

    Public goSymbolListManager As CSymbolListManager
    Public goGroupsManager As CCustomGroupManager

    Friend gbAdminMsgSaved As Boolean
    Friend moTranslation As CVendorsUtils
    Friend mnTranslation As Integer '  0-->TC2000,  1-->Yahoo EOD, 2-->Meta Stock EOD, 3-->CSI EOD

    Friend gctlOmniScans As ctlOmniScans
    Friend goSecurity As CSecurity

    Public gsComputerId As String = ""

    Friend gbDowJonesAgreementSigned As Boolean
    Friend gsDalrizaINI As String
    Friend gsOmniDataINI As String

    ''' <summary>
    ''' One lock is shared by every user of the module, and it only serializes access when readers
    ''' and writers all use this same instance.
    ''' </summary>
    Friend goCheckEntitlementsLock As New ReaderWriterLockSlim()
    ''' <summary>
    ''' Membership ignores case under the current culture, so differently cased spellings of one
    ''' index count as one entry.
    ''' </summary>
    Friend gcolDJIndexes As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Now is evaluated once, when the module is initialized, so this field holds that moment until
    ''' something reassigns it.
    ''' </summary>
    Friend gdDJCutoffDate As Date = Now
    Friend goSignalWatch As IOTSignalWatch

End Module
