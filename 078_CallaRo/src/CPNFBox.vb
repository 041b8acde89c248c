Option Strict Off
Option Explicit On

''' <summary>
''' One box of a point and figure chart (CCalculationsBase.PointAndFigureData), in the order the
''' boxes were filled.
''' </summary>
Public Class CPNFBox
    ''' <summary>Box number on the chart's price scale, and its price.</summary>
    Public nBox As Integer
    Public fBoxPrice As Single
    ''' <summary>Index of the column the box belongs to.</summary>
    Public nColumn As Integer
    ''' <summary>Position of the box within its column, from 1.</summary>
    Public nBoxColIndex As Integer
    ''' <summary>Direction of the box's column.</summary>
    Public nDirection As enuDirection
    ''' <summary>Bar on which price reached the box.</summary>
    Public nPriceIndex As Integer
    ''' <summary>Bar on which price reached the next box (one past the last bar for the last box).</summary>
    Public nPriceIndexNextBox As Integer
    ''' <summary>True where the next box was reached on the same bar, so no bar closes in this box.</summary>
    Public bIsEmpty As Boolean
End Class
