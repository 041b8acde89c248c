Option Strict On
Option Explicit On 

''' <summary>
''' Project wide constants, types, etc
''' </summary>
Public Module modMain
#Region "Constants"

    ''' <summary>
    ''' Full and short project names; the short form has no spaces.
    ''' </summary>
    Friend Const PROJECT_NAME As String = "Brokerage Utility Library"
    Friend Const PROJECT_NAME_SHORT As String = "BrokerageUtility"
    Friend Const PROJECT_NAMESPACE As String = "QuariRex" 'Used as a reference
    Friend Const PROJECT_ASSEMBLY_KEY As String = "X:\VB60\Dlls\BrokerageUtility.snk"

#End Region

End Module
