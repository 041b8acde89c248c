' Lets INSAnalyzeNotify receivers register and unregister. The manager itself is disposable, so
' its owner should call Dispose.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Runtime.InteropServices

<Guid("029BAFF3-9FF2-4E43-BB82-176A1B2DAD7C")> _
Public Interface IAnalyzeManager
    Inherits IDisposable


    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
