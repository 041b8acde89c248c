''' <summary>
''' The constructor does nothing but call InitializeComponent.
''' </summary>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
<Global.System.Runtime.InteropServices.Guid("CACA8330-5F3E-40AC-9A44-638269695609")> _
Public Class ctlThreadSynch

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
