Friend Module modMain
    Friend Const PROJECT_NAME As String = "DebitMagicSuite"                     'Name of the VB project.
    ''' <summary>
    ''' Same string as the full project name.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "DebitMagicSuite"               'Name of the VB project.
    ''' <summary>
    ''' Same string as the Namespace used in every file here.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "NSDebitMagicSuite"              'Namespace for the project.

    Friend Const LOGFILE As String = "OT.log"
End Module
