''' <summary>
''' Holds the project name constants for RTM7, its namespace and the name of its log file.
''' </summary>
Friend Module modMain

#Region "Constants"

#Region "   Project Constants"
    Friend Const PROJECT_NAME As String = "RTM7"
    Friend Const PROJECT_NAME_SHORT As String = "RTM7"
    Friend Const PROJECT_NAMESPACE As String = "NSRTM7"
    Friend Const LOGFILE As String = "OT.log"
#End Region

#End Region

#Region "Types"

#End Region

End Module
