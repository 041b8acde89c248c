' Fills a probe panel that shows the advisor cutoff for one record. SetupVoteProbe reads the
' signal sign at the record through a period-aware track and picks the long or short vote count.
' It then builds a label describing the cutoff type, appends that count, and sets a long or short
' icon from embedded resources. TranslateForm separately localizes the frame caption through TL.
Imports CallaRo.modLocalize
Imports CallaRo.modTranslations
Imports PelviLix.modSignals
Imports NSVotingEngineResource.VotingEngineResource
Friend Class ctlBlockAdvisorFilteringProbe
    Inherits CallaRo.ctlBase

    Protected Overrides Sub TranslateForm()
        fraAdvisorCutoff.Text = TL("Advisor Cutoff")
    End Sub
    ''' <summary>
    ''' nMinAdvisor is shown only for a fixed cutoff, and nOptMethod with fMinOptAdvisor only for an
    ''' optimized one; an AI Score cutoff shows no number.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oSignals As CallaRo.CVotingSignalsBase, _
                                ByVal nRec As Integer, _
                                ByVal nOptMethod As CallaRo.enuCalculationType, _
                                ByVal nMinAdvisor As Integer, _
                                ByVal fMinOptAdvisor As Single, _
                                ByVal nCutoffType As CBlockAdvisorFiltering.enuCutoffType)
        ' The track reads signals at the data's periodicity and compression, so nRec is indexed at
        ' that period.
        Dim oPeriod As New PelviLix.CPeriod(oDP.Periodicity, oDP.Compression)
        Dim eSignalSign As enuSigSign = 0
        ' DirectCast throws if oSignals is not a CVotingSignals.
        Dim oVotingSignals As New CVotingSignals.TypeTrack(DirectCast(oSignals, CVotingSignals), oPeriod)
        eSignalSign = oVotingSignals(nRec)

        Dim nAdvisor As Integer = Integer.MinValue

        If eSignalSign = enuSigSign.Long Then
            nAdvisor = oVotingSignals.LongVote(nRec)
        ElseIf eSignalSign = enuSigSign.Short Then
            nAdvisor = oVotingSignals.ShortVote(nRec)
        Else
            ' With neither sign, the long vote is tried first and the short vote is used only when
            ' it is zero, so long 0 and short 4 gives 4.
            nAdvisor = oVotingSignals.LongVote(nRec)
            If nAdvisor = 0 Then nAdvisor = oVotingSignals.ShortVote(nRec)
        End If

        If nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuFixed Then
            ' For example, nMinAdvisor 5 gives "Fixed advisor cutoff : 5".
            lblAdvisorCutoff.Text = "Fixed advisor cutoff : " & nMinAdvisor
        ElseIf nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuAIScore Then
            lblAdvisorCutoff.Text = "AI Score cutoff"
        Else
            lblAdvisorCutoff.Text = "Optimize advisor cutoff using "
            ' Any other method leaves the name empty, giving for example "Optimize advisor cutoff
            ' using : 57.33".
            Select Case nOptMethod
                Case CallaRo.enuCalculationType.eAPR : lblAdvisorCutoff.Text &= "APR"
                Case CallaRo.enuCalculationType.eHitRate : lblAdvisorCutoff.Text &= "Hit Rate"
                Case CallaRo.enuCalculationType.eNetProfit : lblAdvisorCutoff.Text &= "Net Profit"
                Case CallaRo.enuCalculationType.eProfitPerTrade : lblAdvisorCutoff.Text &= "Profit per Trade"
            End Select
            ' The value is rounded to two places, so 57.333 shows as 57.33.
            lblAdvisorCutoff.Text &= ": " & Math.Round(fMinOptAdvisor, 2)
        End If

        If Not nAdvisor = Integer.MinValue Then
            ' The actual vote is appended to any cutoff text, so 7 gives "Fixed advisor cutoff : 5
            ' (7 Actual)".
            lblAdvisorCutoff.Text &= " (" & nAdvisor & " Actual)"
        End If

        ' With no long or short signal, the image is left as set by any earlier call.
        If eSignalSign = enuSigSign.Long Then
            Dim resources As New NSVotingEngineResource.VotingEngineResource
            ' The icon is read as a manifest resource stream from the assembly that holds
            ' VotingEngineResource and handed to SetProbeImage.
            Dim Stream As System.IO.Stream = resources.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
            CVotingEngineLib.SetProbeImage(picAdvisorCutoff, Stream)
        ElseIf eSignalSign = enuSigSign.Short Then
            Dim resources As New NSVotingEngineResource.VotingEngineResource
            Dim Stream As System.IO.Stream = resources.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
            CVotingEngineLib.SetProbeImage(picAdvisorCutoff, Stream)
        End If
    End Sub
End Class
