''' <summary>
''' Form whose only code runs the designer's InitializeComponent in its constructor.
''' </summary>
Friend Class FrmBlockConfirmationProbe

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
