Imports System.Drawing.Drawing2D

''' <summary>
''' Class to set TLP DoubleBuffered
''' TLP that use others controls (Text, Format, Images ... with color binds) must be set DoubleBuffered to avoid flickering
''' To double Buffered a TLP you need set "CtlTLP and his children items", but the TLP has his paintings events deactivate,
''' The following Class CTLPDoubleBuffered actives by default this events.
''' </summary>
''' <remarks></remarks>
Public Class CTLPDoubleBuffered
    Inherits TableLayoutPanel
    Public Sub New()
        MyBase.New()
        Me.CellBorderStyle = TableLayoutPanelCellBorderStyle.None
        ' AllPaintingInWmPaint with OptimizedDoubleBuffer paints the panel in one buffered pass
        ' and skips the separate background erase, which removes flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    End Sub
End Class
