' Dialog for advisor filter settings that hosts ctlAdvisorFiltering1 and passes all of its work to
' that control. Initialize loads six settings into the control: the minimum advisor count, the
' cutoff type, two stop objects, the reversing-signals flag and the optimize-by calculation type.
' GetValues reads those settings back out. OK closes with DialogResult.OK only once the control's
' ValidateInput succeeds, while Cancel closes without setting a result.
Option Strict Off
Option Explicit On

Friend Class frmBlockAdvisorFiltering
    Inherits CallaRo.frmBase

#Region "Form Initialization"

    Protected Overrides Sub InitializeNSComponents()
        ctlAdvisorFiltering1.SetControlSize(lblctlAdvisorFiltering1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = CallaRo.modLocalize.TL("Advisor Filter Settings")

        Me.cmdOK.Text = CallaRo.modLocalize.TL("&OK")
        Me.cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")


        Me.ToolTip1.SetToolTip(Me.cmdOK, CallaRo.modLocalize.TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, CallaRo.modLocalize.TL("Cancel any changes made."))
    End Sub

#End Region

#Region "Form Events"
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
#End Region

#Region "Form Public Methods"
    Public Sub Initialize(ByVal nMinAdvisor As Integer, ByVal nCutoffType As CBlockAdvisorFiltering.enuCutoffType, ByVal oStopNBar As CallaRo.CStopBase, ByVal oStopNPP As CallaRo.CStopBase, ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As CallaRo.enuCalculationType)
        ' The control's Initialize takes a seventh argument, which this dialog always passes as
        ' Nothing.
        ctlAdvisorFiltering1.Initialize(nMinAdvisor, nCutoffType, oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, Nothing)
    End Sub
    ''' <summary>
    ''' The four ByRef parameters are written back to the caller. The two stop objects are passed as
    ''' ByVal references, so the caller's variables keep pointing at the same objects.
    ''' </summary>
    Public Sub GetValues(ByRef nMinAdvisor As Integer, ByRef nCutoffType As CBlockAdvisorFiltering.enuCutoffType, ByVal oStopNBar As CallaRo.CStopBase, ByVal oStopNPP As CallaRo.CStopBase, ByRef bReversingSignals As Boolean, ByRef nOptimizeBy As CallaRo.enuCalculationType)
        ctlAdvisorFiltering1.GetValues(nMinAdvisor, nCutoffType, oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)
    End Sub

#End Region

#Region "Form Private Methods"
    Private Function ValidateInput() As Boolean
        ValidateInput = ctlAdvisorFiltering1.ValidateInput()
    End Function
#End Region
End Class
