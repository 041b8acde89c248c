''' <summary>
''' PROJECT_NAMESPACE equals the TelbeTor namespace the classes are declared in.
''' </summary>
Friend Module modMain


    Friend Const PROJECT_NAME As String = "Darvas Box Library"
    Friend Const PROJECT_NAME_SHORT As String = "DBox"
    Friend Const PROJECT_NAMESPACE As String = "TelbeTor"
    Friend Const LOGFILE As String = "OT.log"


End Module
