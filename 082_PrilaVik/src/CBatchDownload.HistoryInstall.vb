Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports CallaRo
Imports PelviLix
Imports System.IO

Partial Public Class CBatchDownload : Implements CallaRo.IOmniDataBatchDownload


    Public Function DownloadSymbolInternal(ByVal tSymbol As TypeSymbol) As Boolean
        Dim dEndDate As DateTime
        Dim nNumBars As Integer
        Dim nDatesAsc() As Date
        Dim nClosesAsc() As Single
        Dim nOpensAsc() As Single
        Dim nHighsAsc() As Single
        Dim nLowsAsc() As Single
        Dim nVolumeAsc() As Single
        Dim nOpenIntAsc() As Single
        Dim tBars() As TypeBar
        Dim i As Integer
        Dim bCorrections As Boolean
        Dim bUpdateDatHistory As Boolean
        Dim bSymbolCached As Boolean

        mbUserAbort = False
        If Not goDBCD.HistoryExists(tSymbol) AndAlso Not goDBUpdates.HistoryExists(tSymbol) Then
            dEndDate = #1/2/1970#
        ElseIf Not DetermineSymbolEndDate(tSymbol, dEndDate, bSymbolCached) Then
            DownloadSymbolInternal = False
            GoTo lExit
        End If

        'Download Futures Historical Data
        If tSymbol.nType = enuSymbolType.enuFutures Then
            If Not goDBCD.IsDatabaseInstalled("US", enuSymbolType.enuFutures, True) Then
                If Not PelviLix.modUtilityMain.goOmniDataDownload.Connected Then
                    If Not PelviLix.modUtilityMain.goOmniDataDownload.Connect Then
                        DownloadSymbolInternal = False
                        GoTo lExit
                    End If

                End If
                If Not CType(PelviLix.modUtilityMain.goOmniDataDownload, CEODNSData).LoginResult.IsEntitledForSymbolType(tSymbol.sCountry, enuSymbolType.enuFutures, False) Then
                    MsgBox(TL("Not entitled for futures."), MsgBoxStyle.Exclamation, TL("OmniData Login"))
                    DownloadSymbolInternal = False
                    GoTo lExit
                End If

            End If
        End If
        'Download Forex Historical Data
        If tSymbol.nType = enuSymbolType.enuForeignExchange Then
            If Not goDBCD.IsDatabaseInstalled("US", enuSymbolType.enuForeignExchange, True) Then
                If Not PelviLix.modUtilityMain.goOmniDataDownload.Connected Then
                    If Not PelviLix.modUtilityMain.goOmniDataDownload.Connect Then
                        DownloadSymbolInternal = False
                        GoTo lExit
                    End If

                End If
                If Not CType(PelviLix.modUtilityMain.goOmniDataDownload, CEODNSData).LoginResult.IsEntitledForSymbolType(tSymbol.sCountry, enuSymbolType.enuForeignExchange, False) Then
                    MsgBox(TL("Not entitled for forex."), MsgBoxStyle.Exclamation, TL("OmniData Login"))
                    DownloadSymbolInternal = False
                    GoTo lExit
                End If

            End If
        End If

        If Not CType(PelviLix.modUtilityMain.goOmniDataDownload, CEODNSData).GetHistoryEx(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, dEndDate, Date.MaxValue, 2, nNumBars, nDatesAsc, nOpensAsc, nHighsAsc, nLowsAsc, nClosesAsc, nVolumeAsc, nOpenIntAsc, bCorrections) Then
            DownloadSymbolInternal = False
            GoTo lExit
        End If

        ReDim tBars(nNumBars - 1)
        For i = 0 To nNumBars - 1
            tBars(i).dDate = CType(nDatesAsc.GetValue(i), Date).Date
            tBars(i).tQuote.SetQuote(nOpensAsc(i), nHighsAsc(i), nLowsAsc(i), nClosesAsc(i), nVolumeAsc(i))
        Next i

        If bCorrections Or dEndDate = Date.MinValue Then
            'Save new Symbol history if correction is available or there are no existing history for this symbol
            If DateTime.Compare(dEndDate, Date.MinValue) <> 0 Then
                'Reload the whole data if the correction is available and there is existing data
                If CType(PelviLix.modUtilityMain.goOmniDataDownload, CEODNSData).GetHistoryEx(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, Date.MinValue, Date.MaxValue, 2, nNumBars, nDatesAsc, nOpensAsc, nHighsAsc, nLowsAsc, nClosesAsc, nVolumeAsc, nOpenIntAsc, bCorrections) Then
                    ReDim tBars(nNumBars - 1)
                    For i = 0 To nNumBars - 1
                        tBars(i).dDate = CType(nDatesAsc.GetValue(i), Date).Date
                        tBars(i).tQuote.SetQuote(nOpensAsc(i), nHighsAsc(i), nLowsAsc(i), nClosesAsc(i), nVolumeAsc(i))
                    Next i
                Else
                    modOTError.Log("{0}: DownloadSymbol - Reload the whole data failed", tSymbol.ToString)
                    DownloadSymbolInternal = False
                    GoTo lExit
                End If
            End If
            Call SaveNewHistory(tSymbol, tBars, nNumBars, False)
            bUpdateDatHistory = True
        Else
            'bUpdateDatHistory is true if full install, true if small install and no existing small history
            bUpdateDatHistory = goDBUpdates.UpdateHistory(tSymbol, tBars, nNumBars, False) AndAlso Not bSymbolCached
        End If

        'Save History to the Cache file for intraday mode
        UpdateCachedQuotes(tSymbol, tBars, nNumBars)

        UpdateCachedCorrections(tSymbol, False, tBars, nNumBars)

        'Save symbol dates information in the database file
        goDBCD.SetHistoryInfo(tSymbol, tBars, nNumBars, bCorrections, False)

        'Delete any data request for the Symbol
        goDBCD.DeleteFileRequest(tSymbol)

        'Save OneHistory file
        If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(tSymbol.sCountry, tSymbol.nType) Then
            If goOneHistoryFile IsNot Nothing AndAlso goOneHistoryFile.Exists() Then
                If bUpdateDatHistory Then
                    Dim oOHFWriter As BinaryWriter = goOneHistoryFile.BeginWrite()
                    Try
                        goOneHistoryFile.UpdateSymbolData(tSymbol, False, True, True, oOHFWriter)

                    Finally
                        goOneHistoryFile.EndWrite(oOHFWriter)
                    End Try
                Else
                    goOneHistoryFile.UpdateSymbolData(tSymbol, tBars, nNumBars, False, False, Nothing)
                End If
            End If
        End If

        DownloadSymbolInternal = True
lExit:
    End Function

    Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As DateTime, ByRef bSymbolCached As Boolean) As Boolean
        Dim sFileName As String
        Dim tBars() As TypeBar
        Dim nNumBars As Integer

        bSymbolCached = False
        If LoadCachedHistory(tSymbol, Date.MaxValue, 1, tBars, nNumBars) Then
            dEndDate = tBars(nNumBars - 1).dDate
            bSymbolCached = True
        Else
            Try
                If goDBUpdates.LoadHistory(tSymbol, DateTime.MaxValue, 1, tBars, nNumBars) Then
                    System.Array.Sort(Of TypeBar)(tBars)
                    dEndDate = tBars(nNumBars - 1).dDate
                ElseIf goDBCD.LoadHistory(tSymbol, Date.MaxValue, 1, tBars, nNumBars) Then
                    dEndDate = tBars(nNumBars - 1).dDate
                Else
                    dEndDate = Date.MinValue
                End If
            Catch ex As Exception
                sFileName = goDBUpdates.GetHistoryFileName(tSymbol)
                goDBCD.HandleDecodingException("CBatchDownload.DownloadSymbol", ex, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
                Return False
            End Try
        End If

        Return True
    End Function

    Private Function CheckConcurrentUpdate(ByRef oMutex As Threading.Mutex, ByRef bAbort As Boolean) As Boolean
        Dim dStartTime As Date = Now()
        Dim tsInterval As TimeSpan = TimeSpan.FromSeconds(180)

        oMutex = New Threading.Mutex(False, "OmniDataUpdate")
        If Not oMutex.WaitOne(1000, False) Then 'Wait for one second
            'Waited for a concurrent update for one second. Inform the user about the concurrent update process
            Log("Detected a concurrent OmniData update process. Waiting for the concurrent process to finish...")
            moFrm.SetStatusMessageMinor("OmniData is currently updating from another application. Waiting for the concurrent application to finish updating...")
            While Not oMutex.WaitOne(1000, False)
                Application.DoEvents() 'Refresh the UI and allow the user to abort the download
                If mbUserAbort Then
                    Log("Concurrent OmniData Update: Exiting->User aborted the process.")
                    Return False
                End If
                If goGlobals.gbExit Then
                    Log("Concurrent OmniData Update: Exiting->Application exit.")
                    Return False
                End If
                If tsInterval < (Date.Now - dStartTime) Then
                    Log("Concurrent OmniData Update: Wait timeout.")
                    Throw New CPriviNix(enuGardaRix.enuTimeout, "Timeout:  Concurrent OmniData update still running.")
                End If
            End While
        End If
        'No concurrent processing without interruption
        Log("Concurrent OmniData Update: The concurrent process finished.")
        Return True
    End Function

    Private Function CheckInstallSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean

        Return CheckInstallSymbolTypeV2(sCountry, nSymbolType, bUsingOmniDataFeed, bOutdated)

    End Function

    Private Function CheckInstallSymbolTypeV1(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean
        Dim frmDownload As frmDownloadInstallData
        Dim nResult As DialogResult, bDontAskAgain As Boolean
        Dim bInstallStocks As Boolean
        Dim bInstallFunds As Boolean
        Dim bDoNotAskToDowloadOptions2 As Boolean
        Dim bInstallOptionalbesV2 As Boolean
        Dim bDoNotAskToDowloadFutures As Boolean
        Dim lStocksIndexesFund As Long
        Dim lMutualFunds As Long
        Dim lOptionablesV2 As Long

        'Never install if marked to not ask
        frmDownload = New frmDownloadInstallData()

        bDoNotAskToDowloadOptions2 = CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False)
        bDoNotAskToDowloadFutures = CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False)
        If (bDoNotAskToDowloadOptions2 And nSymbolType = enuSymbolType.enuOptionsV2) OrElse (bDoNotAskToDowloadFutures And nSymbolType = enuSymbolType.enuFutures) OrElse CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) Then
            CheckInstallSymbolTypeV1 = False
            Exit Function
        End If

        goOTProcessCallback.ShowSplash(False)

        goOTProcessCallback.DownloadWEBIniFile(False)
        If nSymbolType = enuSymbolType.enuAllSymbols Then    'Ask to download and install all available history

            'Download sizes
            goMouse.Busy()
            Try
                lStocksIndexesFund = GetFileSize(GetInstallURL(True, False, False))
                lMutualFunds = GetFileSize(GetInstallURL(True, True, False))
                lOptionablesV2 = GetFileSize(GetInstallURL(False, False, True))
            Finally
                goMouse.Done()
            End Try

            'Create, load, and display the Install form; terminate on exit or cancel
            frmDownload.Initialize(bUsingOmniDataFeed, bOutdated, lStocksIndexesFund, lMutualFunds, lOptionablesV2)

            nResult = frmDownload.ShowDialog()

            CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", frmDownload.chkDontAskAgain.Checked)

            CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", frmDownload.chkDontAskAgain.Checked)



            If nResult <> DialogResult.OK OrElse frmDownload.optNo.Checked Then
                CheckInstallSymbolTypeV1 = False
                Exit Function
            End If

            'Set the download status that was definite by the user's options
            If frmDownload.optYesEverything.Checked Then
                bInstallStocks = frmDownload.chkStocksIndexesFull.Checked
                bInstallFunds = bInstallStocks
                bInstallOptionalbesV2 = frmDownload.chkOptionsFull.Checked
            Else
                bInstallStocks = frmDownload.chkStocksIndexesFull.Checked
                bInstallFunds = False
                bInstallOptionalbesV2 = frmDownload.chkOptionsFull.Checked
            End If
        Else    'Ask to download and install history only of the missing symbol type

            If nSymbolType = enuSymbolType.enuOptionsV2 Then
                nResult = frmNSMessageBox.Show(String.Format(TL("Options2 Modeling Data is {0}.") & vbNewLine & TL("Would you like to download and install it now?"), TIIf(bOutdated, TL("outdated"), TL("not installed"))), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("Options Modeling Data not Installed"), bDontAskAgain)
                CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", bDontAskAgain)
            Else
                nResult = frmNSMessageBox.Show(String.Format(TL("OmniData history for {0} is {1}.") & vbNewLine & TL("Would you like to download and install it now?"), SymbolTypeToList(nSymbolType), TIIf(bOutdated, TL("outdated"), TL("not installed"))), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("OmniData not Installed"), bDontAskAgain)
                CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", bDontAskAgain)
            End If

            If nResult <> DialogResult.Yes Then
                CheckInstallSymbolTypeV1 = False
                Exit Function
            End If

            bInstallStocks = (nSymbolType = enuSymbolType.enuStocks)
            bInstallFunds = (nSymbolType = enuSymbolType.enuMutualFunds)
            If bInstallFunds Then bInstallStocks = True
            bInstallOptionalbesV2 = (nSymbolType = enuSymbolType.enuOptionsV2)
        End If

        'Download and install the packages
        InstallHistory(sCountry, nSymbolType, bOutdated, bInstallStocks, bInstallFunds, False)
        If bInstallOptionalbesV2 Then InstallHistory(sCountry, nSymbolType, bOutdated, False, False, bInstallOptionalbesV2)

        CheckInstallSymbolTypeV1 = True

    End Function

    Private Function CheckInstallSymbolTypeV2(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean
        Dim frmDownload As frmDownloadInstallDataV2
        Dim nResult As DialogResult, bDontAskAgain As Boolean
        Dim bInstallStocks As Boolean
        Dim bInstallFunds As Boolean
        Dim bDoNotAskToDownloadOptions2 As Boolean
        Dim bInstallOptionalbesV2 As Boolean
        Dim bDoNotAskToDowloadFutures As Boolean
        Dim bFullInstall As Boolean
        Dim lStocksIndexesSmall As Long
        Dim lMutualFundsSmall As Long

        'Never install if marked to not ask
        frmDownload = New frmDownloadInstallDataV2()
        Try

        bDoNotAskToDownloadOptions2 = CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False)
        bDoNotAskToDowloadFutures = CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False)
        If (bDoNotAskToDownloadOptions2 And nSymbolType = enuSymbolType.enuOptionsV2) OrElse (bDoNotAskToDowloadFutures And nSymbolType = enuSymbolType.enuFutures) OrElse CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) Then
            Return False
        End If

        'Stop asking for the FL symbols only version to download full history if the user is already setup to download FL symbols only version
        If goGlobals.goIni IsNot Nothing Then
            If goGlobals.goIni.LoadData("OmniData", "DownloadFLSymbolsOnly", False) OrElse goGlobals.OmniDataBatchDownloadFLSymbolsOnly Then
                Return False
            End If
        End If

        goOTProcessCallback.ShowSplash(False)

        goOTProcessCallback.DownloadWEBIniFile(False)
        If nSymbolType = enuSymbolType.enuAllSymbols Then    'Ask to download and install all available history
            Dim lStocksIndexesFund As Long
            Dim lMutualFunds As Long
            Dim lOptionablesV2 As Long

            'Download sizes
            goMouse.Busy()
            Try
                lStocksIndexesFund = GetFileSize(GetInstallURL(True, False, False))
                lMutualFunds = GetFileSize(GetInstallURL(True, True, False))
                lOptionablesV2 = GetFileSize(GetInstallURL(False, False, True))
            Finally
                goMouse.Done()
            End Try

            'Create, load, and display the Install form; terminate on exit or cancel
            frmDownload.Initialize(bUsingOmniDataFeed, bOutdated, lStocksIndexesFund, lStocksIndexesSmall, lMutualFundsSmall, lMutualFunds, lOptionablesV2)

            nResult = frmDownload.ShowDialog()
            CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", frmDownload.chkDontAskAgain.Checked)
            CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", frmDownload.chkDontAskAgain.Checked)

            If nResult <> DialogResult.OK Then Return False

            'Set the install option.  May be the FL Symbols only if the user's choice.
            bFullInstall = frmDownload.optYesFull.Checked
            If frmDownload.optDownloadDataFL.Checked Then
                'Add FL symbols only option
                If goGlobals.goIni IsNot Nothing Then goGlobals.goIni.SaveData("Options", "OmniDataBatchDownloadFLSymbolsOnly", True)
                goGlobals.OmniDataBatchDownloadFLSymbolsOnly = True
                SetForPartialBatchDownload("US", nSymbolType, True)
            End If

            If bFullInstall Then
                'Set the download status that were definite by the user's options
                bInstallStocks = frmDownload.chkStocksIndexesFull.Checked
                bInstallFunds = frmDownload.chkMutualFundsFull.Checked
                bInstallOptionalbesV2 = frmDownload.chkOptionsFull.Checked
            Else
                'Don't do anything hear
                Return True
            End If

        Else    'Ask to download and install history only of the missing symbol type
            If nSymbolType = enuSymbolType.enuOptionsV2 Then
                nResult = frmNSMessageBox.Show(String.Format(TL("Options2 Modeling Data is {0}.") & vbNewLine & TL("Would you like to download and install it now?"), TIIf(bOutdated, TL("outdated"), TL("not installed"))), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("Options Modeling Data not Installed"), bDontAskAgain)
                CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", bDontAskAgain)
            Else
                nResult = frmNSMessageBox.Show(String.Format(TL("OmniData history for {0} is {1}.") & vbNewLine & TL("Would you like to download and install it now?"), SymbolTypeToList(nSymbolType), TIIf(bOutdated, TL("outdated"), TL("not installed"))), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("OmniData not Installed"), bDontAskAgain)
                CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", bDontAskAgain)
            End If

            If nResult <> DialogResult.Yes Then Return False

            IsFullHistoryInstalled(sCountry, nSymbolType)

            bInstallStocks = (nSymbolType = enuSymbolType.enuStocks)
            bInstallFunds = (nSymbolType = enuSymbolType.enuMutualFunds)
            bInstallOptionalbesV2 = (nSymbolType = enuSymbolType.enuOptionsV2)
        End If
        If bInstallFunds Then bInstallStocks = True

        'Download and install the packages
        InstallHistory(sCountry, nSymbolType, bOutdated, bInstallStocks, bInstallFunds, False)
        If bInstallOptionalbesV2 Then InstallHistory(sCountry, nSymbolType, bOutdated, False, False, bInstallOptionalbesV2)

        Return True
        Finally
            frmDownload.Dispose()
        End Try
    End Function

    Public Sub SetFLSymbolsOnly() Implements IOmniDataBatchDownload.SetFLSymbolsOnly
        CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", True)
        CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", True)
        If goGlobals.goIni IsNot Nothing Then goGlobals.goIni.SaveData("Options", "OmniDataBatchDownloadFLSymbolsOnly", True)
        goGlobals.OmniDataBatchDownloadFLSymbolsOnly = True
        SetForPartialBatchDownload("US", enuSymbolType.enuStocks, True)

    End Sub


    Private Function InstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bOutdated As Boolean, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionableV2 As Boolean) As Boolean
        Dim sPackageURL As String, sLocalPath As String

        If Not bStocks And Not bFunds And Not bOptionableV2 Then Return True

        'Get the package url from the web ini file
        sPackageURL = GetInstallURL(bStocks, bFunds, bOptionableV2)

        'Download and install the package for the current os
        If Not Directory.Exists(UserAppPath & "\Downloads\") Then Directory.CreateDirectory(UserAppPath & "\Downloads\")
        sLocalPath = UserAppPath & "\Downloads\OmniDataPackage.exe"
        Try
            'Download the package at the supplied URL
            If Not DownloadFile(TIIf(nSymbolType = enuSymbolType.enuOptionsV2, TL("Downloading Options Modeling Data..."), TL("Downloading OmniData History...")), sPackageURL, sLocalPath) Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If

            'Confirm the package download
            If Not File.Exists(sLocalPath) OrElse FileLen(sLocalPath) = 0 Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If

            'Exit Terminal
            TerminateGlobals()

            'Install the downloaded package
            Process.Start(sLocalPath, "/runfromOT /ByPassAnyProcessRunning").WaitForExit()

            'Set the history date force if applicable
            If bOutdated Then
                SetHistoryForcedDate(sCountry, bStocks, bFunds, bOptionableV2, True)
            End If

            'Set the new application path
            gsRootPath = CIni.LoadStringFromIni(gsDalrizaINI, "OmniData", "Path", String.Empty)
            If gsRootPath = String.Empty Then
                gsRootPath = msDataPath
                CIni.SaveStringToIni(gsDalrizaINI, "OmniData", "Path", gsRootPath)
            Else
                msDataPath = gsRootPath
            End If
            If msDataPath.Chars(msDataPath.Length - 1) <> "\"c Then
                msDataPath = msDataPath & "\"
            End If
            InitializeGlobals(True, mbMaintenance, True)
            Return True
        Finally
            'Delete the install package if it exists
            If File.Exists(sLocalPath) Then
                Try
                    File.Delete(sLocalPath)
                Catch ex As Exception
                    Log("Failed to delete the OmniData package file {0}: {1}", sLocalPath, ex.Message)
                End Try
            End If
        End Try
    End Function

    Private Function GetInstallURL(ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean) As String

        Dim sBatchIniPath As String = UserAppPath & "\Database\OTWeb.INI"

        If bStocks And bFunds Then
            Return CIni.LoadStringFromIni(sBatchIniPath, "OmniData", "StocksFundsFull", "")
        ElseIf bStocks Then
            Return CIni.LoadStringFromIni(sBatchIniPath, "OmniData", "StocksFull", "")
        ElseIf bOptionablesV2 Then
            Return CIni.LoadStringFromIni(sBatchIniPath, "OmniData", "OptionablesV2Full", "")
        Else
            Return ""
        End If
    End Function

    'Record the histories force dates for the specified package to force the next batch download
    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean, ByVal bFullInstall As Boolean)

        If bStocks Then SetHistoryForcedDate(sCountry, enuSymbolType.enuStocks, bFullInstall)
        If bFunds Then SetHistoryForcedDate(sCountry, enuSymbolType.enuMutualFunds, bFullInstall)
        If bOptionablesV2 Then SetHistoryForcedDate(sCountry, enuSymbolType.enuOptionsV2, bFullInstall)

    End Sub

    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullInstall As Boolean)

        Dim sHistoryForcedDate As String
        Dim sListInfoEx As String
        Dim sBatchIniPath As String = UserAppPath & "\Database\OTWeb.INI"

        sListInfoEx = SymbolTypeToListEx(nSymbolType)

        sHistoryForcedDate = CIni.LoadStringFromIni(sBatchIniPath, "OmniData", sListInfoEx & TIIf(bFullInstall, "Full", "Small") & "Force", "1/1/1970")
        CIni.SaveStringToIni(gsDalrizaINI, "OmniData", sListInfoEx & TIIf(bFullInstall, "Full", "Small") & "Force", sHistoryForcedDate)


    End Sub

    'Verify if the symbol type history database was for the latest version
    Private Function ForceInstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean
        Dim dForceDate As Date
        Dim dCurrentDate As Date
        Dim sListInfoEx As String
        Dim sBatchIniPath As String = UserAppPath & "\Database\OTWeb.INI"
        Dim sHistoryForceName As String
        Dim oData As CallaRo.ICyleZa

        sListInfoEx = SymbolTypeToListEx(nSymbolType)
        oData = New CLSNSData
        If Not oData.IsInstalled(nSymbolType, False) Then
            Return False
        End If

        goOTProcessCallback.DownloadWEBIniFile(False)

        sHistoryForceName = sListInfoEx & TIIf(bFullHistory, "Full", "Small") & "Force"

        'Verify if the last installed date is older than the current one
        dForceDate = DateStringToUS(CIni.LoadStringFromIni(gsDalrizaINI, "OmniData", sHistoryForceName, DateFormatToUS(#1/1/1900#)))

        dCurrentDate = DateStringToUS(CIni.LoadStringFromIni(sBatchIniPath, "OmniData", sHistoryForceName, DateFormatToUS(#1/1/1900#)))

        Return (dCurrentDate > dForceDate)
    End Function

    Friend Shared Function IsFullHistoryInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim oClientDB As CClientDatabase
        Dim goDB As CFileDatabase
        Dim oData As New CLSNSData
        If Not CFileDatabase.IsDatabaseInstalled(gsRootPath, sCountry, nSymbolType, True) Then
            Return False
        End If

        If goDBCD IsNot Nothing Then
            oClientDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)

            If oClientDB Is Nothing Then
                Return False
            Else
                Return oClientDB.IsFullHistoryDatabase
            End If
        Else
            goDB = New CFileDatabase(nSymbolType)
            Try
                goDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                oClientDB = goDB.GetSymbolsDatabase(sCountry, nSymbolType)

                If oClientDB Is Nothing Then
                    Return False
                Else
                    Return oClientDB.IsFullHistoryDatabase
                End If
            Finally
                goDB.Terminate()
            End Try
        End If

    End Function


    Public Function IsInstalled() As Boolean Implements IOmniDataBatchDownload.IsInstalled
        Return IsFullHistoryInstalled("US", enuSymbolType.enuStocks)
    End Function

    Public Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOmniDataBatchDownload.IsSetForPartialBatchDownload

        Dim oClientDB As CClientDatabase
        Dim goDB As CFileDatabase
        Dim oData As New CLSNSData

        If goDBCD IsNot Nothing Then
            oClientDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If oClientDB Is Nothing Then
                Return False
            Else
                Return oClientDB.IsSetForPartialBatchDownload
            End If
        Else
            goDB = New CFileDatabase(nSymbolType)
            Try
                goDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                oClientDB = goDB.GetSymbolsDatabase(sCountry, nSymbolType)
                If oClientDB Is Nothing Then
                    Return False
                Else
                    Return oClientDB.IsSetForPartialBatchDownload
                End If
            Finally
                goDB.Terminate()
            End Try
        End If

    End Function
End Class
