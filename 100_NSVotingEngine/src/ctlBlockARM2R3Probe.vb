' Shows the Arm2 R3 result for one record in a probe panel. TranslateForm sets the frame caption,
' and SetupVoteProbe looks up the record's signal in the signal track. It then fills the label
' from the knowledgebase output or a fallback message and loads a long, short or X icon from the
' embedded resources. In cases no branch covers, the label or picture keeps whatever it showed
' before.
Imports CallaRo.modLocalize
Imports PelviLix.modSignals
Imports PelviLix.modErrorTrap
Imports VB = Microsoft.VisualBasic
Friend Class ctlBlockARM2R3Probe
   Inherits CallaRo.ctlBase

#Region "Public Interface"
   Protected Overrides Sub TranslateForm()
		'=== translate ======================================================================================================================
		fraArm2R3.Text = TL("Arm2 R3")
	End Sub
#End Region

#Region "Public Methods"
   Friend Sub SetupVoteProbe(oDP As CallaRo.CNSDPBase, _
                             oSignals As CallaRo.CVotingSignalsBase, _
                             nRec As Integer, _
                             tARM2Output As CARM2KB.ARM2_KBOutput, _
                             nVotedSignal As enuSigSign)

      Dim oPeriod As New PelviLix.CPeriod(oDP.Periodicity, oDP.Compression)
      Dim nSignal As enuSigSign = enuSigSign.eNone
      Dim tTypeTrack As New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)

      Dim nSig As Integer
      ' Of the entries with anRec equal to nRec and a nonzero SigSign, the last one wins. The scan
      ' stops at the first anRec above nRec, so matching entries placed after it are never seen.
      For nSig = 0 To tTypeTrack.nNumSignals - 1
         If tTypeTrack.anRec(nSig) = nRec And SigSign(tTypeTrack.anSig(nSig)) <> 0 Then
            nSignal = SigSign(tTypeTrack.anSig(nSig))
         ElseIf tTypeTrack.anRec(nSig) > nRec Then
            Exit For
         End If
      Next nSig

      If tARM2Output IsNot Nothing Then
         lblArm2R3.Text = tARM2Output.skbInfo
      Else
         ' If nVotedSignal is eNone but a track signal was found, neither branch runs and the
         ' label is not changed.
         If nVotedSignal = enuSigSign.eNone And nSignal = enuSigSign.eNone Then
            lblArm2R3.Text = "No signal."
         ElseIf nVotedSignal <> 0 And nSignal = enuSigSign.eNone Then
            lblArm2R3.Text = "Unable to find a knowledgebase match."
         End If
      End If

      If nSignal = enuSigSign.eLong Then
         Dim oVotingEngineResource As New NSVotingEngineResource.VotingEngineResource
         Dim oStream As IO.Stream = oVotingEngineResource.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
         CVotingEngineLib.SetProbeImage(picARM2R3, oStream)
      ElseIf nSignal = enuSigSign.eShort Then
         Dim oVotingEngineResource As New NSVotingEngineResource.VotingEngineResource
         Dim oStream As IO.Stream = oVotingEngineResource.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
         CVotingEngineLib.SetProbeImage(picARM2R3, oStream)
      ElseIf nVotedSignal <> 0 Then
         Dim oVotingEngineResource As New NSVotingEngineResource.VotingEngineResource
         Dim oStream As IO.Stream = oVotingEngineResource.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico")
         CVotingEngineLib.SetProbeImage(picARM2R3, oStream)
      End If

   End Sub
#End Region
End Class
