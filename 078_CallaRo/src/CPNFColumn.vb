Option Strict Off
Option Explicit On

''' <summary>
''' One column of a point and figure chart (CCalculationsBase.PointAndFigureData): a run of boxes
''' in one direction.
''' </summary>
Public Class CPNFColumn
    ''' <summary>Up (X) or down (O) column.</summary>
    Public nDirection As enuDirection
    ''' <summary>
    ''' The column's lowest and highest box numbers, anBox(0) and anBox(1); indexed by the
    ''' direction, anBox(nDirection) is the end the column grows to. The calculation sizes it.
    ''' </summary>
    Public anBox() As Integer
    ''' <summary>Number of boxes in the column: anBox(1) - anBox(0) + 1.</summary>
    Public nNumBoxes As Integer
    ''' <summary>Index in the box array of the column's first and last box.</summary>
    Public nFirstBoxIndex As Integer
    Public nLastBoxIndex As Integer
    ''' <summary>Bar on which the column starts.</summary>
    Public nPriceIndex As Integer
    ''' <summary>Bar on which the next column starts (one past the last bar for the last column).</summary>
    Public nPriceIndexNextCol As Integer
End Class
