Partial Class ctlListBoxOwnerDrawn
    Inherits CallaRo.ctlBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Clear()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lstOwnerDrawn As System.Windows.Forms.ListBox
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstOwnerDrawn = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lstOwnerDrawn
        '
        Me.lstOwnerDrawn.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstOwnerDrawn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstOwnerDrawn.IntegralHeight = False
        Me.lstOwnerDrawn.Location = New System.Drawing.Point(0, 0)
        Me.lstOwnerDrawn.Name = "lstOwnerDrawn"
        Me.lstOwnerDrawn.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstOwnerDrawn.Size = New System.Drawing.Size(150, 150)
        Me.lstOwnerDrawn.TabIndex = 0
        '
        'ctlListBoxOwnerDrawn
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lstOwnerDrawn)
        Me.Name = "ctlListBoxOwnerDrawn"
        Me.ResumeLayout(False)

    End Sub

End Class
