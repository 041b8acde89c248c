''' <summary>
''' Shows, in an "Arm2 R2" frame, the result of a voting probe for one record as label text and a
''' long, short or X icon. SetupVoteProbe builds the signal track for the data provider's period and
''' scans it for the sign at the requested record. It then combines that sign with the optional ARM2
''' knowledgebase output and the voted signal to choose the text and icon. When no branch applies,
''' the label or icon keeps what it showed before.
''' </summary>
Friend Class ctlBlockARM2R2Probe
    Inherits CallaRo.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    '**********************************************************************
    '* Method: SetupVoteProbe
    '*
    '* Sets up values for voting probe block details, for display purposes.
    '*
    '**********************************************************************
    Friend Overloads Sub SetupVoteProbe(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal nRec As Integer, ByVal tARM2Output As CARM2KB.ARM2_KBOutput, ByVal nVotedSignal As PelviLix.modSignals.enuSigSign)
        ' The period, built from the data provider's periodicity and compression, decides which
        ' track TypeTrack builds from the signals.
        Dim oPeriod As New PelviLix.CPeriod(oDP.Periodicity, oDP.Compression)
        Dim o As CVotingSignals.TypeTrack
        Dim anEmptyArray() As Integer = Nothing
        Dim i As Integer
        Dim nSigSign As PelviLix.modSignals.enuSigSign
        Dim rsr As NSVotingEngineResource.VotingEngineResource
        Dim stream As System.IO.Stream

        'Always initialized to zero
        nSigSign = PelviLix.modSignals.enuSigSign.N_A_Sig

        'Find stock entry
        o = New CVotingSignals.TypeTrack(oSignals, oPeriod, anEmptyArray, anEmptyArray)
        ' Each entry for the requested record with a real sign overwrites nSigSign, so the last
        ' match wins; for records 3,5,5,7 and nRec 5, the second 5 sets the sign and the loop
        ' stops at 7.
        For i = 0 To o.nNumSignals - 1
            If o.anRec(i) = nRec And PelviLix.modSignals.SigSign(o.anSig(i)) <> PelviLix.modSignals.enuSigSign.N_A_Sig Then
                nSigSign = PelviLix.modSignals.SigSign(o.anSig(i))
            ElseIf o.anRec(i) > nRec Then
                Exit For
            End If
        Next

        ' ARM2 output text takes precedence over both messages; if it is Nothing and a sign was
        ' found, the label is left unchanged.
        If tARM2Output IsNot Nothing Then
            lblArm2R2.Text = tARM2Output.skbInfo
        ElseIf nVotedSignal = PelviLix.modSignals.enuSigSign.N_A_Sig And nSigSign = PelviLix.modSignals.enuSigSign.N_A_Sig Then
            lblArm2R2.Text = "No signal."
        ElseIf nVotedSignal <> PelviLix.modSignals.enuSigSign.N_A_Sig And nSigSign = PelviLix.modSignals.enuSigSign.N_A_Sig Then
            lblArm2R2.Text = "Unable to find a knowledgebase match."
        End If
        'Set icon
        If nSigSign = PelviLix.modSignals.enuSigSign.Long_Sig Then
            rsr = New NSVotingEngineResource.VotingEngineResource()
            stream = rsr.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
            CVotingEngineLib.SetProbeImage(picArm2R2, stream)
        ElseIf nSigSign = PelviLix.modSignals.enuSigSign.Short_Sig Then
            rsr = New NSVotingEngineResource.VotingEngineResource()
            stream = rsr.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
            CVotingEngineLib.SetProbeImage(picArm2R2, stream)
        ElseIf nVotedSignal <> PelviLix.modSignals.enuSigSign.N_A_Sig Then
            rsr = New NSVotingEngineResource.VotingEngineResource()
            stream = rsr.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico")
            CVotingEngineLib.SetProbeImage(picArm2R2, stream)
        End If
    End Sub

    '**********************************************************************
    '* Method: TranslateForm
    '*
    '* This method performs control language translations
    '*
    '**********************************************************************
    Protected Overrides Sub TranslateForm()

        fraArm2R2.Text = CallaRo.TL("Arm2 R2")

    End Sub

End Class
