' Contract exposing a single read-only Commodity string.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("4F2593F7-D56B-4B35-8CC5-918BC24ADB91")>
Public Interface IOTSeasonalityData
    ReadOnly Property Commodity As String

End Interface
