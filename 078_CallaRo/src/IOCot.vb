' Declares two COM contracts. The first describes a commodity by code, exchange and description.
' The second manages a database file named at Initialize, with Update, Terminate and read-only
' state.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("1366016E-D980-4374-9A62-540E3EC534BA")> _
Public Interface IOTCOTCommodityData
  ReadOnly Property Commodity() As String
  ReadOnly Property Exchange() As String
  ReadOnly Property Description() As String
End Interface
<System.Runtime.InteropServices.Guid("1BF72809-1A70-426F-85B1-5B89F612B05D")> _
Public Interface IOTCot
  Function Initialize(ByVal sdbFileName As String) As Boolean
  Sub Update()
  Sub Terminate()
  ReadOnly Property Initialized() As Boolean
  ReadOnly Property DBFileName() As String
  ReadOnly Property CurrentDBStamp() As String
End Interface
