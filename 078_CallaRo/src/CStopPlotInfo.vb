Option Strict Off
Option Explicit On

''' <summary>
''' The lines a trade condition's stop draws (ITradeCondition.Plot): a name and, per line, its
''' points as record (X) and price (Y) arrays with a style index (0 is a solid stop line).
''' </summary>
Public Class CStopPlotInfo
    Public StopName As String
    Public NumLines As Integer
    Public NumPoints() As Integer
    Public StyleIndex() As Integer
    Public X()() As Single
    Public Y()() As Single
End Class
