' Provides a volume-at-price confluence indicator that gives the nearest levels above and below
' the close. The constructor registers its names and description through InitializeConfluence, and
' ValidParameters checks the parameters. Plot first reads the size, unit, lookback and last
' parameter into locals. It then calls RunVolumeAtPriceConfluence with the shared parameter and
' line-style arrays. GetEntryFilterData calls the same helper with no plot object and False as the
' fourth flag.
Option Strict On
Option Explicit On

Imports System.Math
Imports CallaRo

Public Class CVolumeAtPriceConfluence
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeConfluence(Me, "Volume At Price Confluence", "VAP-CONF", "Nearest confluence of recent volume-at-price levels above (upper) and below (lower) the close.", "Volume At Price")
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Index 0 must be positive, and so must both lookbacks at indices 2 and 3; any zero or
        ' negative value returns False with a message.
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

        Dim fVolPriceSize As Single
        Dim enVolPriceUnit As enuMoneyZoneUnit
        Dim nVolPriceLookback As Integer
        Dim nVolPriceFuture As Integer
        Dim bIsActive As Boolean
        Dim afLongIndicator(oDP.NumRec - 1) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single

        fVolPriceSize = ParameterValue(0)
        ' The Single parameter is converted to the unit enumeration, and CType does not check that
        ' the result is one of its members.
        enVolPriceUnit = CType(ParameterValue(1), enuMoneyZoneUnit)
        ' The future count is always read from the last parameter, whatever NumParameters is.
        nVolPriceFuture = CInt(ParameterValue(NumParameters - 1))
        ' retrieve lookback
        If oDP.Periodicity > 1 Then
            nVolPriceLookback = CInt(ParameterValue(2))
        Else
            nVolPriceLookback = CInt(ParameterValue(3))
        End If

        RunVolumeAtPriceConfluence( _
            oDP, oIndicators, oPlot, _
            True, afLongIndicator, afShortIndicator, bIsActive, _
            mafParamValue, manLineColor, manLineStyle, manLineWidth, True _
            )

        If nVolPriceFuture > 0 Then

        End If

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Returns the helper's result. bSeperateArrays receives the flag that Plot receives in
        ' bIsActive.
        GetEntryFilterData = RunVolumeAtPriceConfluence( _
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
