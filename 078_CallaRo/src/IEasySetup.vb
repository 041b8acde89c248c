' Declares a named setup made of columns, which TryGetColumn fetches by ordinal while reporting by
' Boolean whether one came back.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("2CC5FA3F-F01F-43DB-ADDE-998DE1F3B833")> _
Public Interface IEasySetup
  ReadOnly Property Name() As String
  ReadOnly Property Columns() As IList(Of IEasySetupColumn)
  Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
End Interface
