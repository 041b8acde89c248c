Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmPictures
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' The picture tiles stay Nothing until InitializeComponent below creates them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub
End Class
