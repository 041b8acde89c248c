' Handles part of a batch-download object: it marks symbol databases for a partial batch download,
' fetches one file over HTTP behind a progress form, and holds small helpers and async state
' classes. SetForPartialBatchDownload opens each symbol database, either through the shared goDBCD
' or through a temporary CFileDatabase, and resets its dates when the flag changes. DownloadFile
' starts an asynchronous download and polls a CDownloadStatus object. DownloadProgress and
' DownloadComplete fill that object through the event's UserState. The loop in DownloadFile reads
' that shared object until it reports completion or cancellation, or until mbUserAbort is true.
Option Strict Off
Option Explicit On

Imports PelviLix.modUtilityMain
Imports System.Xml.XPath
Imports System.Threading
Imports System.Net
Imports System.Windows.Forms
Imports System.IO
Imports CallaRo
Imports CallaRo.modOTError
Imports CallaRo.modFunctions
Imports NSOTDataClass.modOTDataClass
Imports NSDAOClass.modDAOClass
Imports PelviLix
Imports VeltaDor
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports CallaRo.modUtilityMain
Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload

    Public Sub SetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bSet As Boolean)
        Dim oFileDB As CFileDatabase
        Dim oSymbolsDB As CClientDatabase
        Dim sOriginalSymbolFileName As String
        ' Holds the symbol types to process. It starts with one slot, which is enough for a single
        ' type.
        Dim anST() As enuSymbolType = New enuSymbolType(0) {}

        Try
            ' enuSymbolTypeAll is expanded into two passes, one for stocks and one for mutual
            ' funds, so the loop below never sees the All value itself.
            If nSymbolType = enuSymbolType.enuSymbolTypeAll Then
                ReDim anST(1)
                anST(0) = enuSymbolType.enuSymbolTypeStock
                anST(1) = enuSymbolType.enuSymbolTypeMutualFund
            Else
                anST(0) = nSymbolType
            End If
            For nSymTypeIndex As Integer = 0 To anST.Length - 1
                ' When the shared database object exists it supplies the symbols database.
                ' Otherwise a fresh CFileDatabase is built for each type, and the one from the
                ' previous pass is terminated first so only one stays open.
                If goDBCD IsNot Nothing Then
                    oSymbolsDB = goDBCD.GetSymbolsDatabase(sCountry, anST(nSymTypeIndex))
                Else
                    If oFileDB IsNot Nothing Then oFileDB.Terminate()
                    oFileDB = New CFileDatabase(anST(nSymTypeIndex))
                    oFileDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                    oSymbolsDB = oFileDB.GetSymbolsDatabase(sCountry, anST(nSymTypeIndex))
                End If
                If oSymbolsDB IsNot Nothing Then
                    ' Work happens only when the flag actually changes, so calling again with the
                    ' same value leaves the dates and files alone.
                    If oSymbolsDB.IsSetForPartialBatchDownload <> bSet Then
                        oSymbolsDB.IsSetForPartialBatchDownload = bSet
                        ' The current database file is copied to its "original" name only when no
                        ' such file exists yet. A second switch therefore keeps the first
                        ' snapshot.
                        sOriginalSymbolFileName = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, sCountry, anST(nSymTypeIndex), CFileDatabase.enuDatabaseType.enuOriginal)
                        If Not File.Exists(sOriginalSymbolFileName) Then
                            File.Copy(oSymbolsDB.DBPath, sOriginalSymbolFileName)
                        End If
                        ' Without a trade-period manager, plain calendar dates are used: updated
                        ' today, complete yesterday. With one, the EOD trade-period rules pick the
                        ' trade date for now and the previous trade date.
                        If goTradePeriodMgr Is Nothing Then
                            oSymbolsDB.LastUpdatedDate = Now.Date
                            oSymbolsDB.LastCompleteDate = Now.Date.AddDays(-1)
                        Else
                            oSymbolsDB.LastUpdatedDate = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodicityEOD, 1).MakeTradeDate(Date.Now)
                            oSymbolsDB.LastCompleteDate = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodicityEOD, 1).PrevTradeDate(Date.Now)
                        End If
                        ' The history date is aligned to the complete date, and the history update
                        ' stamp gets the full current time, not just the date.
                        oSymbolsDB.LastHistDate = oSymbolsDB.LastCompleteDate
                        oSymbolsDB.LastHistUpdateDate = Now
                        oSymbolsDB.JustSetForPartialDownload = True
                    End If
                End If
            Next
        Finally
            ' Runs even when an exception escapes the loop, so the last CFileDatabase opened here
            ' is terminated.
            If oFileDB IsNot Nothing Then oFileDB.Terminate()
        End Try

    End Sub
    '*************************************************************************************************
    '* Download file 
    '*************************************************************************************************
    Private Function DownloadFile(ByVal sTitle As String, ByVal sURL As String, ByVal sLocalFile As String) As Boolean
        Dim oInet As New PelviLix.CInet(30000, False)      '30 seconds timeout
        Dim oDownloadStatus As New CDownloadStatus
        Dim oFrm As New frmBatchDownload()
        Dim oDownloader As WebClient

        ' Cleared before the form appears, so a stale abort from an earlier download cannot end
        ' this one at once.
        mbUserAbort = False
        ' The form is made a child of the application window and centered on it. The abort routine
        ' is handed to the form as its handler.
        SetParent(oFrm.Handle, gnAppWindow)
        oFrm.Initialize(sTitle, AddressOf AbortDownloadDalriza)
        CenterWindow(oFrm.Handle, gnAppWindow, True)
        oFrm.ProgressFileEnabled = False
        oFrm.Show()
        Try
            ' oDownloadStatus is passed as the user state, so both callbacks write into the same
            ' object that the loop below reads.
            oDownloader = oInet.FileDownloadAsync(sURL, sLocalFile, oDownloadStatus, AddressOf DownloadProgress, AddressOf DownloadComplete)
            ' A busy-wait loop: Sleep(1) yields the CPU and DoEvents keeps the form painting and
            ' its buttons responsive while the download runs.
            While Not oDownloadStatus.Complete And Not oDownloadStatus.Canceled And Not mbUserAbort
                ' Integer division gives whole kilobytes. For example, 1,536,000 bytes shows as
                ' 1500 KBytes.
                oFrm.SetStatusMessage(String.Format("Downloading {0} of {1} KBytes...", oDownloadStatus.BytesReceived \ 1024, oDownloadStatus.TotalBytesToReceive \ 1024))
                oFrm.SetProgressOverall(oDownloadStatus.ProgressPercentage)
                Thread.Sleep(1)
                Application.DoEvents()
            End While
        Finally
            oFrm.Dispose()
            If oDownloader IsNot Nothing Then
                ' Cancelling before disposal stops a transfer that is still running when the loop
                ' ended because of a user abort.
                oDownloader.CancelAsync()
                oDownloader.Dispose()
            End If
            oInet.Dispose()
        End Try
        ' False when the user aborted or the download failed or was canceled.
        Return Not mbUserAbort AndAlso Not oDownloadStatus.Canceled

    End Function
    '*************************************************************************************************
    '* Download file - callback function to track progress. UserState is an CDownloadStatus object. 
    '*************************************************************************************************
    Private Sub DownloadProgress(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        Dim oDownloadStatus As CDownloadStatus

        ' The cast relies on FileDownloadAsync having passed the CDownloadStatus as UserState. Any
        ' other state object would fail here.
        oDownloadStatus = CType(e.UserState, CDownloadStatus)
        oDownloadStatus.BytesReceived = e.BytesReceived
        oDownloadStatus.TotalBytesToReceive = e.TotalBytesToReceive
        oDownloadStatus.ProgressPercentage = e.ProgressPercentage
    End Sub
    '*************************************************************************************************
    '* Download file - callback function when done or canceled.  UserState is an CDownloadStatus object.
    '*************************************************************************************************
    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim oDownloadStatus As CDownloadStatus
        oDownloadStatus = CType(e.UserState, CDownloadStatus)
        ' Complete is set on success, error and cancellation alike, so the polling loop always
        ' ends. Canceled marks an error or a cancellation.
        oDownloadStatus.Complete = True
        oDownloadStatus.Canceled = e.Cancelled OrElse e.Error IsNot Nothing
    End Sub
    Partial Private Class CDownloadStatus
    End Class
#If False Then ' A repeat of CBatchDownload.QuotesAndStatus.vb's CMultiBars, which is built (see README)
    Partial Private Class CMultiBars
        ''' <summary>
        ''' The initial array holds nCapacity bars. mnCapacity is kept as the growth step for
        ''' AddBar.
        ''' </summary>
        Public Sub New(ByVal tSymbol As TypeSymbol, ByVal nCapacity As Integer)
            mtSymbol = tSymbol
            mnCapacity = nCapacity
            mnNumBars = 0
            ReDim matBars(nCapacity - 1)
        End Sub
        Public ReadOnly Property Symbol() As TypeSymbol
            Get
                Return Me.mtSymbol
            End Get
        End Property
        Public ReadOnly Property NumBars() As Integer
            Get
                Return Me.mnNumBars
            End Get
        End Property

        Public ReadOnly Property Bars() As TypeBar()
            Get
                Return Me.matBars
            End Get
        End Property

        Public Sub AddBar(ByVal tBar As TypeBar, ByVal bSort As Boolean)
            ' When the array is full it grows by the capacity. With capacity 10, adding the 11th
            ' bar resizes to upper bound 20, which is 21 slots.
            If mnNumBars >= matBars.Length Then
                ReDim Preserve matBars(mnNumBars + mnCapacity)
            End If
            matBars(mnNumBars) = tBar
            mnNumBars += 1
            If bSort AndAlso mnNumBars > 0 Then
                Array.Sort(matBars, 0, mnNumBars)
            End If
        End Sub

    End Class
#End If

    Partial Private Class CASyncStateDownloadDalriza
        Inherits CNSAsyncResult
        ''' <summary>
        ''' Keeps the connections and progress settings for one asynchronous download step. The
        ''' status starts as enuDone until a caller sets it.
        ''' </summary>
        Public Sub New(ByVal nSymbolType As enuSymbolType, _
               ByVal oGateConn As CGatewayConn, _
               ByVal oDistrConn As CDistributionConn, _
               ByVal dProgressFraction As Double, _
               ByVal nProgressInitial As Integer, _
               ByVal oCallback As AsyncCallback, ByVal oState As Object)

            MyBase.New(oState, oCallback)
            mnSymbolType = nSymbolType
            moGateConn = oGateConn
            moDistrConn = oDistrConn
            mnStatus = enuTransferStatus.enuDone
            mdProgressFraction = dProgressFraction
            mnProgressInitial = nProgressInitial
        End Sub
        ''' <summary>
        ''' Only drops the reference to the download result. The connections are left to their
        ''' owners.
        ''' </summary>
        Public Sub Dispose()
            moResult = Nothing
        End Sub
        Public Property Result() As CDistributionConn.CDownloadQuoteFilesResult
            Get
                Return moResult
            End Get
            Set(ByVal value As CDistributionConn.CDownloadQuoteFilesResult)
                moResult = value
            End Set
        End Property
        Public Property Status() As enuTransferStatus
            Get
                Return mnStatus
            End Get
            Set(ByVal value As enuTransferStatus)
                mnStatus = value
            End Set
        End Property
        Public ReadOnly Property DownloadPath() As String
            Get
                Return msDownloadPath
            End Get
        End Property
        Public ReadOnly Property GateConn() As CGatewayConn
            Get
                Return moGateConn
            End Get
        End Property
        Public ReadOnly Property DistrConn() As CDistributionConn
            Get
                Return moDistrConn
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Returns -1 instead of throwing when the remote size cannot be read, and logs the URL and
    ''' message. Callers must treat a negative value as unknown.
    ''' </summary>
    Private Function GetFileSize(ByVal sURL As String) As Long
        Try
            Return CInet.RemoteFileSize(sURL, 5)
        Catch ex As Exception
            Log("CInet.RemoteFileSize for " & sURL & " failed: " & ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' When the options module is authorized, enuSymbolTypeMutualFundPlusOptions is inserted right
    ''' after the first stock entry, and the count rises by one. Without a stock entry nothing
    ''' changes.
    ''' </summary>
    Private Sub AdjustSymbolTypes(ByRef anSymbolType() As enuSymbolType, ByRef nNumSymbolTypes As Integer)
        'on entry, the args are what we set for number of daily updates (1 or 2).
        'THis procedure will ADD a number not to exceed 2 ( size of the array).
        If goSecurity.AuthorizedOptionsModule2 Then
            'for systems that have Options, we must download quotes from the Distributor for the options
            'underlying symbol.
            For nIndex As Integer = 0 To nNumSymbolTypes - 1
                If anSymbolType(nIndex) = enuSymbolType.enuSymbolTypeStock Then
                    ' Example: {Stock, MutualFund} with a count of 2. The array grows to three
                    ' slots, MutualFund is shifted to slot 2, and slot 1 gets the options type.
                    ' The result is {Stock, MutualFundPlusOptions, MutualFund} with a count of 3.
                    ReDim Preserve anSymbolType(nNumSymbolTypes)
                    ' Shifts the entries after nIndex one place right to free slot nIndex+1. The
                    ' count nNumSymbolTypes-nIndex-1 moves only the valid entries.
                    Array.Copy(anSymbolType, nIndex + 1, anSymbolType, nIndex + 2, nNumSymbolTypes - nIndex - 1)
                    anSymbolType(nIndex + 1) = enuSymbolType.enuSymbolTypeMutualFundPlusOptions
                    nNumSymbolTypes += 1
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The second dot-separated part is taken as the subscription. For example, "svc.gold.xml"
    ''' gives "gold", while "svc.xml" or a name with no dot gives the default.
    ''' </summary>
    Private Function ParseSubscriptionName(ByVal sFileName As String, ByVal sDefaultSubscription As String) As String
        ' returns the subscription name embedded in the services file
        Dim sParts() As String
        sParts = sFileName.Split("."c)
        If sParts.Length <= 2 Then      'not subscribed
            Return sDefaultSubscription
        Else
            Return sParts(1)
        End If
    End Function
    ''' <summary>
    ''' enuSymbolTypeAll is accepted because SetForPartialBatchDownload turns it into stocks plus
    ''' mutual funds.
    ''' </summary>
    Private Function AllowPartialBatchDownload(ByVal nSymbolType As enuSymbolType) As Boolean
        'for now, only stocks/mutual funds can be set for a partial batch download.
        Return nSymbolType = enuSymbolType.enuSymbolTypeAll _
               OrElse nSymbolType = enuSymbolType.enuSymbolTypeStock _
               OrElse nSymbolType = enuSymbolType.enuSymbolTypeMutualFund
    End Function
    Private Sub AddSymbolHistoryRequestsforProfile(ByVal sCountry As String, _
                                        ByVal nSymbolType As enuSymbolType, _
                                        ByRef colSymbols As Specialized.StringCollection)


    End Sub

    Partial Private Class CASyncStateHistUpdate
        Inherits CNSAsyncResult
        ''' <summary>
        ''' Carries the symbol type, data flag, progress share and update date for one history
        ''' update. All of them are fixed at construction and exposed read-only.
        ''' </summary>
        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, _
                       ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, _
                       ByVal dProgressFraction As Double, ByVal dUpdateDate As Date)

            MyBase.New(oState, oCallback)
            mnSymbolType = nSymbolType
            mbData = bData
            mdProgressFraction = dProgressFraction
            mdUpdateDate = dUpdateDate
        End Sub
        Public ReadOnly Property SymbolType() As enuSymbolType
            Get
                Return mnSymbolType
            End Get
        End Property
        Public ReadOnly Property Data() As Boolean
            Get
                Return mbData
            End Get
        End Property
        Public ReadOnly Property ProgressFraction() As Double
            Get
                Return mdProgressFraction
            End Get
        End Property
        Public ReadOnly Property UpdateDate() As Date
            Get
                Return mdUpdateDate
            End Get
        End Property
        Public Sub Dispose()

        End Sub
    End Class


End Class
