' Provides a value-line confluence indicator that gives the nearest levels above and below the
' close. The constructor registers its names and description through InitializeConfluence, and
' ValidParameters checks the parameters. Plot and GetEntryFilterData both call
' RunValueLineConfluence with the same parameter, colour, style and width arrays. The two calls
' differ only in the plot object and the fourth flag.
Option Strict On
Option Explicit On

Imports System.Math
Imports CallaRo

Public Class CValueLineConfluence
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeConfluence(Me, "Value Line Confluence", "VL-CONF", "Nearest confluence of recent value lines above (upper) and below (lower) the close.", "Value Line")
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Index 0 is the size, and indices 2 and 3 are lookbacks. A zero or negative value in any
        ' of them rejects the whole set; for example, 0 at index 3 gives the lookback message.
        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return (False)
        End If
        If ParameterValue(2) <= 0 Or ParameterValue(3) <= 0 Then
            sErrorDescription = "Lookback must be positive."
            Return (False)
        End If
        Return (True)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim bIsActive As Boolean
        ' Both arrays hold one element per record and are local, so Plot keeps no output after the
        ' call.
        Dim afLongIndicator(oDP.NumRec - 1) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single

        RunValueLineConfluence( _
            oDP, oIndicators, oPlot, _
            True, afLongIndicator, afShortIndicator, bIsActive, _
            mafParamValue, manLineColor, manLineStyle, manLineWidth, True _
            )

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Passes no plot object and False, and returns the helper's Boolean result.
        ' bSeperateArrays receives the flag that Plot receives in bIsActive.
        GetEntryFilterData = RunValueLineConfluence( _
            oDP, oIndicators, Nothing, _
            False, afLongIndicator, afShortIndicator, bSeperateArrays, _
            mafParamValue, manLineColor, manLineStyle, manLineWidth, True _
            )

    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return (False)
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return (False)
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return (False)
        End Get
    End Property

End Class
