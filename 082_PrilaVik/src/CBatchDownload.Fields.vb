' Written for this project from the callers in the other CBatchDownload files and frmBatchDownload: the
' batch download's state (what DownloadBatch was asked for, the active download, the history
' update's thread and stage), the transfer and history-update states, the delegate of its
' DownloadStatus event, and the fields of its nested state classes.
Partial Public Class CBatchDownload

    ' The INI section of the proxy settings (OmniData.INI)
    Private Const INISECTIONPROXY As String = "Proxy"

    ' What DownloadBatch was asked for, per symbol type
    Private manSymbolType() As enuSymbolType
    Private mnNumSymbolTypes As Integer
    Private mnNumSymbolTypesInstalled As Integer
    Private madLastCompleteDate() As Date
    Private madLastUpdatedDate() As Date
    Private madFundamentalsDate() As Date
    Private madFundamentalsLastUpdated() As Date
    Private madFundamentalsHistoryLastUpdated() As Date
    Private maoSubscriptions() As CSubscriptionCollection
    Private mbSilent As Boolean

    ' The download in progress and the history update that follows it
    Private moActiveDownload As CASyncStateDownloadDalriza
    Private moUpdateHistState As CASyncStateHistUpdate
    Private moUpdateHistThread As CThread
    Private mnCurProcess As Integer
    Private Delegate Sub DelegateAbortCloseForm()
    Private mdelAbortCloseForm As DelegateAbortCloseForm

    ' What the history update changed
    Private mbSymbolsDBUpdated As Boolean
    Private mbListsUpdated As Boolean
    Private mbFieldsUpdated As Boolean
    Private mbFundamentalsUpdated As Boolean
    Private mbSubscriptionsUpdated As Boolean

    ''' <summary>The state of a package transfer, kept by the progress form (frmBatchDownload.Status)</summary>
    Public Enum enuTransferStatus
        enuDone
    End Enum

    ''' <summary>The stage of a history update, shown on the progress form's minor status line</summary>
    Public Enum enuHistoryUpdateStatus
        enuMessage
        enuComplete
        enuCancelled
        enuError
    End Enum

    Public Delegate Sub DownloadStatusEventHandler(ByVal nStatus As enuDownloadStatus, ByVal sMessage As String)


    Partial Private Class CASyncStateDownloadDalriza
        Friend mnSymbolType As enuSymbolType
        Friend mdProgressFraction As Double
        Friend mnProgressInitial As Integer
        Private moGateConn As CGatewayConn
        Private moDistrConn As CDistributionConn
        Private mnStatus As enuTransferStatus
        Private moResult As CDistributionConn.CDownloadQuoteFilesResult
        Private msDownloadPath As String = ""
    End Class

    Partial Private Class CASyncStateHistUpdate
        Private mnSymbolType As enuSymbolType
        Private mbData As Boolean
        Private mdProgressFraction As Double
        Private mdUpdateDate As Date
    End Class

    ' The progress of a file download (WebClient's progress and completion events)
    Partial Private Class CDownloadStatus
        Public Complete As Boolean
        Public Canceled As Boolean
        Public BytesReceived As Long
        Public TotalBytesToReceive As Long
        Public ProgressPercentage As Integer
    End Class

End Class
