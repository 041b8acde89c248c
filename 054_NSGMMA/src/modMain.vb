''' <summary>
''' Defines the project's name, short name, namespace and log file name as constants.
''' </summary>
Friend Module modMain
#Region "Constants"
    Friend Const PROJECT_NAME As String = "Guppy Library"
    Friend Const PROJECT_NAME_SHORT As String = "GMMA"
    Friend Const PROJECT_NAMESPACE As String = "NSGMMA"
    Friend Const LOGFILE As String = "OT.log"
#End Region
End Module
