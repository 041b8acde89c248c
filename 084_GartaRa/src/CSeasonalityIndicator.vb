' Builds a seasonal line for futures by mapping each record's day of the year onto a seasonality
' table held by the data object. The constructor sets only the description and a single blue line;
' there are no parameters, and the timeframe, market vision and heatmap properties all return
' False. Plot and GetEntryFilterData both call the shared indSeasonality, which needs no indicator
' library. It returns False when the table is missing or when either the table or the price data
' has no records.
Option Strict Off
Option Explicit On


Imports System.IO
Imports CallaRo

Public NotInheritable Class CSeasonalityIndicator : Inherits CallaRo.CIndicatorBase

    Public Const FLT_FLOOR As Single = -1.0E+38
    Public Const FLT_CEILING As Single = 1.0E+38

    Public Sub New()
        Dim asVoteLine() As String = New String() {"Indicator"}
        Dim aclrVoteLine() As Drawing.Color = New Drawing.Color() {Drawing.Color.Blue}

        ' Basic Info
        InitializeIndicator(CallaRo.enuIndicatorType.indFUTURES)
        InitializeDescription("Seasonality (Futures)", "SEA", "")
        InitializeDisplaySettings(UBound(asVoteLine) + 1, asVoteLine, aclrVoteLine)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bIndicatorExists As Boolean

        bIndicatorExists = indSeasonality(oDP, afLongIndicator)
        If (bIndicatorExists) Then
            afShortIndicator = afLongIndicator
        End If

        bSeperateArrays = False
        Return bIndicatorExists
    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afSeasIndi() As Single
        If (indSeasonality(oDP, afSeasIndi)) Then
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afSeasIndi, manLineColor(0), manLineStyle(0), manLineWidth(0), afSeasIndi, afSeasIndi)
            oPlot.PlotFullScaleAuto(afSeasIndi, afSeasIndi)
        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shared and keeps no state, so each result depends only on the data object passed in.
    ''' </summary>
    Private Shared Function indSeasonality(ByVal oDP As CallaRo.COTDPBase, ByRef afIndicator() As Single) As Boolean

        Dim lRecCount As Integer
        Dim afGRIDData() As Single
        Dim lGRIDRecSize As Integer
        Dim i As Integer
        Dim ldtDates() As Date

        ' Check size of GRID
        If (oDP.SeasonalityData Is Nothing) Then Return (False)
        lGRIDRecSize = oDP.SeasonalityData.NumRecs
        lRecCount = oDP.NumRec

        ' Check to see if there are records in GRID file
        If (lGRIDRecSize = 0 Or lRecCount = 0) Then Return (False)

        ' Dimension the Offset Array.
        afGRIDData = oDP.SeasonalityData.Data
        ldtDates = oDP.ArrDate

        ' Sized to NumRec + 1 elements, while the loop below fills indexes 0 to NumRec - 1.
        ReDim afIndicator(oDP.NumRec)

        For i = 0 To oDP.NumRec - 1
            ' Day of year is scaled by the year's length, so the whole year spans table indexes up
            ' to lGRIDRecSize - 1. With a 365-entry table, day 183 of a non-leap year gives 183 /
            ' 365 * 364 ≈ 182.499, which CInt rounds to 182. Day 366 of a leap year lands on index
            ' 364, the last entry.
            If Date.IsLeapYear(ldtDates(i).Year) Then
                afIndicator(i) = afGRIDData(CInt(ldtDates(i).DayOfYear / 366 * (lGRIDRecSize - 1)))
            Else
                afIndicator(i) = afGRIDData(CInt(ldtDates(i).DayOfYear / 365 * (lGRIDRecSize - 1)))
            End If
        Next

        Return (True)
    End Function

End Class
