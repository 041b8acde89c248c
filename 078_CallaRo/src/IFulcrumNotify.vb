' Declares a named listener that is called through FulcrumFired with the fulcrum involved.
Imports System.Runtime.InteropServices
<Guid("4555E29D-0D9E-4752-92C9-5A34919FAA39")> _
Public Interface IFulcrumNotify

  ReadOnly Property Name() As String

  Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
