' Lists six shutdown choices, valued 0 to 5 in declared order, under a fixed COM GUID.
Imports System.Runtime.InteropServices

<Guid("FAA1DE04-E141-4E4E-B60D-F982ACCDE940")>
Public Enum enumShutdownMethod
    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum
