' Provides a base control whose Load event runs two overridable hooks, component setup and then
' translation, with DPI auto-scaling set between them. SetControlSize makes one control take over
' another's parent, size, position, anchoring and docking.
Imports System.Runtime.InteropServices

<Guid("F8D4FA5B-99C8-46EF-BAA4-1DEC7DE6BCF5")> _
Partial Public Class ctlBase

#Region "Methods"

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overridable Sub InitializeNSComponents()
    End Sub

    Protected Overridable Sub TranslateForm()
    End Sub

    Private Sub ctlBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.InitializeNSComponents()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        TranslateForm()
    End Sub

    Public Shared Sub SetControlSize(ByVal oControl As Control, ByVal oChangeTo As Control)
        oControl.Parent = oChangeTo.Parent
        oControl.Size = oChangeTo.Size
        oControl.Location = oChangeTo.Location
        oControl.Anchor = oChangeTo.Anchor
        oControl.Dock = oChangeTo.Dock
    End Sub

    Public Sub SetControlSize(ByVal oControl As Control)
        ' The instance overload moves this control into oControl's place, not the other way round.
        SetControlSize(Me, oControl)
    End Sub

#End Region

End Class
