' Turns weekly COT commodity reports into per-bar net positions and exposes them as six indicator
' arrays through the CCalculationsBase interface. Calculate reads the bar dates from the COTDPBase
' and the reports from its COTCmdtyData. It gives each bar the report in force on its date. From
' that it fills five Single arrays and one Integer array of bar indexes that fall on a report
' date. The five Single arrays are the commercial, non-commercial and unreportable net longs, plus
' the per-bar min and max of those three. In every array accessor, indexes 0 to 4 address the
' Single arrays and 5 the Integer array. Calculate or the Set methods must fill the fields before
' reads return data. Most parameter, date, trend-line and pivot members raise E_NOTIMPL.
Option Strict On
Option Explicit On

Imports CallaRo

<Microsoft.VisualBasic.ComClass("D05DDEA5-CE86-4DAC-A662-3B1BD9105FFA", "A38BA007-8657-4EBE-9DB8-8D4CEF69415B")> Public NotInheritable Class CCalc_DPCOTData
    Inherits CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Holds the bar count while Calculate runs, then becomes one past the last bar that took a
    ''' report; ArrayNumRec reports it for arrays 0 to 4.
    ''' </summary>
    Private mnRecs As Integer        'Number of array records
    ''' <summary>
    ''' Count of valid entries at the front of manWeekDPRecs, reported by ArrayNumRec for array 5.
    ''' </summary>
    Private mnWeekRecs As Integer    'Number of week records

    Private mafNetLongCommercial() As Single
    Private mafNetLongNonCommercial() As Single
    Private mafNetLongUnreportable() As Single
    ''' <summary>
    ''' Per bar, the smallest and largest of the three net values; for example nets of 100, -40 and
    ''' 30 give a min of -40 and a max of 100.
    ''' </summary>
    Private mafMin() As Single
    Private mafMax() As Single
    ''' <summary>
    ''' Bar indexes, in ascending order, whose date equals the date of the report they take.
    ''' </summary>
    Private manWeekDPRecs() As Integer

    ''' <summary>
    ''' Stored here and copied by Clone, but Calculate does not read it.
    ''' </summary>
    Private mnTerm As enuTerm

    ''' <summary>
    ''' Only array 5 holds Integer data; any other index raises E_NOTIMPL.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Select Case nArrayIndex
            Case 5
                ArrayIntegerData = CopyArray(manWeekDPRecs)
            Case Else
                'Invalid argument
                Err.Raise(E_NOTIMPL)
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0 : ArrayName = "Net Long Commercial"
                Case 1 : ArrayName = "Net Long Non-Commercial"
                Case 2 : ArrayName = "Net Long Unreportable"
                Case 3 : ArrayName = "Net Min"
                Case 4 : ArrayName = "Net Max"
                Case 5 : ArrayName = "Week DP Records"

                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A bad index here throws ArgumentOutOfRangeException, unlike the other accessors, which raise
    ''' E_NOTIMPL.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Select Case nArrayIndex
            Case 0 : Return enumCalculationArrayType.DataSingle
            Case 1 : Return enumCalculationArrayType.DataSingle
            Case 2 : Return enumCalculationArrayType.DataSingle
            Case 3 : Return enumCalculationArrayType.DataSingle
            Case 4 : Return enumCalculationArrayType.DataSingle
            Case 5 : Return enumCalculationArrayType.DataInteger

            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Select Case nArrayIndex
                ' Every index below 5 gets the bar-aligned length; index 5 gets the week record
                ' count, which is normally smaller.
                Case Is < 5 : Return mnRecs
                Case Is < 6 : Return mnWeekRecs
                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Select Case nArrayIndex
            Case 0 : ArraySingleData = CopyArray(mafNetLongCommercial)
            Case 1 : ArraySingleData = CopyArray(mafNetLongNonCommercial)
            Case 2 : ArraySingleData = CopyArray(mafNetLongUnreportable)
            Case 3 : ArraySingleData = CopyArray(mafMin)
            Case 4 : ArraySingleData = CopyArray(mafMax)
            Case Else
                'Invalid argument
                Err.Raise(E_NOTIMPL)
        End Select
    End Function

    ''' <summary>
    ''' Walks bars and reports together in one forward pass, writing values only for bars that fall
    ''' inside a report's week, then trims each array to what was filled.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        Dim nIndex, x As Integer
        Dim oDPData As CCOTCommodityDataBase

        Try

            oDPData = oDP.COTCmdtyData
            ' With no report object or no reports, every field is left as an earlier run set it.
            If oDPData Is Nothing = True Then Exit Sub
            If oDPData.NumRecs = 0 Then Exit Sub

            ' The arrays are first sized to the full bar count so any bar index can be written,
            ' and are cut down after the walk.
            mnRecs = oDP.NumRec
            Dim fCL, fNCL, fUL As Single
            Dim fNetMax, fNetMin, fNet As Single
            Dim dDates() As Date
            Dim bFound As Boolean
            ' nNumRec ends as one past the last matched bar; bars before it that matched nothing
            ' keep zero in every Single array.
            Dim nNumRec As Integer = 0
            Dim nNumWeekRecs As Integer = 0

            dDates = oDP.ArrDate
            If Not dDates Is Nothing = True Then

                ReDim mafNetLongCommercial(mnRecs - 1)
                ReDim mafNetLongNonCommercial(mnRecs - 1)
                ReDim mafNetLongUnreportable(mnRecs - 1)
                ReDim mafMin(mnRecs - 1)
                ReDim mafMax(mnRecs - 1)
                ReDim manWeekDPRecs(mnRecs - 1)

                For x = 0 To oDP.NumRec - 1
                    bFound = False
                    ' nIndex is never reset between bars, so the walk only moves forward. Bar
                    ' dates and report dates must both be in ascending order. The bound stops one
                    ' short of the end because the test reads report nIndex + 1. Once nIndex
                    ' reaches the last report, no later bar can match. A bar dated before report
                    ' nIndex stops the walk, so bars before the first report take none.
                    While nIndex < oDPData.NumRecs - 1 And bFound = False And dDates(x).Date >= oDPData.Date(nIndex).Date
                        ' Example: reports are dated the 1st, 8th and 15th, with daily bars. Bars
                        ' 1 to 7 match report 0, and bar 1 is listed as a week record. At bar 8
                        ' this test fails because 8 is not below 8, so nIndex moves to 1. The
                        ' retest then matches and lists bar 8. At bar 15 nIndex moves to 2, the
                        ' loop bound ends the walk, and bars from the 15th on take no values.
                        If dDates(x).Date >= oDPData.Date(nIndex).Date And dDates(x).Date < oDPData.Date(nIndex + 1).Date Then
                            ' Net is long minus short for the report, so it is negative when
                            ' shorts exceed longs.
                            fNet = oDPData.CommercialLong(nIndex) - oDPData.CommercialShort(nIndex)
                            ' The commercial net seeds both extremes, so the min and max cover
                            ' exactly the three nets.
                            fNetMax = fNet
                            fNetMin = fNet
                            mafNetLongCommercial(x) = fNet

                            fNet = oDPData.NonCommercialLong(nIndex) - oDPData.NonCommercialShort(nIndex)
                            fNetMax = Math.Max(fNetMax, fNet)
                            fNetMin = Math.Min(fNetMin, fNet)
                            mafNetLongNonCommercial(x) = fNet

                            fNet = oDPData.UnreportableLong(nIndex) - oDPData.UnreportableShort(nIndex)
                            fNetMax = Math.Max(fNetMax, fNet)
                            fNetMin = Math.Min(fNetMin, fNet)
                            mafNetLongUnreportable(x) = fNet

                            mafMin(x) = fNetMin
                            mafMax(x) = fNetMax

                            bFound = True
                            nNumRec = x + 1
                            ' Every bar dated on the report day is listed, so several intraday
                            ' bars on that day each add an entry; a week with no bar on the report
                            ' date adds none.
                            If dDates(x).Date = oDPData.Date(nIndex).Date Then
                                manWeekDPRecs(nNumWeekRecs) = x
                                nNumWeekRecs += 1
                            End If
                        Else
                            ' Report nIndex is older than the bar's week, so the walk moves to the
                            ' next report and retests the same bar.
                            nIndex += 1
                        End If
                    End While
                Next
                ' Trimming uses the last matched bar, so unmatched bars after it are dropped but
                ' earlier gaps stay.
                mnRecs = nNumRec
                mnWeekRecs = nNumWeekRecs

                ' No bar matched, so the Single arrays are released and their readers get Nothing.
                If mnRecs = 0 Then
                    mafNetLongCommercial = Nothing
                    mafNetLongNonCommercial = Nothing
                    mafNetLongUnreportable = Nothing
                    mafMin = Nothing
                    mafMax = Nothing
                Else
                    ReDim Preserve mafNetLongCommercial(mnRecs - 1)
                    ReDim Preserve mafNetLongNonCommercial(mnRecs - 1)
                    ReDim Preserve mafNetLongUnreportable(mnRecs - 1)
                    ReDim Preserve mafMin(mnRecs - 1)
                    ReDim Preserve mafMax(mnRecs - 1)
                End If

                ' Week records are trimmed on their own count, which can be zero even when mnRecs
                ' is not.
                If mnWeekRecs = 0 Then
                    manWeekDPRecs = Nothing
                Else
                    ReDim Preserve manWeekDPRecs(mnWeekRecs - 1)
                End If

            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so fields can be left partway through an
            ' update.
            CallaRo.modOTError.LogError(ex, 0, "An exception was encountered while trying to Calculate " & Name)
        End Try
    End Sub

    ''' <summary>
    ''' Only Term carries over; the new instance has no computed arrays until its own Calculate
    ''' runs.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Dim oCalc As CCalculationsBase

        oCalc = New CCalc_DPCOTData
        oCalc.Term = (Term)

        Return oCalc

    End Function

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Select Case nArrayIndex
                Case 5
                    ' Indexes the array directly, so lRec must be below mnWeekRecs, and the array
                    ' is Nothing when no week records were found.
                    IntegerData = manWeekDPRecs(lRec)
                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 5
                    manWeekDPRecs(lRec) = Value
                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "COT Net Longs"
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            NumArrays = 6
        End Get
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            NumParameters = 0
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            ' Index 0 is accepted and ignored even though NumParameters is 0; any other index
            ' raises.
            If nIndex <> 0 Then
                'invalid argument
                Err.Raise(E_NOTIMPL)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    ''' <summary>
    ''' Replaces the week-record array with what CopyArray returns for the given data; mnWeekRecs is
    ''' not updated here.
    ''' </summary>
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Select Case nArrayIndex
            Case 5
                manWeekDPRecs = CopyArray(anData)
            Case Else
                'Invalid argument
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub

    ''' <summary>
    ''' Replaces one Single array with what CopyArray returns; mnRecs is not updated, so callers
    ''' should pass arrays of the current length.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Select Case nArrayIndex
            Case 0 : mafNetLongCommercial = CopyArray(afData)
            Case 1 : mafNetLongNonCommercial = CopyArray(afData)
            Case 2 : mafNetLongUnreportable = CopyArray(afData)
            Case 3 : mafMin = CopyArray(afData)
            Case 4 : mafMax = CopyArray(afData)
            Case Else
                'Invalid argument
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As CallaRo.tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Select Case nArrayIndex
                ' Reads go straight to the arrays, so lRec must be below mnRecs, and each array is
                ' Nothing after a Calculate that matched no bars.
                Case 0 : Return mafNetLongCommercial(lRec)
                Case 1 : Return mafNetLongNonCommercial(lRec)
                Case 2 : Return mafNetLongUnreportable(lRec)
                Case 3 : Return mafMin(lRec)
                Case 4 : Return mafMax(lRec)
                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case nArrayIndex
                Case 0 : mafNetLongCommercial(lRec) = Value
                Case 1 : mafNetLongNonCommercial(lRec) = Value
                Case 2 : mafNetLongUnreportable(lRec) = Value
                Case 3 : mafMin(lRec) = Value
                Case 4 : mafMax(lRec) = Value
                Case Else
                    'Invalid argument
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Term = mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        'Invalid parameter
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            'Invalid parameter
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' The ID is the fixed name, so every instance reports the same value whatever its
            ' Term.
            UniqueID = Me.Name
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CallaRo.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CallaRo.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        'Invalid parameter
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        'Invalid parameter
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            UpdateOrder = 1
        End Get
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        'Invalid parameter
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        'Invalid parameter
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As String)
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Boolean)
            'invalid argument
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get

        End Get
        Set(ByVal Value As Date)

        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get

        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    ''' <summary>
    ''' Releases the five Single arrays.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mafNetLongCommercial = Nothing
        mafNetLongNonCommercial = Nothing
        mafNetLongUnreportable = Nothing
        mafMin = Nothing
        mafMax = Nothing
    End Sub

End Class
