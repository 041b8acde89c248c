''' <summary>
''' The fulcrums of one broker: kept in the brokerage database's [Fulcrums] table (CFulcrumData),
''' listed in the fulcrum list window, edited in the fulcrum editor, and tested on a profile's bars
''' (a fulcrum's level is the line through its two dated prices; the price crossing the level
''' beyond its cushion arms it, and trades on the side it crossed). The class was in no folder; it
''' is written for this project from IFulcrumManager's callers (the plan manager, 100's fulcrum
''' block) and the forms it opens. Drawing on the host's chart is not rebuilt.
''' </summary>
Public Class CFulcrumManager
    Implements IFulcrumManager

    Private ReadOnly moTradePlanManager As CTradePlanManager
    Private ReadOnly msBroker As String
    Private mcolFulcrums As SortedList
    Private WithEvents moList As frmFulcrumList
    Private WithEvents moEditor As frmEditFulcrum
    Private moEditing As IFulcrum
    Private mbNewFulcrum As Boolean

    Friend Sub New(ByVal oTradePlanManager As CTradePlanManager, ByVal sBroker As String)
        moTradePlanManager = oTradePlanManager
        msBroker = sBroker
    End Sub

    ''' <summary>The broker's fulcrums by ID, read from the table on first use.</summary>
    Public Function Fulcrums() As SortedList Implements IFulcrumManager.Fulcrums
        Dim colList As ArrayList = Nothing
        If mcolFulcrums Is Nothing Then
            mcolFulcrums = New SortedList
            Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
                oData.LoadFulcrums(msBroker, colList)
            End Using
            For Each oFulcrum As IFulcrum In colList
                mcolFulcrums(oFulcrum.FulcrumID) = oFulcrum
            Next
        End If
        Return mcolFulcrums
    End Function

    Public Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.FulcrumLoaded
        Return Fulcrums.ContainsKey(nFulcrumID)
    End Function

    Public Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean) As Boolean Implements IFulcrumManager.FulcrumExists
        For Each oFulcrum As IFulcrum In Fulcrums.Values
            If String.Compare(oFulcrum.Symbol, sSymbol, True) = 0 AndAlso String.Compare(oFulcrum.Country, sCountry, True) = 0 AndAlso oFulcrum.SymbolType = nSymbolType AndAlso (Not bActiveOnly OrElse oFulcrum.Active) Then Return True
        Next
        Return False
    End Function

    Public Function InitializeFulcrum() As IFulcrum Implements IFulcrumManager.InitializeFulcrum
        Dim oFulcrum As IFulcrum = New CFulcrum().Initialize
        oFulcrum.Broker = msBroker
        Return oFulcrum
    End Function

    ''' <summary>Deletes the fulcrum from the table, the list and the window.</summary>
    Public Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.DeleteFulcrum
        Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
            oData.RemoveFulcrum(nFulcrumID)
        End Using
        Fulcrums.Remove(nFulcrumID)
        If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.RemoveFulcrum(nFulcrumID)
        Return True
    End Function

    ''' <summary>Deletes all of the broker's fulcrums.</summary>
    Public Function ClearFulcrums() As Boolean Implements IFulcrumManager.ClearFulcrums
        Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
            oData.RemoveFulcrums(msBroker)
        End Using
        Fulcrums.Clear()
        If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.ClearFulcrums()
        Return True
    End Function

    ''' <summary>The fulcrum list window on the broker's fulcrums.</summary>
    Public Sub ShowFulcrumList() Implements IFulcrumManager.ShowFulcrumList
        If moList Is Nothing OrElse moList.IsDisposed Then
            moList = New frmFulcrumList
            moList.Initialize(Fulcrums, 0)
        End If
        moList.Show()
        moList.BringToFront()
    End Sub

    Private Sub moList_OnDeleteFulcrum(ByVal nFulcrumID As Integer) Handles moList.OnDeleteFulcrum
        DeleteFulcrum(nFulcrumID)
    End Sub

    Private Sub moList_OnDeleteAllFulcrums(ByVal bExpired As Boolean) Handles moList.OnDeleteAllFulcrums
        For Each oFulcrum As IFulcrum In Fulcrums.Values.Cast(Of IFulcrum).ToList
            If Not bExpired OrElse oFulcrum.State = IFulcrum.enuFulcrumState.enuExpired Then DeleteFulcrum(oFulcrum.FulcrumID)
        Next
    End Sub

    ''' <summary>Activating makes every inactive fulcrum active (and the reverse).</summary>
    Private Sub moList_OnActivateFulcrums(ByVal bActive As Boolean) Handles moList.OnActivateFulcrums
        If mcolFulcrums Is Nothing Then Exit Sub
        Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
            For Each oFulcrum As IFulcrum In mcolFulcrums.Values
                If bActive AndAlso oFulcrum.State = IFulcrum.enuFulcrumState.enuInactive Then
                    oFulcrum.State = IFulcrum.enuFulcrumState.enuActive
                ElseIf Not bActive AndAlso oFulcrum.Active Then
                    oFulcrum.State = IFulcrum.enuFulcrumState.enuInactive
                Else
                    Continue For
                End If
                oData.UpdateFulcrum(oFulcrum)
                If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.UpdateFulcrum(oFulcrum)
            Next
        End Using
    End Sub

    Private Sub moList_OnEditFulcrum(ByVal nFulcrumID As Integer) Handles moList.OnEditFulcrum
        EditFulcrum(nFulcrumID, Nothing, Nothing, "")
    End Sub

    ''' <summary>The fulcrum editor on the fulcrum (a copy; saved on submit).</summary>
    Public Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean Implements IFulcrumManager.EditFulcrum
        If Not Fulcrums.ContainsKey(nFulcrumID) Then Return False
        Return OpenEditor(CType(Fulcrums(nFulcrumID), IFulcrum).Clone, oSymbol, oDP, Nothing, sProfile, False)
    End Function

    Private Function OpenEditor(ByVal oFulcrum As IFulcrum, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph, ByVal sProfile As String, ByVal bNew As Boolean) As Boolean
        If oDP Is Nothing Then Return False
        moEditing = oFulcrum
        mbNewFulcrum = bNew
        moEditor = New frmEditFulcrum
        moEditor.Initialize(moTradePlanManager, moTradePlanManager.TemplateNames, moTradePlanManager.OrderSupport, oDP, If(oSymbol, oDP.GetSymbolObject), oFulcrum, oGraph, msBroker, oFulcrum.AccountName, 0, sProfile, bNew, oDP.NumRec - 1)
        moEditor.Show()
        Return True
    End Function

    Private Sub moEditor_OnAddFulcrum() Handles moEditor.OnAddFulcrum
        Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
            oData.AddFulcrum(moEditing)
        End Using
        Fulcrums(moEditing.FulcrumID) = moEditing
        If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.AddFulcrum(moEditing)
    End Sub

    Private Sub moEditor_OnUpdateFulcrum() Handles moEditor.OnUpdateFulcrum
        Using oData As New CFulcrumData(CDBUtils.BrokerageDBPath)
            oData.UpdateFulcrum(moEditing)
        End Using
        Fulcrums(moEditing.FulcrumID) = moEditing
        If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.UpdateFulcrum(moEditing)
    End Sub

    ''' <summary>A fulcrum drawn on the chart: the editor on a new fulcrum through its two points.</summary>
    Public Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String) Implements IFulcrumManager.AddFulcrum
        Dim oFulcrum As IFulcrum = InitializeFulcrum()
        oFulcrum.Symbol = oDP.Symbol
        oFulcrum.Country = oDP.Country
        oFulcrum.Exchange = oDP.Exchange
        oFulcrum.SymbolType = oDP.SymbolType
        oFulcrum.Periodicity = oDP.Period.Periodicity
        oFulcrum.Compression = oDP.Period.Compression
        oFulcrum.DateActivated = dCreationDate
        OpenEditor(oFulcrum, oSymbol, oDP, oGraph, sProfile, True)
    End Sub

    Public Sub BringEditorToFront() Implements IFulcrumManager.BringEditorToFront
        If moEditor IsNot Nothing AndAlso Not moEditor.IsDisposed Then moEditor.BringToFront()
    End Sub

    Public Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateFulcrum
        Return moEditor IsNot Nothing AndAlso Not moEditor.IsDisposed
    End Function

    Public Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateGraph
        Return False
    End Function

    ''' <summary>A strategy's fulcrum block: the fulcrum's settings in the editor of the plan manager's template.</summary>
    Public Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements IFulcrumManager.EditStrategyFulcrum
        Return moTradePlanManager.EditTemplate(oTemplate, nEntryType, IO.Path.GetFileNameWithoutExtension(If(sPath, "")), True, delAddParam, bBlockReadOnly)
    End Function

    ''' <summary>The level of the fulcrum's line on dCalcDate, and its cushions around it.</summary>
    Public Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean Implements IFulcrumManager.CalculateFulcrumLevels
        Dim fLevel As Single
        If Not COrderUtils.CalculateFulcrumLevel(oDP, oFulcrum.Date1, oFulcrum.Date2, oFulcrum.Price1, oFulcrum.Price2, dCalcDate, fLevel) Then Return False
        oFulcrum.FulcrumLevel = fLevel
        Dim nRec As Integer = Math.Max(COrderUtils.FindRecordByDate(oDP, dCalcDate), 0)
        oFulcrum.FulcrumUpperCushionLevel = CSng(Cushion(oFulcrum.FulcrumCushionActive, fLevel, oFulcrum.FulcrumCushion, oFulcrum.FulcrumCushionUnit, oDP, nRec, oFulcrum.ATRPeriods, True))
        oFulcrum.FulcrumLowerCushionLevel = CSng(Cushion(oFulcrum.FulcrumCushionActive, fLevel, oFulcrum.FulcrumCushion, oFulcrum.FulcrumCushionUnit, oDP, nRec, oFulcrum.ATRPeriods, False))
        oFulcrum.TradingUpperCushionLevel = CSng(Cushion(oFulcrum.TradingCushionActive, fLevel, oFulcrum.TradingCushion, oFulcrum.TradingCushionUnit, oDP, nRec, oFulcrum.ATRPeriods, True))
        oFulcrum.TradingLowerCushionLevel = CSng(Cushion(oFulcrum.TradingCushionActive, fLevel, oFulcrum.TradingCushion, oFulcrum.TradingCushionUnit, oDP, nRec, oFulcrum.ATRPeriods, False))
        Return True
    End Function

    ''' <summary>The level moved up (or down) by the cushion in its unit (percent, points, ATRs).</summary>
    Private Shared Function Cushion(ByVal bActive As Boolean, ByVal fLevel As Single, ByVal fCushion As Single, ByVal nUnit As IOrder.enuOffsetUnit, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nATRPeriods As Integer, ByVal bUp As Boolean) As Double
        Dim dOffset As Double
        If Not bActive Then Return fLevel
        Select Case nUnit
            Case IOrder.enuOffsetUnit.enuOffsetUnitPercent : dOffset = fLevel * fCushion / 100.0#
            Case IOrder.enuOffsetUnit.enuOffsetUnitATR : dOffset = fCushion * oDP.ATREx(Math.Max(nRec - 1, 0), Math.Max(nATRPeriods, 1))
            Case Else : dOffset = fCushion
        End Select
        Return If(bUp, fLevel + dOffset, fLevel - dOffset)
    End Function

    Public Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum) Implements IFulcrumManager.EstablishFulcrumLevels
        CalculateFulcrumLevels(oFulcrum, oDP, oDP.Date(nRec), nRec)
    End Sub

    ''' <summary>A long fulcrum is armed below its lower cushion, a short one above its upper cushion.</summary>
    Public Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean Implements IFulcrumManager.Armed
        If oFulcrum.ArmWithinZone Then Return fPrice >= fFulcrumLowerCushionLevel AndAlso fPrice <= fFulcrumUpperCushionLevel
        Return If(bLong, fPrice <= fFulcrumLowerCushionLevel, fPrice >= fFulcrumUpperCushionLevel)
    End Function

    ''' <summary>
    ''' The fulcrum on the bars from its activation to nCurrentRec: once armed, a bar closing (or
    ''' trading) through the trading cushion gives a buy (upward) or a sell short (downward) on the
    ''' sides it trades; no action otherwise.
    ''' </summary>
    Public Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction Implements IFulcrumManager.AnalyzeFulcrum
        Dim bArmedLong, bArmedShort As Boolean
        For nRec As Integer = Math.Max(nActivatedRec, 1) To nCurrentRec
            If Not CalculateFulcrumLevels(oFulcrum, oDP, oDP.Date(nRec), nActivatedRec) Then Return IOrder.enuOrderAction.enuNoAction
            Dim fHigh As Single = If(oFulcrum.TradeRule = IFulcrum.enuFulcrumTradeRule.enuBarClosesThruLevel, oDP.Close(nRec), oDP.High(nRec))
            Dim fLow As Single = If(oFulcrum.TradeRule = IFulcrum.enuFulcrumTradeRule.enuBarClosesThruLevel, oDP.Close(nRec), oDP.Low(nRec))
            If bArmedLong AndAlso oFulcrum.TradeCondition <> IFulcrum.enuFulcrumTradeCondition.enuShort AndAlso fHigh > oFulcrum.TradingUpperCushionLevel Then
                fOrderCushionLevel = oFulcrum.TradingUpperCushionLevel
                Return IOrder.enuOrderAction.Buy
            End If
            If bArmedShort AndAlso oFulcrum.TradeCondition <> IFulcrum.enuFulcrumTradeCondition.enuLong AndAlso fLow < oFulcrum.TradingLowerCushionLevel Then
                fOrderCushionLevel = oFulcrum.TradingLowerCushionLevel
                Return IOrder.enuOrderAction.SellShort
            End If
            bArmedLong = bArmedLong OrElse Armed(oFulcrum, oDP.Close(nRec), oFulcrum.FulcrumLowerCushionLevel, oFulcrum.FulcrumUpperCushionLevel, True)
            bArmedShort = bArmedShort OrElse Armed(oFulcrum, oDP.Close(nRec), oFulcrum.FulcrumLowerCushionLevel, oFulcrum.FulcrumUpperCushionLevel, False)
        Next
        Return IOrder.enuOrderAction.enuNoAction
    End Function

    Public Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState) Implements IFulcrumManager.FulcrumState
        For Each oFulcrum As IFulcrum In Fulcrums.Values
            If String.Compare(oFulcrum.Symbol, sSymbol, True) <> 0 OrElse oFulcrum.SymbolType <> nSymbolType OrElse (bActiveOnly AndAlso Not oFulcrum.Active) Then Continue For
            Dim tFulcrum As ITradePlan.TypeTradePlanStateFulcrum
            tFulcrum.nID = oFulcrum.FulcrumID
            tFulcrum.bArmed = oFulcrum.State = IFulcrum.enuFulcrumState.enuArmed
            tFulcrum.nArmedCondition = oFulcrum.ArmedCondition
            tFulcrum.nTradeCondition = oFulcrum.TradeCondition
            tFulcrum.fLevel = oFulcrum.FulcrumLevel
            tFulcrum.fUpperTradingLevel = oFulcrum.TradingUpperCushionLevel
            tFulcrum.fLowerTradingLevel = oFulcrum.TradingLowerCushionLevel
            tFulcrum.nPeriodicity = oFulcrum.Periodicity
            tFulcrum.nCompression = oFulcrum.Compression
            tFulcrum.dDateActivated = oFulcrum.DateActivated
            tStateInfo.AddFulcrum(tFulcrum)
            tStateInfo.bFulcrum = True
        Next
    End Sub

    Public Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IFulcrumManager.CloseEditSession
        If moEditor IsNot Nothing AndAlso Not moEditor.IsDisposed AndAlso moEditing IsNot Nothing AndAlso String.Compare(moEditing.Symbol, sSymbol, True) = 0 Then moEditor.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAnyEditSession()
        If moList IsNot Nothing AndAlso Not moList.IsDisposed Then moList.Shutdown()
    End Sub

    Public Sub CloseAnyEditSession() Implements IFulcrumManager.CloseAnyEditSession
        If moEditor IsNot Nothing AndAlso Not moEditor.IsDisposed Then moEditor.Close()
    End Sub

End Class
