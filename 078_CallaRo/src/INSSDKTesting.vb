''' <summary>
''' Declares Boolean test calls for an indicator, stop or system named by a ProgID string, plus a
''' status object that can only be set.
''' </summary>
<System.Runtime.InteropServices.Guid("D19E2454-02AB-4263-BE42-02146128DEC0")> _
Public Interface INSSDKTesting
  Function TestIndicator(ByVal sProgID As String) As Boolean
  Function TestStop(ByVal sProgID As String) As Boolean
  Function TestSystem(ByVal sProgID As String) As Boolean
	WriteOnly Property StatusObject() As IOTProcessStatus
End Interface
