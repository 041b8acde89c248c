' Uploads the edited ATM method to the server and bulk-enables or disables strategies in the
' editor. The upload handler runs gate checks in order: entitlement, then no options hedging, then
' no optimizations, then enabled strategies in both the profile and the method. It then validates
' each strategy's server requirements, with one shared StringBuilder collecting text across all
' checks before the same builder goes to the profile upload. Any failed gate exits before
' uploading. The enable and disable buttons change both the bound strategy table and the records
' of the market state selected in the market-state grid.
Imports System.IO
Imports System.Text
Imports C1.Win.C1TrueDBGrid
Imports PrilaVikStoreAPI
Imports BraveLor
Imports CallaRo
Imports PelviLix

Partial Public Class frmITSMethodEditor
    Inherits frmBase

    Private Sub cmdUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpload.Click

        ' Short selling starts allowed, and these flags go with sbBuilder into every
        ' CheckServerStrategyRequirements call in the loop below, so they are shared across all
        ' strategies.
        Dim bAllowShortSelling As Boolean = True
        Dim bNeedMaxLossDollar As Boolean
        Dim bNeedMaxLossPercent As Boolean
        Dim strError As String = String.Empty
        Dim oPredefinedShortSymbolsList As New HashSet(Of String)(System.StringComparer.CurrentCultureIgnoreCase)
        Dim oPredefinedNoShortSymbolsList As New HashSet(Of String)(System.StringComparer.CurrentCultureIgnoreCase)
        Dim bNeedOptionQuotes As Boolean
        Dim bNeedIntradayData As Boolean
        Dim bNeedAdditionalClosingData As Boolean

        Dim sbBuilder As New StringBuilder

        ' Upload is allowed by either internal authorization or an ATMUpload.Enable file in the
        ' application folder; only when both are missing is the user blocked.
        If goSecurity.AuthorizedDalrizaInternal = False AndAlso File.Exists(PelviLix.modAppUtils.AppPath & "\\ATMUpload.Enable") = False Then
            MessageBox.Show("You are not entitled to upload ATM methods to the server. Please contact customer support.", TL("Not Entitled To Upload ATM Methods"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If moMethod.HasOptionsHedging Then
            MessageBox.Show("ATM methods that are using options can't be uploaded to the server.", TL("ATM Options Hedging Not Supported"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If moMethod.HasOptimizations Then
            MessageBox.Show("ATM methods that are optimized can't be uploaded to the server.", TL("ATM Optimizations Not Supported"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'firstly, check that there exists enabled strategies in the current Profile being used by the method.
        ' otherwise gVoting_GetProfileRecommendations will crash when we call UploadProfileToOmniVest() below.
        Dim sProfileEnabledStrategies As String() = goProfile.GetEnabledStrategies()
        If sProfileEnabledStrategies.Length = 0 Then
            MessageBox.Show("No strategies are enabled in the current profile.", TL("No Strategies Enabled"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'secondly, check if the method has at least one strategy enabled for any market state. 
        ' otherwise, the uploading to server is pointless!
        Dim bHasEnabledStrategiesInMethod As Boolean = False
        For Each mktState As CITSMarketState In moMethod.MarketStates
            ' Only a user-selection state with an empty enabled list is skipped; any other
            ' strategies method counts even with no enabled strategies. For example, states [user
            ' selection with 0 enabled, another method] set the flag on the second state.
            If mktState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection AndAlso mktState.EnabledStrategies.Count = 0 Then
                Continue For
            End If
            bHasEnabledStrategiesInMethod = True
            Exit For
        Next
        If bHasEnabledStrategiesInMethod = False Then
            MessageBox.Show("No strategies are enabled in the method, across all market states.", TL("No Strategies Enabled"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Next, check each enabled strategy to make sure the symbol maps are all setup correctly
        Dim oStrategyMgr As CStrategyManager = goVote
        Dim bNewStrategy As Boolean
        For i As Integer = 0 To sProfileEnabledStrategies.Length - 1
            ' Profile strategies are checked only if the vote engine also reports them enabled.
            If goVote.IsStrategyEnabled(sProfileEnabledStrategies(i)) = False Then
                Continue For
            End If

            If oStrategyMgr.CheckServerStrategyRequirements(sProfileEnabledStrategies(i), sbBuilder, bNewStrategy,
                                                            bAllowShortSelling, bNeedMaxLossDollar, bNeedMaxLossPercent,
                                                            bNeedIntradayData, bNeedAdditionalClosingData, bNeedOptionQuotes) = False Then
                ' The first failing requirements check abandons the whole upload without showing a
                ' message here.
                Exit Sub
            End If
        Next i

        ' The strategy list comes from the method, while the requirement checks above went over
        ' the profile's enabled strategies.
        oStrategyMgr.UploadProfileToOmniVest("ATM",
                                             moMethod.Name,
                                             moMethod.GetStrategiesUsed(),
                                             Me, sbBuilder)

    End Sub

    Private Sub cmdEnableAllStrategies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnableAllStrategies.Click
        EnableStrategies(True)
    End Sub

    Private Sub cmdDisableAllStrategies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisableAllStrategies.Click
        EnableStrategies(False)
    End Sub

    Private Sub EnableStrategies(ByVal bEnabled As Boolean)
        ' First set all the strategies in the datatable which is bound...
        For Each dr As DataRow In mdtStrategies.Rows
            dr.BeginEdit()
            dr("Use") = bEnabled
            dr.EndEdit()
        Next
        ' Committing the edits leaves the bound table with no pending row changes before the grid
        ' is redrawn.
        mdtStrategies.AcceptChanges()
        tdbStrategies.Refresh()

        ' Then add into the new set of enabled strategies...
        Dim ms As CITSMarketState
        ' Only the market state on the current row of the market-state grid is updated; other
        ' market states keep their own enabled settings.
        ms = moMethod.GetMarketState(CStr(tdbMarketState.Columns("MarketState").CellValue(tdbMarketState.Row)))
        For Each sr As CITSMarketState.CStrategyRecord In ms.Strategies
            ' Records not in the profile keep their Enabled value, so for those the table's Use
            ' column and the record can disagree after this runs.
            If sr.InProfile = True Then
                sr.Enabled = bEnabled
            End If
        Next
    End Sub

End Class
