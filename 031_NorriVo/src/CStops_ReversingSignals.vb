' Registers a stop that adds no exit level and draws nothing. The constructor sets the description
' and picture, and registers no display lines. CalculateExit returns at once, leaving tExitInfo,
' including bActive and nExitBar, exactly as the caller passed it. Plot also returns at once.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.modLocalize

Public Class CStops_ReversingSignals
    Inherits CStopBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        Dim picBmp As System.Drawing.Bitmap

        sDescription = TL("Signals an exit when a trade in the opposite direction is signaled.")

        ' This overload takes no term argument, unlike the pivot stops.
        MyBase.InitializeStop(False, True, _
            enuPriceUnit.ATR, _
            False, _
            False, _
            False, _
            enuEntryCalcOptions.Touch, _
            False)

        MyBase.InitializeDescription("Reversing Signals", "Reversing Signals", sDescription, "RS")
        picBmp = modStops.gofrmPictures.picReversingSignals.Image
        ' Zero display lines, so no colors, styles or widths are needed.
        MyBase.InitializeDisplaySettings(0, Nothing, Nothing, Nothing, Nothing, picBmp)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' The summary is fixed because there are no parameters to report.
            Return "Reversing Signals Exit."
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As TypeExitInfo)

        ' this class doesn't impose an exit; the exit is triggered by a reversing signal
        Exit Sub

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)

        ' no plotting here
        Exit Sub

    End Sub

End Class
