' Declares an analysis service with Initialize, Terminate, and a RunAnalysis that takes two
' Boolean flags.
Imports System.Runtime.InteropServices

<Guid("1AA73417-0849-42CD-A4BB-99A5FA87B714")> _
Public Interface IDSSManager
  Sub Initialize()
  Sub Terminate()
  Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)
End Interface
