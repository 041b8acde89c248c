' Defines a named measure with Short-indexed parameters and positive and negative thresholds;
' Transform reads a data object and indicator library and returns its results through fValue and
' fMaxValue.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices

<GuidAttribute("55E0FE1F-9C7C-4562-BD19-2E234780931A")>
Public Interface INSMeasure

    ReadOnly Property Name() As String

    ReadOnly Property DisplayName() As String

    Default Property Parameter(nParameter As Short) As Single

    ReadOnly Property PositiveThreshold() As Single

    ReadOnly Property NegativeThreshold() As Single

    Function Transform(oDP As INSDP, oIndicators As INSIndicatorLib, _
                        nEndRec As Integer, bCalculateMaxValue As Boolean, _
                        dLastTradeDate As Date, _
                        ByRef fValue As Single, _
                        ByRef fMaxValue As Single) As Boolean

    ''' <summary>
    ''' Dispose is declared directly rather than inherited from IDisposable, so an INSMeasure
    ''' variable cannot be used in a Using block.
    ''' </summary>
    Sub Dispose()

End Interface
