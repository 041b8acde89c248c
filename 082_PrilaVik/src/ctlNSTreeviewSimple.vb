''' <summary>
''' The tree of ctlNSTreeview (in no folder; written for this project from ctlNSTreeview, its only
''' user): a plain TreeView, whose scrolling, check states and symbol counts ctlNSTreeview draws.
''' </summary>
Public Class ctlNSTreeviewSimple
    Inherits System.Windows.Forms.TreeView
End Class
