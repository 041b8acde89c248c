Option Strict Off
Option Explicit On

Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports CallaRo

''' <summary>
''' Stand-in for the platform shell's data feed: a symbol's real-time data object (078's IOTRTData),
''' written for this project. Its history is the symbol's bars as the start's data-profile manager
''' (CallaRo.modMain.goIOTDPMgr, the bar files) gives them; its quotes are those of the last bar
''' the feed replayed (Tick), each of which it hands to the notifies that asked for the symbol, as
''' ticks. It answers the members that the brokerage engine (079) calls; any other member throws.
''' </summary>
Public Class CRTData
    Inherits RealProxy

    Public ReadOnly Symbol As String
    Public ReadOnly Country As String
    Public ReadOnly Exchange As String
    Public ReadOnly SymbolType As enuSymbolType

    Private ReadOnly moNotifies As New List(Of IOTDataNotify)
    Private mdDate As Date, mfOpen As Single, mfHigh As Single, mfLow As Single, mfClose As Single, mfVolume As Single, mfPrevClose As Single

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        MyBase.New(GetType(IOTRTData))
        Symbol = sSymbol : Country = sCountry : Exchange = sExchange : SymbolType = nSymbolType
    End Sub

    Public ReadOnly Property RTData As IOTRTData
        Get
            Return CType(GetTransparentProxy(), IOTRTData)
        End Get
    End Property

    Friend Sub Advise(ByVal oNotify As IOTDataNotify)
        If oNotify IsNot Nothing AndAlso Not moNotifies.Contains(oNotify) Then moNotifies.Add(oNotify)
    End Sub

    ''' <summary>
    ''' A bar arrives from the feed: it becomes the symbol's quotes, and each notify hears a trade tick.
    ''' </summary>
    Public Sub Tick(ByVal dDate As Date, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)
        mfPrevClose = If(mdDate = Nothing, fOpen, mfClose)
        mdDate = dDate : mfOpen = fOpen : mfHigh = fHigh : mfLow = fLow : mfClose = fClose : mfVolume = fVolume
        For Each oNotify As IOTDataNotify In moNotifies.ToArray()
            oNotify.NotifyTick(RTData, True, True)
        Next
    End Sub

    ' A quote field of the last bar replayed
    Private Function Quote(ByVal nField As enuField) As Double
        Select Case nField
            Case enuField.Last, enuField.Bid, enuField.Ask : Return mfClose
            Case enuField.Open : Return mfOpen
            Case enuField.High : Return mfHigh
            Case enuField.Low : Return mfLow
            Case enuField.Volume : Return mfVolume
            Case enuField.PreviousClose : Return mfPrevClose
            Case enuField.NetChange : Return mfClose - mfPrevClose
            Case enuField.PctChange : Return If(mfPrevClose = 0, 0, (mfClose - mfPrevClose) / mfPrevClose * 100)
        End Select
        Return 0
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim aoArgs() As Object = oCall.Args
        Dim oResult As Object = Nothing
        Dim oMgr As IOTDPMgr = CallaRo.modMain.goIOTDPMgr
        Select Case oCall.MethodName
            Case "get_Symbol" : oResult = Symbol
            Case "get_Country" : oResult = Country
            Case "get_Exchange", "get_ExchangeAll" : oResult = Exchange
            Case "get_SymbolType" : oResult = SymbolType
            Case "get_Name" : oResult = Symbol
            Case "get_AllSessions" : oResult = True
            Case "get_ReferenceCount" : oResult = moNotifies.Count
            Case "get_DP" : If oMgr IsNot Nothing Then oResult = oMgr.GetDPEx(Symbol, Country, Exchange, SymbolType, New tSymbol, CType(aoArgs(0), enuPeriodicity), CShort(aoArgs(1)), False)
            Case "get_TradePeriodPC" : If oMgr IsNot Nothing Then oResult = oMgr.GetTradePeriod(Symbol, Country, Exchange, CType(aoArgs(0), enuPeriodicity), CShort(aoArgs(1)))
            Case "GetRTStatistic" : oResult = CStr(Quote(CType(aoArgs(0), enuField)))
            Case "GetRTFieldDouble" : oResult = Quote(CType(aoArgs(0), enuField))
            Case "GetRTFieldDate" : oResult = mdDate
            Case "GetEODSingle"
                aoArgs(1) = mdDate
                oResult = CSng(Quote(CType(aoArgs(0), enuField)))
            Case "AddFieldInterest" : oResult = 0
            Case "LoadData", "ReLoadData", "Dispose"
            Case Else : Return New ReturnMessage(New NotImplementedException("The data feed stand-in does not answer " & oCall.MethodName), oCall)
        End Select
        Return New ReturnMessage(oResult, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
    End Function

End Class
