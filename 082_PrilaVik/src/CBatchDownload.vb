' Coordinates OmniData downloads behind the COM-visible IOmniDataBatchDownload interface.
' Initialize stores the data path and firewall credentials and sets mbInitialized, which
' DownloadSymbol requires before it will run. InitializeSymbolType checks what is installed, may
' run history maintenance when too many quote files have built up, and then initializes the
' history cache. DownloadBatch collects dates and subscription collections for each installed
' symbol type and passes them, with the stored credentials, to a DownloadBatch overload that takes
' an IntPtr parent window. mbInDataUpdated blocks a second batch while one is running and is
' cleared in a Finally block. Failures are reported through DownloadStatusNotify and
' CheckException.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports CallaRo
Imports PelviLix
Imports VeltaDor
Imports PrilaVik.modPrilaVikStorage
Imports PrilaVik.modGeneral
Imports PrilaVik.CBatchCommon
Imports PrilaVik.modDataGlobal
Imports DorteZo.CVendorUtilMSWF
Imports Data
Imports PrilaVik.CProxySettings

<ComClass("B5BA7743-1F0D-40D0-827C-60EE3E49EECF", "6DD04F68-7D3C-496D-B342-23540AF27758", "F40BA1D6-9D37-40B0-8D11-F0216EAAA268")> Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload

#Region "Event declarations"
    'Use these events to notify the form of any progress or problems.
    Public Enum enuDownloadStatus
        enuDebug = 0
        enuStatus
        enuWarning
        enuError
        enuInternetProblem
        enuLoginFailed
        enuPercent
        ''' <summary>
        ''' enuMessage is an alias for enuStatus and has the same value, 1.
        ''' </summary>
        enuMessage = enuStatus
        enuLoginSuccess
        enuDownloadComplete
        enuDownloadCancelled
        enuFileDoesNotExist
    End Enum
    Public Event DownloadStatus As DownloadStatusEventHandler
#End Region

#Region "Private and local variables declarations"
    ''' <summary>
    ''' MustCompactHistory compares the quote file count against this value plus a margin, so with
    ''' NUM_QUOTE_FILES_MARGIN of 15 maintenance is offered once there are 35 + 15 = 50 quote files.
    ''' </summary>
    Private Shared ReadOnly MAX_NUM_QUOTE_FILES As Integer = 35
    Private Shared ReadOnly NUM_QUOTE_FILES_MARGIN As Integer = 15
    ''' <summary>
    ''' Copied into mbForceUpdate at the start of every DownloadBatch.
    ''' </summary>
    Private Shared ReadOnly FORCE_COMPACT_HISTORY As Boolean = False
    Private moFrm As frmBatchDownload

    ''' <summary>
    ''' Set by Initialize and always ends with a backslash.
    ''' </summary>
    Private msDataPath As String
    ''' <summary>
    ''' msUser and msPassword are the firewall credentials that DownloadBatch passes on to the inner
    ''' overload.
    ''' </summary>
    Private msUser As String
    Private msPassword As String
    Private mbInitialized As Boolean
    ''' <summary>
    ''' True only while DownloadBatch is running, so other code can tell that an update is in
    ''' progress.
    ''' </summary>
    Friend ReadOnly Property InDataUpdate() As Boolean
        Get
            InDataUpdate = mbInDataUpdated
        End Get
    End Property
    Private mbInDataUpdated As Boolean
    ''' <summary>
    ''' Set by CheckDataInstallStatus and SetOmniDataCurrentFeedFlag, and passed back into
    ''' CheckDataInstallStatus by InitializeSymbolType.
    ''' </summary>
    Private mbOmniDataFeedCurrent As Boolean
    ''' <summary>
    ''' Set once an install prompt has been shown, so InitializeSymbolType skips the install check
    ''' on later calls.
    ''' </summary>
    Private mbDataNotInstalledShown As Boolean
    Public ReadOnly Property IsOmniDataCurrentFeed() As Boolean Implements IOmniDataBatchDownload.IsOmniDataCurrentFeed
        Get
            IsOmniDataCurrentFeed = mbOmniDataFeedCurrent
        End Get
    End Property
    Friend Sub SetOmniDataCurrentFeedFlag(ByVal bCurrent As Boolean)
        mbOmniDataFeedCurrent = bCurrent
    End Sub
    Public Sub WaitOpenObjectsFinished() Implements IOmniDataBatchDownload.WaitOpenObjectsFinished
        'Wait until the open object call has completed.
        Dim dtStart As Date = Now
        ' Returns at once when the database object is not available, and the loop stops if it
        ' disappears while waiting.
        If goDBCD Is Nothing Then Exit Sub
        ' Polls about every 10 ms and gives up after 15 seconds even if the open has not finished.
        ' DoEvents keeps the UI responsive during the wait.
        Do Until goDBCD.OpenObjectsFinished OrElse dtStart.AddSeconds(15) <= Now 'Maximum of 15 seconds.
            Application.DoEvents() 'Dont hang on the open objects call.
            System.Threading.Thread.Sleep(10)
            If goDBCD Is Nothing Then Exit Do
        Loop
    End Sub

    'Variables used during fundamentals processing
    Private mcolFieldsUpdated As New Specialized.StringCollection
#End Region

    ''' <summary>
    ''' These per-run flags are reset at the start of each DownloadBatch. mbUserAbort is also
    ''' cleared by DownloadSymbol and in DownloadBatch's Finally block.
    ''' </summary>
    Dim mbGuessUpdate As Boolean
    Dim mbForceUpdate As Boolean
    Dim mbMaintenance As Boolean
    Dim mbUserAbort As Boolean

    Dim moVersionFCM As New Version("2006.1")
    Dim madProcessPercent(13) As Double
    Dim msDebugSymbol As String = ""

    Public Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean) Implements IOmniDataBatchDownload.Initialize
        'DESCRIPTION:
        '   Since all download subroutines are static in variables, this subroutine
        '   initializes the variables.
        'PARAMETERS:
        '   sDataPath: This contains the path (directory) where the symbol database is.
        '   sUser: The user for OmniData firewall.
        '   sPassword: The password for OmniData firewall.
        Call Terminate()

        ' Terminate is called first, so any existing state is released before the new path and
        ' credentials are stored.
        msDataPath = sDataPath

        ' Adds a trailing backslash when it is missing. For example, "C:\Data" becomes "C:\Data\",
        ' while "C:\Data\" is left unchanged.
        If msDataPath.Chars(msDataPath.Length - 1) <> "\" Then
            msDataPath &= "\"
        End If
        msUser = sUser
        msPassword = sPassWord

        ' The bMaintenance flag is passed on to the global setup.
        InitializeGlobals(True, bMaintenance, False)

        ' DownloadSymbol throws enuNotInitialized until this flag is set.
        mbInitialized = True
    End Sub
    Public Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean) Implements IOmniDataBatchDownload.InitializeSymbolType
        'Initialize the history cache.
        Dim nSymbolTypes(0) As enuSymbolType
        ' These one-element arrays exist because UpdateHistory works on parallel arrays indexed by
        ' symbol type.
        Dim bSymbolsDBUpdated(0) As Boolean
        Dim bFieldsListUpdated(0) As Boolean
        ' Nothing is done, not even the install check, when the database object is missing.
        If goDBCD Is Nothing Then Exit Sub
        ' The install status is checked only until a prompt has been shown once.
        If Not mbDataNotInstalledShown Then
            CheckDataInstallStatus("US", nSymbolType, mbOmniDataFeedCurrent)
        End If
        'If the US OmniData is not installed then don't initialize the cache and don't check if we need to perfrom a history maintenance.
        If goDBCD.IsDatabaseInstalled("US", nSymbolType, True) Then
            ' Maintenance is considered only when the quote file count reaches 50 (35 + 15).
            If MustCompactHistory("US", nSymbolType, NUM_QUOTE_FILES_MARGIN) Then
                Dim nAnswer As MsgBoxResult
                ' In automatic mode the answer is taken as Yes without showing the dialog.
                If bAutomatic Then
                    nAnswer = MsgBoxResult.Yes
                Else
                    nAnswer = MsgBox(TL("OmniData must perform some periodic data maintenance tasks." & vbCrLf & _
                                        "Selecting Yes may take a significant amount of time to process if you haven’t updated your data in several months." & vbCrLf & _
                                        "If you select No you can update your data later at a time of your convenience." & vbCrLf & _
                                        "Do you want to run these data maintenance tasks now?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, TL("OmniData Maintenance"))
                End If
                If nAnswer = MsgBoxResult.Yes Then
                    Dim osStatus As enuOmniScanStatus = COmniScans.GetOmniScanStatus(goDBCD.GetSymbolsDatabase("US", nSymbolType))
                    bSymbolsDBUpdated(0) = True
                    ' The fields list is marked as updated only when the OmniScan status is OK.
                    ' The symbols database is always marked as updated.
                    bFieldsListUpdated(0) = (osStatus = enuOmniScanStatus.enuOK)
                    nSymbolTypes(0) = nSymbolType
                    ' Runs history maintenance for this single symbol type, with a count of 1.
                    UpdateHistory(nSymbolTypes, bSymbolsDBUpdated, bFieldsListUpdated, True, 1, False, False, False)
                End If
            End If
            ' The cache is initialized whether or not maintenance ran, but only when the US
            ' database is installed.
            InitializeCache(nSymbolType)
        End If
    End Sub
    Public Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean) Implements IOmniDataBatchDownload.CheckDataInstallStatus
        'Check if data installation is complete and notify user if it is not.
        Dim nSymbolTypes() As enuSymbolType
        Dim bHasSymbolDatabase As Boolean
        Dim osDB As ICyleZa = New CLSNSData
        mbOmniDataFeedCurrent = bUsingOmniDataFeed
        ' Returns without checking anything unless the configured symbols database country is US.
        If goGlobals.goIni.LoadData("Options", "CountrySymbolsDB", "US") <> "US" Then Exit Sub 'Symbol DBs for other countrys are installed from the full-install CD.

        ' Returns early when partial batch download is not allowed for this type and all three
        ' DontAsk flags are set.
        If Not AllowPartialBatchDownload(nSymbolType) AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False) AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False) Then Exit Sub

        ' When no type is specified, both US and CDIC are checked. Otherwise only the requested
        ' type is checked.
        If nSymbolType = enuSymbolType.enuSymTypSymbol_NOT_SET Then ReDim nSymbolTypes(1) : nSymbolTypes(0) = enuSymbolType.enuSymbolTypeUS : nSymbolTypes(1) = enuSymbolType.enuSymbolTypeCDIC Else ReDim nSymbolTypes(0) : nSymbolTypes(0) = nSymbolType
        Dim nNumSymbolTypes As Integer = nSymbolTypes.Length
        AdjustSymbolTypes(nSymbolTypes, nNumSymbolTypes)

        ' The loop runs over the array's Length after AdjustSymbolTypes, not over nNumSymbolTypes.
        For i As Integer = 0 To nSymbolTypes.Length - 1
            If osDB.IsInstalled(nSymbolTypes(i), False) Then
                bHasSymbolDatabase = True
                ' When no type was specified, the first installed type is enough, and the
                ' full-history check is skipped.
                If nSymbolType = enuSymbolType.enuSymTypSymbol_NOT_SET Then Exit For
                If Not AllowPartialBatchDownload(nSymbolTypes(i)) Then
                    ' IsFullHistoryInstalled is given the requested nSymbolType, while
                    ' ForceInstallHistory is given the current array element.
                    Dim bFullHistoryInstalled As Boolean = IsFullHistoryInstalled(sCountry, nSymbolType)
                    If ForceInstallHistory(sCountry, nSymbolTypes(i), bFullHistoryInstalled) Then
                        CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, True)
                    End If
                End If
            Else
                'Symbol type database not installed
                If AllowPartialBatchDownload(nSymbolTypes(i)) Then
                    ' A type that is not installed but allows partial batch download still counts
                    ' as present, unless the OmniData feed is in use and FL-symbols-only mode is
                    ' off.
                    If Not bUsingOmniDataFeed OrElse goGlobals.OmniDataBatchDownloadFLSymbolsOnly Then
                        'Partial batch download symbol
                        bHasSymbolDatabase = True
                        SetForPartialBatchDownload(sCountry, nSymbolTypes(i), True) 'Do it again in case the space warning has been displayed.
                    End If
                End If
            End If
        Next

        ' The install prompt is shown only when no listed type was found. The flag is then set so
        ' InitializeSymbolType does not ask again.
        If Not bHasSymbolDatabase Then
            CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, False)
            mbDataNotInstalledShown = True
        Else
            'Always check if the Options Module add-on is installed if it has been purchased
            If goSecurity.AuthorizedOptionsModule2 Then
                If Not osDB.IsInstalled(enuSymbolType.enuSymbolTypeOpt, False) Then
                    CheckInstallSymbolType(sCountry, enuSymbolType.enuSymbolTypeOpt, bUsingOmniDataFeed, False)
                    mbDataNotInstalledShown = True
                End If
            End If
        End If
    End Sub
    Public Sub Refresh(ByVal nSymbolType As enuSymbolType) Implements IOmniDataBatchDownload.Refresh
        'DESCRIPTION:
        '   This subroutine refresh the history cache.
        'Refresh the cache!
        RefreshCache(nSymbolType, True)
    End Sub
    Public Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean Implements IOmniDataBatchDownload.IsOptionableSymbol
        ' Always returns False and never assigns bOptionable.
        Return False 'No longer available because the source is not available
    End Function
    Private Function MustCompactHistory(ByVal sCountry As String, ByVal nSymbolTypes As enuSymbolType, ByVal nMargin As Integer) As Boolean
        'Check that number of quote files is kept under a maximum.
        Dim nNumQuoteFiles As Integer
        Dim tfiQuote() As TypeFileInfo = Nothing

        ' Counts quote files dated on or after 1/1/1970 for the "US" database.
        goDBUpdates.GetFileInfo(enuFileType.enuFileTypeQuote, "US", nSymbolTypes, #1/1/1970#, False, tfiQuote, nNumQuoteFiles)

        MustCompactHistory = (nNumQuoteFiles >= (MAX_NUM_QUOTE_FILES + nMargin))
    End Function

    Public Sub Terminate() Implements IOmniDataBatchDownload.Terminate
        If mbInitialized Then
        End If
    End Sub

#Region "Proxy"
    Public Sub EditSettings(ByVal sIniPath As String) Implements IOmniDataBatchDownload.EditSettings
        ' Proxy settings are loaded from the INI section, edited through the settings dialog, and
        ' the INI object is disposed afterward.
        Dim oProxySettings As New CProxySettings()
        Dim oIni As New CIni(sIniPath, "Ini")
        oProxySettings.Load(oIni, INISECTIONPROXY)
        oProxySettings.EditSettings(oIni, INISECTIONPROXY)
        oIni.Dispose()
    End Sub
#End Region

#Region "DownloadSymbol"
    Public Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOmniDataBatchDownload.DownloadSymbol
        ' Clears any abort left over from an earlier run before this download starts.
        mbUserAbort = False

        If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized, "Batch Download Component Not Initialized.")
        If Not goGlobals.DownloadFLSymbolsOnly Then
            ' Unless FL-symbols-only mode is on, returns False for a non-MG symbol whose database
            ' is neither installed nor set for partial batch download.
            If Not IsMGSymbol(sSymbol) AndAlso nSymbolType <> enuSymbolType.enuSymbolMG AndAlso Not goDBCD.IsDatabaseInstalled("US", nSymbolType, True) AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then Return False
        End If
        ' The symbol is converted to the vendor's form before the download and before the
        ' optionable update.
        sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Dim bDownloadSuccess As Boolean = DownloadSymbolInternal(oSymbol)

        If goGlobals.EntitledForOptions Then
            ' The non-short-circuit Or means the optionable update always runs, and the result is
            ' True if either step succeeded.
            bDownloadSuccess = bDownloadSuccess Or goOptionsDataManager.UpdateOptionable(oSymbol.sSymbol, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nType, True, True, False)
        End If

        Return bDownloadSuccess
    End Function
#End Region

#Region "Batch Download"
    ''' <summary>
    ''' Returns whether optionable files were updated, used for subscription syncing
    ''' </summary>
    Public Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean Implements IOmniDataBatchDownload.DownloadBatch
        ' Refuses to start a second batch while one is already running.
        If mbInDataUpdated Then
            Log("There is already an OmniData update in progress.")
            Return False
        ElseIf String.Compare(GlobalCountry(), "US", True) <> 0 Then
            ' For non-US data, the output arrays are sized and left False before returning.
            ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
            ReDim abFieldsListUpdated(nNumSymbolTypes - 1)
            Log("DownloadBatch2: Batch update disabled, non-US data.")
            Return False
        Else
            ' These flags are set before the Try, so the Finally block resets them on every exit
            ' path, including early returns.
            mbInDataUpdated = True
            mbGuessUpdate = True
            mbForceUpdate = FORCE_COMPACT_HISTORY
            mbMaintenance = False
            mbUserAbort = False

            Try
                Dim dtLastCompleteDate(), dtLastUpdated(), dtFundamentalsDate(), dtFundamentalsLastUpdated(), dtFundamentalsHistoryLastUpdated() As Date
                Dim colSubscriptions() As CSubscriptionCollection
                Dim nSymbolType(), nSymbolTypeAux() As enuSymbolType
                Dim i, nNumSymTypNotInstalled As Integer

                Try
                    AdjustSymbolTypes(anSymbolType, nNumSymbolTypes)
                    ' All per-type arrays are sized from the count as it stands after
                    ' AdjustSymbolTypes, which keeps every index aligned with anSymbolType.
                    ReDim dtLastCompleteDate(nNumSymbolTypes - 1), dtLastUpdated(nNumSymbolTypes - 1), dtFundamentalsDate(nNumSymbolTypes - 1), dtFundamentalsLastUpdated(nNumSymbolTypes - 1), dtFundamentalsHistoryLastUpdated(nNumSymbolTypes - 1), colSubscriptions(nNumSymbolTypes - 1)
                    ReDim nSymbolType(nNumSymbolTypes - 1), abSymbolsDBUpdated(nNumSymbolTypes - 1), abFieldsListUpdated(nNumSymbolTypes - 1)

                    For i = 0 To nNumSymbolTypes - 1
                        abSymbolsDBUpdated(i) = False
                        abFieldsListUpdated(i) = False
                        ' Only end-of-day installations count here.
                        If goDBCD.IsDatabaseInstalled("US", anSymbolType(i), False) Then 'Only EOD data.
                            nSymbolType(i) = anSymbolType(i)
                            ' In a data run, both the last complete date and the last update date
                            ' are read. In a subscription-only sync, both are set to the
                            ' subscriptions' last update date.
                            If bData Then
                                dtLastCompleteDate(i) = goDBCD.LastCompleteDate("US", anSymbolType(i))
                                dtLastUpdated(i) = goDBCD.LastUpdatedDate("US", anSymbolType(i))
                            Else
                                dtLastUpdated(i) = goDBCD.SubscriptionsLastUpdatedDate("US", anSymbolType(i), False)
                                dtLastCompleteDate(i) = dtLastUpdated(i)
                            End If
                            dtFundamentalsDate(i) = goDBCD.FundamentalsDate("US", anSymbolType(i))
                            dtFundamentalsLastUpdated(i) = goDBCD.FundamentalsLastUpdated("US", anSymbolType(i))
                            dtFundamentalsHistoryLastUpdated(i) = goDBCD.FundamentalsHistoryLastUpdated("US", anSymbolType(i))

                            colSubscriptions(i) = New CSubscriptionCollection
                            colSubscriptions(i).Load(goDBCD.GetSymbolsDatabase("US", anSymbolType(i)).Settings, bData)
                            ' Despite its name, this counts installed types. Zero means none of
                            ' the requested types is installed.
                            nNumSymTypNotInstalled += 1
                        Else
                            ' Types that are not installed keep their slot as NOT_SET, so indexes
                            ' still line up with the other arrays.
                            nSymbolType(i) = enuSymbolType.enuSymTypSymbol_NOT_SET
                        End If
                    Next
                    If nNumSymTypNotInstalled = 0 Then
                        ' The message box appears even when bSilent is set.
                        MsgBox(TL("OmniData CD not installed or installation is corrupted. Please install OmniData CD and try again."), MsgBoxStyle.Exclamation, TL("OmniData Not Installed"))
                        Return False
                    Else

                        ' The window handle is wrapped in an IntPtr. The inner overload fills
                        ' abSymbolsDBUpdated and abFieldsListUpdated and returns whether the
                        ' optionable files changed.
                        Dim bOptionableUpdated As Boolean = DownloadBatch(New IntPtr(nWndParent), msUser, msPassword, nSymbolType, nNumSymbolTypes, nNumSymTypNotInstalled, dtLastCompleteDate, dtLastUpdated, dtFundamentalsDate, dtFundamentalsLastUpdated, dtFundamentalsHistoryLastUpdated, colSubscriptions, abSymbolsDBUpdated, abFieldsListUpdated, True, bSilent, bData, bAnalyzeSymbolLists, sSubscriptionsToUpdate, bSelectedScansOnly, bMoveToLeftOfFL)
                        If Not bData Then
                            'If subscription sync succeeds, set entitled = true
                            CIni.SaveStringToIni(gsDalrizaINI, "Subscriptions", "Entitled", "True")
                        End If
                        Return bOptionableUpdated
                    End If
                Catch osError As CPriviNix
                    ' When a subscription sync fails with not-entitled, this is not treated as an
                    ' error. Entitled is saved as False and the form is closed quietly.
                    If Not bData And osError.ErrorCode = enuGardaRix.enuNotEntitled Then
                        'Subscriptions don't require changing screen, 
                        Log("Updating subscriptions: Not entiled for OmniScan or any other subscription")
                        CIni.SaveStringToIni(gsDalrizaINI, "Subscriptions", "Entitled", "False")
                        If Not moFrm Is Nothing Then
                            moFrm.Terminate()
                            moFrm = Nothing
                        End If
                    Else
                        LogException(osError, False)
                        If Not moFrm Is Nothing Then moFrm.EnableAutoCloseTimer(True)
                        ' Account, password and entitlement errors are reported as login failures.
                        ' All other CPriviNix errors are reported as general errors.
                        If osError.ErrorCode = enuGardaRix.enuAccountViolation Or osError.ErrorCode = enuGardaRix.enuInvalidUserPassword Or osError.ErrorCode = enuGardaRix.enuNotEntitled Then
                            DownloadStatusNotify(enuDownloadStatus.enuLoginFailed, osError.Message)
                        Else
                            DownloadStatusNotify(enuDownloadStatus.enuError, osError.Message)
                        End If
                        ' For those login-type codes, False is passed instead of bSilent.
                        CheckException(osError, IIf(osError.ErrorCode = enuGardaRix.enuAccountViolation Or osError.ErrorCode = enuGardaRix.enuInvalidUserPassword Or osError.ErrorCode = enuGardaRix.enuNotEntitled, False, bSilent), False, "OmniData Error")
                    End If
                    Return False
                Catch winsockError As System.Net.Sockets.SocketException
                    LogException(winsockError, False)
                    If Not moFrm Is Nothing Then moFrm.EnableAutoCloseTimer(True)
                    ' Socket exceptions are reported as enuInternetProblem rather than as a
                    ' general error.
                    DownloadStatusNotify(enuDownloadStatus.enuInternetProblem, winsockError.Message)
                    CheckException(winsockError, bSilent, False, "OmniData Error")
                    Return False
                Catch ex As Exception
                    LogException(ex, False)
                    If Not moFrm Is Nothing Then moFrm.EnableAutoCloseTimer(True)
                    ' All other exceptions are reported through the "Download failed: %1" text
                    ' with the exception message filled in.
                    DownloadStatusNotify(enuDownloadStatus.enuError, TL("Download failed: %1", ex.Message))
                    CheckException(ex, bSilent, False, "OmniData Error")
                    Return False
                End Try
            Finally
                ' Clearing both flags here lets the next batch start whatever path this one took
                ' to exit.
                mbUserAbort = False
                mbInDataUpdated = False
            End Try
        End If
    End Function
#End Region
End Class
