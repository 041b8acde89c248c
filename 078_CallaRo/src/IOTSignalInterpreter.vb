Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTSignalInterpreter: Verboe the content of trade plans
''' </summary>
''' <remarks></remarks>
<Guid("018D220B-14C2-4B88-AF02-61C517B36BB7")>
Public Interface IOTSignalInterpreter
    ''' <summary>
    ''' A parameterised read-only property that gives one description per list type.
    ''' </summary>
    ReadOnly Property Description(ByVal nListType As enumTradingLists) As String
End Interface
