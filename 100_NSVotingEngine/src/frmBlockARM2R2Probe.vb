' Plain Windows Forms form that declares no members of its own.
Option Strict Off
Option Explicit On


Friend Class frmBlockARM2R2Probe
    Inherits System.Windows.Forms.Form
End Class
