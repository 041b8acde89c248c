' Constructor stores this instance in goSecurity, seeds Randomize, and builds msPath under common
' application data.
Partial Public Class CSecurity

    Public Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler

    Public Sub New()
    MyBase.New()
    Dim oUtil As New PelviLix.CUtility
    goSecurity = Me
    Randomize()
    msPath = oUtil.GetDirectoryCommonApplicationData() & "\NS.lfi"
    End Sub

End Class
