' Keeps, for each thread, a stack of trade contexts that script code reads and writes through
' shared properties. PushSignalObject builds a context from the caller's records, entry value and
' advisor scores and pushes it on the calling thread's stack. The properties then act on the top
' context, and PopSignalObject discards it, so each push needs a matching pop on the same thread.
' All stacks live in one shared SortedList keyed by managed thread id and guarded by one
' ReaderWriterLock: reads take the reader lock, while pushes and pops take the writer lock.
' Contexts are structures, so a change is made by popping the top, editing that copy and pushing
' it back.
Option Strict On

Imports CallaRo
Imports Editor
Imports System.Threading

Public Class Signal

    <CLSCompliant(False)>
    Public Const _CATEGORYSIGNALS As String = "Signals"

    Private Const TIMEOUT As Integer = 10000 ' 10 second timeout

    Private Const _NAMESPACE As String = ""

#Region " Public Constants "

    ''' <summary>
    ''' Script-facing names for entry and exit values. ExitSignal equals enuSignals.eExit, the only
    ''' value a price-study context acts on in the Type and SignalPane setters.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("LongSignal", _NAMESPACE, "Signals", "", "", "", CProperty.enuLongsShorts.eSupportsLongAndShortStrategy, "", CType(246, Editor.Enums.ExcludedUserType))>
    Public Const LongSignal As enuSignals = enuSignals.eEnterLong

    <COTLanguageFunctions()>
    <CProperty("ShortSignal", _NAMESPACE, "Signals", "", "", "", CProperty.enuLongsShorts.eSupportsLongAndShortStrategy, "", CType(246, Editor.Enums.ExcludedUserType))>
    Public Const ShortSignal As enuSignals = enuSignals.eEnterShort

    <COTLanguageFunctions()>
    <CProperty("ExitSignal", _NAMESPACE, "Signals", "", "", "", CProperty.enuLongsShorts.eSupportsLongAndShortStrategy, "", CType(246, Editor.Enums.ExcludedUserType))>
    Public Const ExitSignal As enuSignals = enuSignals.eExit

#End Region

#Region " Private fields "

    ''' <summary>
    ''' A single lock shared by all threads. Peeks take it for reading; anything that can add a
    ''' thread entry or change a stack takes it for writing.
    ''' </summary>
    Private Shared moDataLock As New ReaderWriterLock()

    ''' <summary>
    ''' The key is the ManagedThreadId, and each value is that thread's stack of contexts with the
    ''' latest push on top. A thread's entry is added on its first push and stays in the list after
    ''' its stack empties.
    ''' </summary>
    Private Shared mcolSignalData As New SortedList(Of Integer, Stack(Of TypeSignalData))

#End Region

#Region " Private Types "

    ''' <summary>
    ''' Holds the advisor scores as passed in (Short) and their Single copies. bConverted becomes
    ''' True once ConvertAdvisor has filled the Single arrays.
    ''' </summary>
    Private Structure TypeAdvisor

        Public anLongAdvisor() As Short
        Public anShortAdvisor() As Short

        Public bConverted As Boolean

        Public afLongAdvisor() As Single
        Public afShortAdvisor() As Single

    End Structure

    ''' <summary>
    ''' Per-record stop and profit levels. They are allocated only for price-study contexts and are
    ''' Nothing otherwise.
    ''' </summary>
    Private Structure TypeExitLevel

        Public afStopLevel() As Single
        Public afProfitLevel() As Single

    End Structure

    ''' <summary>
    ''' One trade context. It is a value type, so PeekSignalData hands back a copy, and field
    ''' changes on that copy are lost unless the context is popped and pushed back. Array elements,
    ''' however, are shared with the stored context.
    ''' </summary>
    Private Structure TypeSignalData

        Public nType As enumVBAScriptType

        Public oSignals As CSignalsBase

        Public nSignal As enuSignals

        ''' <summary>
        ''' The inclusive record range of the trade. Signals outside it are ignored, and an accepted
        ''' price-study exit can pull nTradeExitRec back.
        ''' </summary>
        Public nTradeEntryRec As Integer
        Public nTradeExitRec As Integer
        Public fTradeEntryValue As Single

        Public tAdvisor As TypeAdvisor

        ''' <summary>
        ''' Set by the first accepted eExit. Until then, nExitRecord stays -1.
        ''' </summary>
        Public bExitSet As Boolean
        Public nExitRecord As Integer

        Public tExitLevel As TypeExitLevel

    End Structure

#End Region

#Region " Private subs and functions "

    ''' <summary>
    ''' Builds a context and pushes it for the calling thread. Exit-level arrays exist only for
    ''' price studies, and advisor scores are kept only for advisor and price-study types. For other
    ''' types the Short score arrays stay Nothing and later convert to arrays filled with -1.
    ''' </summary>
    Friend Shared Sub PushSignalObject(ByVal nType As enumVBAScriptType,
                                       ByVal oSignals As CSignalsBase,
                                       ByVal nSigType As enuSignals,
                                       ByVal nTradeEntryRec As Integer,
                                       ByVal nTradeExitRec As Integer,
                                       ByVal fTradeEntryValue As Single,
                                       ByVal anLongScore() As Short,
                                       ByVal anShortScore() As Short)

        Dim tSignalData As New TypeSignalData

        tSignalData.nType = nType
        tSignalData.oSignals = oSignals

        tSignalData.bExitSet = False
        tSignalData.tExitLevel = New TypeExitLevel
        tSignalData.nExitRecord = -1

        If nType = enumVBAScriptType.ePriceStudy Then

            ' New Single(n + 1) {} has n + 2 elements, indices 0 to n + 1. For example,
            ' nTradeExitRec 99 gives 101 elements, so records 0 to 100 can hold a level.
            tSignalData.tExitLevel.afStopLevel = New Single((nTradeExitRec + 1)) {}
            tSignalData.tExitLevel.afProfitLevel = New Single((nTradeExitRec + 1)) {}

        End If

        tSignalData.tAdvisor = New TypeAdvisor

        If nType = enumVBAScriptType.eAdvisor Or nType = enumVBAScriptType.ePriceStudy Then

            ' The caller's array references are stored as they are, so the context and the caller
            ' refer to the same arrays.
            tSignalData.tAdvisor.anLongAdvisor = anLongScore
            tSignalData.tAdvisor.anShortAdvisor = anShortScore

        End If

        tSignalData.nSignal = nSigType

        tSignalData.nTradeEntryRec = nTradeEntryRec
        tSignalData.nTradeExitRec = nTradeExitRec
        tSignalData.fTradeEntryValue = fTradeEntryValue

        PushSignalData(tSignalData)

    End Sub

    Private Shared Sub PushSignalData(ByVal tSignalData As TypeSignalData)

        ' Takes the writer lock because the list may gain a key and the stack is changed. If the
        ' lock is not obtained within TIMEOUT, AcquireWriterLock throws before the Try, so no
        ' release runs.
        moDataLock.AcquireWriterLock(TIMEOUT)

        Try

            ' The first push on a thread creates its stack, and later pushes reuse it.
            If Not mcolSignalData.ContainsKey(Thread.CurrentThread.ManagedThreadId) Then mcolSignalData.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of TypeSignalData))

            mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Push(tSignalData)

        Finally

            moDataLock.ReleaseWriterLock()

        End Try

    End Sub

    ''' <summary>
    ''' Ends the context begun by the matching PushSignalObject on this thread. With no context to
    ''' remove, it throws from PopSignalData.
    ''' </summary>
    Friend Shared Sub PopSignalObject()

        ' Just throwing away the top item off the stack

        Dim tSignalData As TypeSignalData

        tSignalData = PopSignalData()

    End Sub

    ''' <summary>
    ''' Throws KeyNotFoundException if this thread never pushed and InvalidOperationException if its
    ''' stack is empty. Callers that edit a context pop it here and push it back in a Finally, so
    ''' the stack depth is kept even if the edit throws.
    ''' </summary>
    Private Shared Function PopSignalData() As TypeSignalData

        moDataLock.AcquireWriterLock(TIMEOUT)

        Try

            ' Removes the object at the top of the Stack and returns it

            Return (mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Pop())

        Finally

            moDataLock.ReleaseWriterLock()

        End Try

    End Function

    ''' <summary>
    ''' The reader lock suffices because nothing changes, which lets several threads peek at once.
    ''' Returns a copy of the top context and throws as PopSignalData does when there is none.
    ''' </summary>
    Private Shared Function PeekSignalData() As TypeSignalData

        moDataLock.AcquireReaderLock(TIMEOUT)

        Try

            ' Returns the object at the top of the Stack without removing it

            Return (mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Peek())

        Finally

            moDataLock.ReleaseReaderLock()

        End Try

    End Function

#End Region

#Region "Signal Class Properties"

    <CLSCompliant(False)>
    Public Shared ReadOnly Property _ExitSet() As Boolean
        Get

            Return (PeekSignalData().bExitSet)

        End Get

    End Property

    <CLSCompliant(False)>
    Public Shared ReadOnly Property _StopExitRecord() As Integer
        Get

            Return (PeekSignalData().nExitRecord)

        End Get

    End Property

    ''' <summary>
    ''' Returns 0 instead of throwing when the context has no stop array (any non-price-study
    ''' context) or when nRec falls outside the array.
    ''' </summary>
    Public Shared ReadOnly Property _StopLevel(ByVal nRec As Integer) As Single
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.tExitLevel.afStopLevel IsNot Nothing AndAlso nRec >= 0 AndAlso nRec < tSignalData.tExitLevel.afStopLevel.Length Then
                Return (tSignalData.tExitLevel.afStopLevel(nRec))
            Else
                Return 0.0
            End If

        End Get

    End Property

    Public Shared ReadOnly Property _ProfitLevel(ByVal nRec As Integer) As Single
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.tExitLevel.afProfitLevel IsNot Nothing AndAlso nRec >= 0 AndAlso nRec < tSignalData.tExitLevel.afProfitLevel.Length Then
                Return (tSignalData.tExitLevel.afProfitLevel(nRec))
            Else
                Return 0.0
            End If

        End Get

    End Property

    ''' <summary>
    ''' Returns the stored array itself, so the caller's element writes change the context's levels.
    ''' The result is Nothing for non-price-study contexts.
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared ReadOnly Property _StopLevels() As Single()
        Get

            Return (PeekSignalData().tExitLevel.afStopLevel)

        End Get

    End Property

    <CLSCompliant(False)>
    Public Shared ReadOnly Property _ProfitLevels() As Single()
        Get

            Return (PeekSignalData().tExitLevel.afProfitLevel)

        End Get

    End Property

#End Region

#Region " Signal Class Methods "

    ''' <summary>
    ''' The getter reports the context's signal only for price studies and 0 for every other type.
    ''' The setter depends on the context type: for eSignal it records the value in oSignals when
    ''' nRec lies inside the trade range, for a price study it acts only on eExit, and for other
    ''' types it does nothing.
    ''' </summary>
    Public Shared Property Type(ByVal nRec As Integer) As enuSignals
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.nType = enumVBAScriptType.ePriceStudy Then

                Return tSignalData.nSignal

            Else

                Return CType(0, enuSignals)

            End If

        End Get
        Set(ByVal nSignalType As enuSignals)

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.nType = enumVBAScriptType.eSignal Then

                ' nSignalType holds holds the scorecard parameter.
                If tSignalData.oSignals IsNot Nothing Then
                    ' The range check is inclusive at both ends. With entry 10 and exit 50,
                    ' records 10 and 50 are recorded, while 9 and 51 are dropped.
                    If nRec >= tSignalData.nTradeEntryRec Then
                        If nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.oSignals.AddSignal(nSignalType, nRec)
                        End If
                    End If
                End If

            ElseIf tSignalData.nType = enumVBAScriptType.ePriceStudy Then

                ' nSignalType holds holds the exit parameter.
                If nSignalType = enuSignals.eExit Then
                    ' Only the first eExit at or after the entry record counts; once bExitSet is
                    ' True, later exits are ignored. This check reads the peeked copy, and the top
                    ' is then popped so the stored context can change.
                    If Not tSignalData.bExitSet And nRec >= EntryRecord Then

                        ' Pop, edit, push back: editing the peeked copy would not reach the stored
                        ' context, and the Finally keeps the stack depth if anything throws.
                        tSignalData = PopSignalData()
                        Try

                            tSignalData.bExitSet = True
                            tSignalData.nExitRecord = nRec

                            ' Shortens the trade to end at the exit. With entry 10 and exit 50, an
                            ' eExit at 30 makes ExitRecord 30. An exit past 50 still sets bExitSet
                            ' and nExitRecord but leaves ExitRecord at 50. The exit-level arrays
                            ' keep their original size either way.
                            If nRec >= tSignalData.nTradeEntryRec Then
                                If nRec <= tSignalData.nTradeExitRec Then
                                    tSignalData.nTradeExitRec = nRec
                                End If
                            End If

                        Finally

                            PushSignalData(tSignalData)

                        End Try

                    End If
                End If

            Else

                ' nSignalType holds holds the advisor parameter.

            End If

        End Set

    End Property

    ''' <summary>
    ''' Follows the same rules as Type, except that an eSignal context also passes the plot value
    ''' and the default end chart zone to oSignals.
    ''' </summary>
    Public Shared Property SignalPane(ByVal nRec As Integer, ByVal fPlotAtValue As Single) As enuSignals
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.nType = enumVBAScriptType.ePriceStudy Then

                Return tSignalData.nSignal

            Else

                Return CType(0, enuSignals)

            End If

        End Get
        Set(ByVal nSignalType As enuSignals)

            Dim tSignalData As TypeSignalData = PeekSignalData()

            If tSignalData.nType = enumVBAScriptType.eSignal Then

                ' nSignalType holds holds the scorecard parameter.
                If tSignalData.oSignals IsNot Nothing Then
                    If nRec >= tSignalData.nTradeEntryRec Then
                        If nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.oSignals.AddSignalToPlot(nSignalType, nRec, fPlotAtValue, enuPCDChartZone.eDefaultEndChartZone)
                        End If
                    End If
                End If

            ElseIf tSignalData.nType = enumVBAScriptType.ePriceStudy Then

                ' nSignalType holds holds the exit parameter.
                If nSignalType = enuSignals.eExit Then
                    ' The exit logic mirrors the Type setter. Both share bExitSet, so an exit
                    ' accepted through either property blocks later exits through both.
                    If Not tSignalData.bExitSet And nRec >= EntryRecord Then

                        tSignalData = PopSignalData()
                        Try

                            tSignalData.bExitSet = True
                            tSignalData.nExitRecord = nRec

                            If nRec >= tSignalData.nTradeEntryRec Then
                                If nRec <= tSignalData.nTradeExitRec Then
                                    tSignalData.nTradeExitRec = nRec
                                End If
                            End If

                        Finally

                            PushSignalData(tSignalData)

                        End Try

                    End If
                End If

            Else

                ' nSignalType holds holds the advisor parameter.

            End If

        End Set

    End Property

    ''' <summary>
    ''' Stores a stop level for record nRec in the top context. Writes outside 0 to Length - 1, or
    ''' for contexts without the array, are dropped silently. Because it pops and pushes, it throws
    ''' as PopSignalData does when this thread has no context.
    ''' </summary>
    Public Shared WriteOnly Property ExitLevel(ByVal nRec As Integer) As Single
        Set(ByVal fExitLevel As Single)

            Dim tSignalData As TypeSignalData = PopSignalData()

            Try

                If tSignalData.tExitLevel.afStopLevel IsNot Nothing Then
                    If nRec >= 0 And nRec < tSignalData.tExitLevel.afStopLevel.Length Then
                        tSignalData.tExitLevel.afStopLevel(nRec) = fExitLevel
                    Else
                    End If
                End If

            Finally

                PushSignalData(tSignalData)

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Works as ExitLevel does, but for the profit-level array.
    ''' </summary>
    Public Shared WriteOnly Property ProfitLevel(ByVal nRec As Integer) As Single
        Set(ByVal fProfitLevel As Single)

            Dim tSignalData As TypeSignalData = PopSignalData()

            Try

                If tSignalData.tExitLevel.afProfitLevel IsNot Nothing Then
                    If nRec >= 0 And nRec < tSignalData.tExitLevel.afProfitLevel.Length Then
                        tSignalData.tExitLevel.afProfitLevel(nRec) = fProfitLevel
                    Else
                    End If
                End If

            Finally

                PushSignalData(tSignalData)

            End Try

        End Set
    End Property

    ''' <summary>
    ''' The first record of the trade as pushed. Exits do not change it.
    ''' </summary>
    <COTLanguageFunctions()>
    Public Shared ReadOnly Property EntryRecord() As Integer
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            Return tSignalData.nTradeEntryRec

        End Get
    End Property

    ''' <summary>
    ''' The last record of the trade, which an accepted price-study exit may have shortened.
    ''' </summary>
    <COTLanguageFunctions()>
    Public Shared ReadOnly Property ExitRecord() As Integer
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            Return tSignalData.nTradeExitRec

        End Get
    End Property

    <COTLanguageFunctions()>
    Public Shared ReadOnly Property EntryPrice() As Single
        Get

            Dim tSignalData As TypeSignalData = PeekSignalData()

            Return tSignalData.fTradeEntryValue

        End Get

    End Property

    ''' <summary>
    ''' Converts the Short scores to Single on first use and caches them in the stored context. Both
    ''' sides are converted together because one bConverted flag covers both arrays. The returned
    ''' array comes from the same copy that was pushed back, so later calls get that same array.
    ''' </summary>
    Friend Shared Function _LongAdvisor() As Single()

        Dim tSignalData As TypeSignalData = PeekSignalData()

        If Not tSignalData.tAdvisor.bConverted Then

            tSignalData = PopSignalData()

            Try
                ConvertAdvisor(True, tSignalData.tAdvisor)
                ConvertAdvisor(False, tSignalData.tAdvisor)
            Finally
                PushSignalData(tSignalData)
            End Try

        End If

        Return (tSignalData.tAdvisor.afLongAdvisor)

    End Function

    ''' <summary>
    ''' Mirrors _LongAdvisor; whichever of the two is called first converts both sides.
    ''' </summary>
    Friend Shared Function _ShortAdvisor() As Single()

        Dim tSignalData As TypeSignalData = PeekSignalData()

        If Not tSignalData.tAdvisor.bConverted Then

            tSignalData = PopSignalData()

            Try
                ConvertAdvisor(True, tSignalData.tAdvisor)
                ConvertAdvisor(False, tSignalData.tAdvisor)
            Finally
                PushSignalData(tSignalData)
            End Try

        End If

        Return (tSignalData.tAdvisor.afShortAdvisor)

    End Function

    ''' <summary>
    ''' Fills the Single array for one side. Without scores, it builds an array of NumRec elements
    ''' all set to -1.0; for example, NumRec 250 gives indices 0 to 249. Otherwise it copies the
    ''' Short values one by one and keeps the input length. tAdvisor is ByRef so the caller's copy
    ''' receives the new arrays.
    ''' </summary>
    Private Shared Sub ConvertAdvisor(ByVal bLong As Boolean,
                                      ByRef tAdvisor As TypeAdvisor)

        Dim nCount As Integer

        ' IIf evaluates both Is Nothing tests, which has no side effects here. It returns Object,
        ' hence the CBool under Option Strict.
        If CBool(IIf(bLong, tAdvisor.anLongAdvisor Is Nothing, tAdvisor.anShortAdvisor Is Nothing)) Then
            If bLong Then
                tAdvisor.afLongAdvisor = New Single((_modMain.SymbolData.NumRec - 1)) {}
                For nCount = 0 To tAdvisor.afLongAdvisor.Length - 1
                    tAdvisor.afLongAdvisor(nCount) = -1.0
                Next
            Else
                tAdvisor.afShortAdvisor = New Single((_modMain.SymbolData.NumRec - 1)) {}
                For nCount = 0 To tAdvisor.afShortAdvisor.Length - 1
                    tAdvisor.afShortAdvisor(nCount) = -1.0
                Next
            End If
        Else
            If bLong Then
                tAdvisor.afLongAdvisor = New Single(tAdvisor.anLongAdvisor.Length - 1) {}
                For nCount = 0 To tAdvisor.afLongAdvisor.Length - 1
                    tAdvisor.afLongAdvisor(nCount) = tAdvisor.anLongAdvisor(nCount)
                Next
            Else
                tAdvisor.afShortAdvisor = New Single(tAdvisor.anShortAdvisor.Length - 1) {}
                For nCount = 0 To tAdvisor.afShortAdvisor.Length - 1
                    tAdvisor.afShortAdvisor(nCount) = tAdvisor.anShortAdvisor(nCount)
                Next
            End If
        End If

        ' This is set after each side, but the callers in this class always convert both sides in
        ' a row, so a True flag means both arrays exist.
        tAdvisor.bConverted = True

    End Sub

    ''' <summary>
    ''' An instance method, unlike the rest of the class. Returns the top context's signal
    ''' collection, which may be Nothing.
    ''' </summary>
    Friend Function SignalObj() As CSignalsBase
        'NO COT BECAUSE OF THE CLASS COMPONENT SNAPANALYZER
        Return (PeekSignalData().oSignals)
    End Function

#End Region

End Class
