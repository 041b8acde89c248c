' Defines abstract bases for signal collections. CSignalsBase implements IOTSignals by declaring
' its storage and lookup members MustOverride and adding overloads that funnel into them.
' CSignalsExBase adds array accessors and routes each IOTSignalsEx member back onto those same
' overridable members, and CSeasonalityBase declares read-only seasonal data. Trade lookups end in
' GetNextTradeEx: the seven-argument GetNextTrade calls the eight-argument one with Nothing, which
' calls GetNextTradeEx, so a subclass implements each member once and both interfaces reach it.
Option Strict On

Imports NSTSDataType

Public MustInherit Class CSignalsBase : Implements IOTSignals

    <System.Runtime.InteropServices.Guid("B65D95A9-C45A-4ECF-803C-CB4515826934")> _
    Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
        Both = enuBoth
        DoubleSide = enuBoth
        LONG_SHORT = enuBoth
        LongOnly = enuLongs
        LongsOnly = enuLongs
        ShortOnly = enuShorts
        ShortsOnly = enuShorts
    End Enum

    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, _
                                ByRef nEntryRec As Integer, _
                                ByRef nExitRec As Integer, _
                                ByRef nNextEntryRec As Integer, _
                                ByRef nLastExitRec As Integer, _
                                ByRef fEntryValue As Single, _
                                ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean

        ' The positions array is not passed on, so GetNextTradeEx works from the start record
        ' alone; each ByRef output is handed straight through, so what GetNextTradeEx writes
        ' reaches this caller, and its Boolean is returned unchanged.
        Return Me.GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, _
            nLastExitRec, fEntryValue, bLong)

    End Function

    ''' <summary>
    ''' The form without positions hands on to the one above with none.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, _
                                ByRef nEntryRec As Integer, _
                                ByRef nExitRec As Integer, _
                                ByRef nNextEntryRec As Integer, _
                                ByRef nLastExitRec As Integer, _
                                ByRef fEntryValue As Single, _
                                ByRef bLong As Boolean) As Boolean
        ' The call dispatches virtually, so a subclass that overrides the eight-argument form also
        ' changes this form, and that override must accept Nothing for aoPositions.
        Return GetNextTrade(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, Nothing)
    End Function

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals

    ''' <summary>
    ''' Of the four AddSignal overloads only this two-argument one is bound to IOTSignals; the forms
    ''' taking a value or positions are reachable only through a class reference.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, _
                                  ByVal nRec As Integer) _
                                  Implements IOTSignals.AddSignal


    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, _
          ByVal nRec As Integer, _
          ByVal aoPositions() As CPositionInfo _
          )


    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, _
                                  ByVal fValue As Single, _
                                  ByVal nRec As Integer)

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, _
      ByVal fValue As Single, _
      ByVal nRec As Integer, _
      ByVal aoPositions() As CPositionInfo)


    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, _
            ByVal nRec As Integer, ByVal fPlotAtValue As Single, _
            ByVal nZone As enuPCDChartZone) _
            Implements IOTSignals.AddSignalToPlot

    ''' <summary>
    ''' This pattern-info form and the four-argument form above are each bound to their own
    ''' IOTSignals.AddSignalToPlot overload, so interface callers reach the subclass overrides
    ''' directly.
    ''' </summary>
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, _
            ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, _
            ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) _
            Implements IOTSignals.AddSignalToPlot

    ''' <summary>
    ''' Without a zone the signal goes to the plottable's own plot (enuChartZoneSystemPlot, the -2
    ''' that callers pass for "on the indicator").
    ''' </summary>
    Public Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single) _
            Implements IOTSignals.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, enuPCDChartZone.enuChartZoneSystemPlot)
    End Sub

    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignals.LastSignal

    ''' <summary>
    ''' Every trade lookup here ends at this member: both GetNextTrade forms,
    ''' IOTSignals.GetNextTradeEx and, through CSignalsExBase, IOTSignalsEx.GetNextTradeEx.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, _
                                ByRef nEntryRec As Integer, _
                                ByRef nExitRec As Integer, _
                                ByRef nNextEntryRec As Integer, _
                                ByRef nLastExitRec As Integer, _
                                ByRef fEntryValue As Single, _
                                ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    Public MustOverride Sub Reset() Implements IOTSignals.Reset

End Class

Public MustInherit Class CSignalsExBase : Inherits CSignalsBase
    Implements IOTSignalsEx

    ''' <summary>
    ''' Only declarations; what each array holds and how long it is are left to the subclass.
    ''' </summary>
    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo() Implements IOTSignalsEx.ArrPatternInfo
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

    ''' <summary>
    ''' These Private members exist only to satisfy IOTSignalsEx and cannot be called from outside
    ''' through a class reference; each forwards to the matching overridable member of CSignalsBase,
    ''' so both interfaces see the same subclass behavior.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, _
                                  ByVal nRec As Integer) _
                                  Implements IOTSignalsEx.AddSignal
        ' Resolves to the two-argument MustOverride AddSignal, the same member
        ' IOTSignals.AddSignal is bound to.
        AddSignal(nSignal, nRec)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, _
            ByVal nRec As Integer, ByVal fPlotAtValue As Single, _
            ByVal nZone As enuPCDChartZone) _
            Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, _
            ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, _
            ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) _
            Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, tPatternInfo, fPlotAtValue, nZone)
    End Sub

    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, _
                                ByRef nEntryRec As Integer, _
                                ByRef nExitRec As Integer, _
                                ByRef nNextEntryRec As Integer, _
                                ByRef nLastExitRec As Integer, _
                                ByRef fEntryValue As Single, _
                                ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, _
            nLastExitRec, fEntryValue, bLong)
    End Function

    Private ReadOnly Property IOTSignalsEx_LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
        Get
            Return LastSignal
        End Get
    End Property

    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub
End Class

''' <summary>
''' Only Commodity is bound to IOTSeasonalityData; Data and NumRecs are reachable only through a
''' CSeasonalityBase reference.
''' </summary>
Public MustInherit Class CSeasonalityBase : Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Data() As Single()
    Public MustOverride ReadOnly Property NumRecs() As Integer
    Public MustOverride ReadOnly Property Commodity() As String _
        Implements IOTSeasonalityData.Commodity
End Class
