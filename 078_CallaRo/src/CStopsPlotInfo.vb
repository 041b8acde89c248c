Option Strict On
Option Explicit On

''' <summary>
''' The stops that a trade plan's plot drew (one CStopPlotInfo each), for the callers that read the
''' stop levels back (100's CBlockTradePlans.PlotEx). Written for this project from its callers.
''' </summary>
Public Class CStopsPlotInfo
    Public ReadOnly Stops As New List(Of CStopPlotInfo)
End Class
