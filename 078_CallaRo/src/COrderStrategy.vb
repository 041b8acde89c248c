Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' One trade of a strategy: its signal and actual entry and exit (records into the data profile,
''' dates, signal masks and executions), its values and results, the stops that were active, and
''' the trade plan orders that carried it out (aoOrderTradePlan). Records are indexes into the
''' data profile the strategy ran on.
''' </summary>
<Guid(COrderStrategy_GUID)>
Public Class COrderStrategy
    Implements IOrderStrategy

    Public bLong As Boolean
    ''' <summary>
    ''' True when the exit came from a mechanical (stop) rule rather than a signal.
    ''' </summary>
    Public bMechanical As Boolean
    Public sSource As String

    Public nSigEntryRec As Integer
    Public nEntryRec As Integer
    Public nSigExitRec As Integer
    Public nExitRec As Integer
    Public dSigEntryDate As Date
    Public dEntryDate As Date
    Public dSigExitDate As Date
    Public dExitDate As Date
    Public nSigEntryMask As Integer
    Public nEntryMask As Integer
    Public nSigExitMask As Integer
    Public nExitMask As Integer
    Public nEntryExecution As Integer
    Public nExitExecution As Integer

    Public fEntryValue As Single
    Public fExitValue As Single
    Public fEntryExchangeRate As Single
    Public fExitExchangeRate As Single
    Public fEntryPairPrice1 As Single
    Public fEntryPairPrice2 As Single
    Public fExitPairPrice1 As Single
    Public fExitPairPrice2 As Single
    Public fMargin As Single
    Public fProfitPctGross As Single
    Public fProfitPctNet As Single
    Public fAPR As Single
    Public fHighestHigh As Single
    Public fLowestLow As Single
    ''' <summary>
    ''' The advisor (vote) score at the signal entry record.
    ''' </summary>
    Public nADV As Short

    Public nFulcrumRec As Integer
    Public nFulcrumEndRec As Integer
    Public nFulcrumDirection As Integer

    ''' <summary>
    ''' Parallel arrays, one element per stop: name, level and whether it is active.
    ''' </summary>
    Public asStops() As String
    Public afStopLevels() As Single
    Public abStopActive() As Boolean

    ''' <summary>
    ''' May be over-allocated, with Nothing in the unused trailing elements.
    ''' </summary>
    Public aoOrderTradePlan() As COrderTradePlan

#Region "IOrderStrategy"
    Public Property IsLong() As Boolean Implements IOrderStrategy.IsLong
        Get
            Return bLong
        End Get
        Set(ByVal value As Boolean)
            bLong = value
        End Set
    End Property

    Public Property SigEntryDate() As Date Implements IOrderStrategy.SigEntryDate
        Get
            Return dSigEntryDate
        End Get
        Set(ByVal value As Date)
            dSigEntryDate = value
        End Set
    End Property

    Public Property SigEntryMask() As Integer Implements IOrderStrategy.SigEntryMask
        Get
            Return nSigEntryMask
        End Get
        Set(ByVal value As Integer)
            nSigEntryMask = value
        End Set
    End Property

    Public Property EntryDate() As Date Implements IOrderStrategy.EntryDate
        Get
            Return dEntryDate
        End Get
        Set(ByVal value As Date)
            dEntryDate = value
        End Set
    End Property

    Public Property EntryMask() As Integer Implements IOrderStrategy.EntryMask
        Get
            Return nEntryMask
        End Get
        Set(ByVal value As Integer)
            nEntryMask = value
        End Set
    End Property

    Public Property SigExitDate() As Date Implements IOrderStrategy.SigExitDate
        Get
            Return dSigExitDate
        End Get
        Set(ByVal value As Date)
            dSigExitDate = value
        End Set
    End Property

    Public Property SigExitMask() As Integer Implements IOrderStrategy.SigExitMask
        Get
            Return nSigExitMask
        End Get
        Set(ByVal value As Integer)
            nSigExitMask = value
        End Set
    End Property

    Public Property ExitDate() As Date Implements IOrderStrategy.ExitDate
        Get
            Return dExitDate
        End Get
        Set(ByVal value As Date)
            dExitDate = value
        End Set
    End Property

    Public Property ExitMask() As Integer Implements IOrderStrategy.ExitMask
        Get
            Return nExitMask
        End Get
        Set(ByVal value As Integer)
            nExitMask = value
        End Set
    End Property
#End Region

#Region "Binary Serialization"
    ''' <summary>
    ''' FromBinary reads the same fields in the same order. The trade plan orders write their
    ''' conditions through oConditionsMgr.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oConditionsMgr As CConditionManager)
        Dim n As Integer

        oBin.Write(bLong)
        oBin.Write(bMechanical)
        oBin.Write(If(sSource, String.Empty))
        oBin.Write(nSigEntryRec)
        oBin.Write(nEntryRec)
        oBin.Write(nSigExitRec)
        oBin.Write(nExitRec)
        oBin.Write(dSigEntryDate.ToOADate)
        oBin.Write(dEntryDate.ToOADate)
        oBin.Write(dSigExitDate.ToOADate)
        oBin.Write(dExitDate.ToOADate)
        oBin.Write(nSigEntryMask)
        oBin.Write(nEntryMask)
        oBin.Write(nSigExitMask)
        oBin.Write(nExitMask)
        oBin.Write(nEntryExecution)
        oBin.Write(nExitExecution)
        oBin.Write(fEntryValue)
        oBin.Write(fExitValue)
        oBin.Write(fEntryExchangeRate)
        oBin.Write(fExitExchangeRate)
        oBin.Write(fEntryPairPrice1)
        oBin.Write(fEntryPairPrice2)
        oBin.Write(fExitPairPrice1)
        oBin.Write(fExitPairPrice2)
        oBin.Write(fMargin)
        oBin.Write(fProfitPctGross)
        oBin.Write(fProfitPctNet)
        oBin.Write(fAPR)
        oBin.Write(fHighestHigh)
        oBin.Write(fLowestLow)
        oBin.Write(nADV)
        oBin.Write(nFulcrumRec)
        oBin.Write(nFulcrumEndRec)
        oBin.Write(nFulcrumDirection)

        ' The three stop arrays are parallel, so one count (that of asStops) covers all of them.
        Dim nNumStops As Integer = If(asStops Is Nothing, 0, asStops.Length)
        oBin.Write(nNumStops)
        For n = 0 To nNumStops - 1
            oBin.Write(If(asStops(n), String.Empty))
            oBin.Write(If(afStopLevels IsNot Nothing AndAlso n < afStopLevels.Length, afStopLevels(n), 0.0F))
            oBin.Write(abStopActive IsNot Nothing AndAlso n < abStopActive.Length AndAlso abStopActive(n))
        Next

        ' Each element is preceded by a presence flag, since unused trailing elements are Nothing.
        Dim nNumPlans As Integer = If(aoOrderTradePlan Is Nothing, 0, aoOrderTradePlan.Length)
        oBin.Write(nNumPlans)
        For n = 0 To nNumPlans - 1
            oBin.Write(aoOrderTradePlan(n) IsNot Nothing)
            If aoOrderTradePlan(n) IsNot Nothing Then aoOrderTradePlan(n).ToBinary(oBin, oConditionsMgr)
        Next
    End Sub

    ''' <summary>
    ''' Saved records are mapped from adOriginalDates (the data the order was saved with) to
    ''' adActualDates (the data now loaded); either being Nothing keeps them as saved. Returns False,
    ''' after reading the whole order, when an entry or exit record has no date in the current data,
    ''' so the caller drops the order.
    ''' </summary>
    Public Function FromBinary(ByVal oBin As BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date,
                               ByVal oConditionsMgr As CConditionManager) As Boolean
        Dim n As Integer
        Dim bFound As Boolean = True
        Dim bFulcrumFound As Boolean

        bLong = oBin.ReadBoolean
        bMechanical = oBin.ReadBoolean
        sSource = oBin.ReadString
        nSigEntryRec = ConvertRecord(oBin.ReadInt32, adOriginalDates, adActualDates, bFound)
        nEntryRec = ConvertRecord(oBin.ReadInt32, adOriginalDates, adActualDates, bFound)
        nSigExitRec = ConvertRecord(oBin.ReadInt32, adOriginalDates, adActualDates, bFound)
        nExitRec = ConvertRecord(oBin.ReadInt32, adOriginalDates, adActualDates, bFound)
        dSigEntryDate = Date.FromOADate(oBin.ReadDouble)
        dEntryDate = Date.FromOADate(oBin.ReadDouble)
        dSigExitDate = Date.FromOADate(oBin.ReadDouble)
        dExitDate = Date.FromOADate(oBin.ReadDouble)
        nSigEntryMask = oBin.ReadInt32
        nEntryMask = oBin.ReadInt32
        nSigExitMask = oBin.ReadInt32
        nExitMask = oBin.ReadInt32
        nEntryExecution = oBin.ReadInt32
        nExitExecution = oBin.ReadInt32
        fEntryValue = oBin.ReadSingle
        fExitValue = oBin.ReadSingle
        fEntryExchangeRate = oBin.ReadSingle
        fExitExchangeRate = oBin.ReadSingle
        fEntryPairPrice1 = oBin.ReadSingle
        fEntryPairPrice2 = oBin.ReadSingle
        fExitPairPrice1 = oBin.ReadSingle
        fExitPairPrice2 = oBin.ReadSingle
        fMargin = oBin.ReadSingle
        fProfitPctGross = oBin.ReadSingle
        fProfitPctNet = oBin.ReadSingle
        fAPR = oBin.ReadSingle
        fHighestHigh = oBin.ReadSingle
        fLowestLow = oBin.ReadSingle
        nADV = oBin.ReadInt16
        ' A fulcrum record of 0 or less means no fulcrum and is kept; an unmapped one becomes -1
        ' without dropping the order.
        nFulcrumRec = oBin.ReadInt32
        If nFulcrumRec > 0 Then nFulcrumRec = ConvertRecord(nFulcrumRec, adOriginalDates, adActualDates, bFulcrumFound)
        nFulcrumEndRec = oBin.ReadInt32
        If nFulcrumEndRec > 0 Then nFulcrumEndRec = ConvertRecord(nFulcrumEndRec, adOriginalDates, adActualDates, bFulcrumFound)
        nFulcrumDirection = oBin.ReadInt32

        Dim nNumStops As Integer = oBin.ReadInt32
        If nNumStops > 0 Then
            ReDim asStops(nNumStops - 1), afStopLevels(nNumStops - 1), abStopActive(nNumStops - 1)
            For n = 0 To nNumStops - 1
                asStops(n) = oBin.ReadString
                afStopLevels(n) = oBin.ReadSingle
                abStopActive(n) = oBin.ReadBoolean
            Next
        Else
            asStops = Nothing
            afStopLevels = Nothing
            abStopActive = Nothing
        End If

        Dim nNumPlans As Integer = oBin.ReadInt32
        ReDim aoOrderTradePlan(nNumPlans - 1)
        For n = 0 To nNumPlans - 1
            If oBin.ReadBoolean Then
                aoOrderTradePlan(n) = New COrderTradePlan
                aoOrderTradePlan(n).FromBinary(oBin, oConditionsMgr)
            End If
        Next

        Return bFound
    End Function

    ''' <summary>
    ''' Maps a saved record to the record with the same date in adActualDates (sorted), or -1.
    ''' A negative saved record stays as it is. bFound is cleared when a record is lost.
    ''' </summary>
    Private Shared Function ConvertRecord(ByVal nRec As Integer, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date,
                                          ByRef bFound As Boolean) As Integer
        Dim nIndex As Integer

        If nRec < 0 OrElse adOriginalDates Is Nothing OrElse adActualDates Is Nothing Then Return nRec
        If nRec >= adOriginalDates.Length Then
            nIndex = -1
        Else
            nIndex = Array.BinarySearch(adActualDates, adOriginalDates(nRec))
        End If
        If nIndex < 0 Then
            bFound = False
            Return -1
        End If
        Return nIndex
    End Function
#End Region

End Class
