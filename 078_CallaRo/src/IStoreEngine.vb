''' <summary>
''' Declares only a parameterless Initialize and Terminate pair for implementers.
''' </summary>
Public Interface IStoreEngine
    Sub Initialize()
    Sub Terminate()
End Interface
