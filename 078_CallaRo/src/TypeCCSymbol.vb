' Declares a structure with a fixed Guid that pairs an IOTDP value with a date; the nested regions
' group nothing else.
Imports CallaRo.SystemCommon.Interfaces
Imports System.Collections
Imports System.Runtime.InteropServices

#Region "Speciality Symbols"
#Region "CollectionBase"

#Region "Speciality Symbols"
<Guid("1EC6A5FB-28A2-4B83-82AD-4EA169B68B71")>
Public Structure TypeCCSymbol
    Public dp As IOTDP
    Public fnDate As Date
End Structure


#End Region ' Speciality Symbols

#End Region ' CollectionBase

#End Region ' Speciality Symbols
