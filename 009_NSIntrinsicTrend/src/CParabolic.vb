' Tracks alternating swing highs and lows in price bars, keeping the newest committed pivots at
' index 0 of parallel price and bar-index arrays. The constructor picks the first leg direction
' from the bar after nStart. bCalculatePivots is then called once per later bar, in order. Each
' call either extends the open leg's extreme or commits it as a pivot and reverses when price
' retreats by Sensitivity times ATR or crosses the opposite latest pivot. CSystemsLib reports this
' library's identity to its host base class.
Option Explicit On

Imports CallaRo.modMathFuncs

Friend Class CPivots

    ''' <summary>
    ''' 1 while a rising leg's high is pending, -1 while a falling leg's low is pending.
    ''' </summary>
    Public nPivotType As Integer
    ''' <summary>
    ''' Extreme of the open leg, not yet stored in the pivot arrays; nNewPivotBar holds its bar
    ''' index.
    ''' </summary>
    Public fNewPivot As Single
    Public nNewPivotBar As Integer
    Public anLowBar() As Integer
    Public afLowPivot() As Single
    Public anHighBar() As Integer
    Public afHighPivot() As Single
    Public bSignalOk As Boolean
    Public PivotCount As Integer
    Private TargetValue As Single
    Private fSense As Single
    Private nPivots As Single

    ''' <summary>
    ''' nStart + 1 must be a valid index. Older slots are seeded with the close at nStart so later
    ''' comparisons have values.
    ''' </summary>
    Public Sub New(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nStart As Integer, ByVal Sensitivity As Single)

        Dim i As Integer
        PivotCount = 5
        fSense = Sensitivity
        ReDim afHighPivot(PivotCount)
        ReDim afLowPivot(PivotCount)
        ReDim anHighBar(PivotCount)
        ReDim anLowBar(PivotCount)
        For i = 1 To PivotCount - 1
            afHighPivot(i) = afClose(nStart)
            afLowPivot(i) = afClose(nStart)
            anLowBar(i) = nStart
            anHighBar(i) = nStart
        Next
        ' A higher high at nStart + 1 opens an up leg, using that bar's low as the latest low
        ' pivot. Otherwise a down leg opens, using its high as the latest high pivot.
        If afHigh(nStart + 1) > afHigh(nStart) Then
            nPivotType = 1
            anLowBar(0) = nStart + 1
            afLowPivot(0) = afLow(nStart + 1)
            fNewPivot = afHigh(nStart + 1)
            nNewPivotBar = nStart + 1
        Else
            nPivotType = -1
            anHighBar(0) = nStart + 1
            afHighPivot(0) = afHigh(nStart + 1)
            fNewPivot = afLow(nStart + 1)
            nNewPivotBar = nStart + 1
        End If
        bSignalOk = False
        nPivots = 0.0
    End Sub

    ''' <summary>
    ''' Returns -1 when a high pivot is committed, 1 when a low pivot is committed, and 0 otherwise.
    ''' nRec must index every array, including afATR.
    ''' </summary>
    Public Function bCalculatePivots(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single,
                                     ByRef afATR() As Single, ByVal nRec As Integer) As Integer
        Dim l As Integer
        Dim i As Integer
        Dim ntmp As Integer
        Dim fHi As Single
        Dim fLow As Single
        Dim fClose As Single

        l = afLowPivot.Length
        ntmp = 0
        fHi = afHigh(nRec)
        fLow = afLow(nRec)
        fClose = afClose(nRec)
        If nPivotType > 0 Then
            If fHi > fNewPivot Then
                fNewPivot = fHi
                nNewPivotBar = nRec
                ntmp = 0
            Else
                ' Example: with a pending high of 110, fSense 2 and ATR 3, any high below 104
                ' reverses the leg. So does a low under the latest low pivot.
                If afHigh(nRec) < (afHigh(nNewPivotBar) - fSense * afATR(nRec)) Or afLow(nRec) < afLowPivot(0) Then
                    ' Shifts history back one slot, discarding the oldest, so slot 0 can take the
                    ' new high pivot.
                    For i = l - 1 To 1 Step -1
                        afHighPivot(i) = afHighPivot(i - 1)
                        anHighBar(i) = anHighBar(i - 1)
                    Next
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    ntmp = -1
                    nPivotType = -1
                    ' The current bar's low starts the new falling leg.
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    nPivots = nPivots + 1
                End If
            End If
        ElseIf nPivotType < 0 Then
            If fLow < fNewPivot Then
                fNewPivot = fLow
                nNewPivotBar = nRec
                ntmp = 0
            Else
                ' Mirror of the up-leg test: a rise past the pending low plus fSense times ATR, or
                ' a high above the latest high pivot.
                If afLow(nRec) > (afLow(nNewPivotBar) + fSense * afATR(nRec)) Or afHigh(nRec) > afHighPivot(0) Then
                    For i = l - 1 To 1 Step -1
                        afLowPivot(i) = afLowPivot(i - 1)
                        anLowBar(i) = anLowBar(i - 1)
                    Next
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    ntmp = 1
                    nPivotType = 1
                    fNewPivot = fHi
                    nNewPivotBar = nRec
                    nPivots = nPivots + 1
                End If
            End If
        End If
        ' Once set, bSignalOk stays true; nothing here clears it.
        If nPivots > 3 Then
            bSignalOk = True
        End If
        bCalculatePivots = ntmp
    End Function

End Class

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Const gnLibraryID As Integer = 249

    ''' <summary>
    ''' Hands the path and log file name to the shared error module.
    ''' </summary>
    Public Overrides Sub InitError(sPath As String, sLogFile As String)
       CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Intrinsic Trend"
        End Get
    End Property
End Class
