' Fills four per-bar arrays (a use-upper flag, an upper level, a use-lower flag and a lower level)
' for the data provider's symbol. The values come from a level store shared by all instances and
' matched to the provider's bars by calendar date. New loads that store once from a file beside
' the application. Calculate hands the provider's symbol, dates and record range to the shared
' Calc routine, which sizes the arrays and writes values for matching dates. The base-class
' accessors then expose the arrays by index: 0 and 2 are integer flags, 1 and 3 are single levels,
' and most other base members raise E_NOTIMPL.
Imports CallaRo

<ComClass("165D1570-491C-443D-9215-22A14CA299CE", "36071CBC-74E9-4E2D-B025-6B29ADF0F6DA")> _
Public NotInheritable Class CCalc_DPSWLevels
    Inherits CallaRo.CCalculationsBase
    Implements System.IDisposable

    ''' <summary>
    ''' File name only; New joins it to the application path.
    ''' </summary>
    Friend Const SWLEVELSDATABASE As String = "SWLvls.mdb"

    ''' <summary>
    ''' Shared across instances and created by the first constructor that finds the file. While it
    ''' is Nothing, Calc leaves every array and the record count as they were.
    ''' </summary>
    Private Shared moSWLevels As CSWLevels

    Private mnRecs As Integer    'Current size of all the arrays.
    ''' <summary>
    ''' Flag arrays hold 1 or 0 per bar, indexed like the provider's records; the matching level
    ''' arrays hold 0 wherever the flag is 0.
    ''' </summary>
    Private manUseUpperLvl() As Integer
    Private mafUpperLvl() As Single
    Private manUseLowerLvl() As Integer
    Private mafLowerLvl() As Single

    ''' <summary>
    ''' Only stored and copied by Clone; Calc does not read it.
    ''' </summary>
    Private mnTerm As CallaRo.enuTerm

    Public Sub New()

        Dim sSWLevelsDatabase As String

        sSWLevelsDatabase = PelviLix.modAppUtils.AppPath & "\" & SWLEVELSDATABASE

        ' The store is created only once it is Nothing and the file exists. If the file is absent,
        ' a later instance tries again; once the store exists, instances reuse it.
        If moSWLevels Is Nothing And PelviLix.modAppUtils.FileExists(sSWLevelsDatabase) = True Then
            moSWLevels = New CSWLevels(sSWLevelsDatabase, False, True)
        End If

    End Sub

    ''' <summary>
    ''' Index mapping used by every accessor here: 0 and 2 are integer flag arrays, 1 and 3 are
    ''' single level arrays.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()

        Select Case nArrayIndex
            Case 0
                Return manUseUpperLvl
            Case 2
                Return manUseLowerLvl
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0
                    Return "Use Upper Level"
                Case 1
                    Return "Upper Level"
                Case 2
                    Return "Use Lower Level"
                Case 3
                    Return "Lower Level"
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other accessors, an unknown index here throws ArgumentOutOfRangeException rather
    ''' than raising E_NOTIMPL.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CallaRo.CCalculationsBase.enumCalculationArrayType

        Select Case nArrayIndex
            Case 0
                Return enumCalculationArrayType.CalcArray_Integer
            Case 1
                Return enumCalculationArrayType.CalcArray_Single
            Case 2
                Return enumCalculationArrayType.CalcArray_Integer
            Case 3
                Return enumCalculationArrayType.CalcArray_Single
            Case Else
                Throw New System.ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            ' All four arrays share one length, so any index below 4, negative values included,
            ' returns mnRecs.
            If nArrayIndex < 4 Then
                Return mnRecs
            Else
                Err.Raise(E_NOTIMPL)
            End If
        End Get
    End Property

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()

        Select Case nArrayIndex
            Case 1
                Return mafUpperLvl
            Case 3
                Return mafLowerLvl
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Function

    Public Overrides Sub Calculate(ByVal oDP As CallaRo.COTDPBase, ByVal lStartRec As Integer)

        ' The arrays and mnRecs go ByRef so Calc can resize them in place and record the new
        ' length; the last record index is NumRec - 1.
        Call CCalc_DPSWLevels.Calc(oDP.Symbol, lStartRec, oDP.NumRec - 1, oDP.ArrDate, manUseUpperLvl, mafUpperLvl, manUseLowerLvl, mafLowerLvl, mnRecs)

    End Sub

    Public Overrides Function Clone() As CallaRo.CCalculationsBase

        Dim oNew As CallaRo.CCalculationsBase

        ' Only the term is copied; the new instance has no arrays until its own Calculate runs.
        oNew = New CCalc_DPSWLevels
        oNew.Term = mnTerm
        Return oNew

    End Function

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Select Case nArrayIndex
                Case 0
                    Return manUseUpperLvl(lRec)
                Case 2
                    Return manUseLowerLvl(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select

        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 0
                    manUseUpperLvl(lRec) = Value
                Case 2
                    manUseLowerLvl(lRec) = Value
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select

        End Set
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "SW Levels"
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            ' Matches the four indexes 0 to 3 handled by the array accessors.
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            ' Index 0 is accepted silently and nothing is stored, since the calculation has no
            ' parameters.
            Select Case nIndex
                Case 0
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

        Select Case nArrayIndex
            Case 0
                ' Stores a copy, so later changes to the caller's array do not reach this
                ' instance.
                manUseUpperLvl = anData.Clone
            Case 2
                manUseLowerLvl = anData.Clone
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select

    End Sub

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

        Select Case nArrayIndex
            Case 1
                mafUpperLvl = afData.Clone
            Case 3
                mafLowerLvl = afData.Clone
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select


    End Sub

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As CallaRo.tTrendLine)

        Err.Raise(E_NOTIMPL)

    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Select Case nArrayIndex
                Case 1
                    Return mafUpperLvl(lRec)
                Case 3
                    Return mafLowerLvl(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select

        End Get
        Set(ByVal Value As Single)
            Select Case nArrayIndex
                Case 1
                    mafUpperLvl(lRec) = Value
                Case 3
                    mafLowerLvl(lRec) = Value
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select

        End Set
    End Property

    Public Overrides Property Term() As CallaRo.enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal Value As CallaRo.enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As CallaRo.tTrendLine
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As CallaRo.tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' No parameters vary the output, so the name alone identifies the calculation.
            Return Name
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CallaRo.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CallaRo.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

        Err.Raise(E_NOTIMPL)

    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean

        Err.Raise(E_NOTIMPL)

    End Function

    Public Overrides ReadOnly Property UpdateOrder As Integer
        Get
            Return 1
        End Get
    End Property


    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(nArrayIndex As Short, ByRef adData() As Date)

        Err.Raise(E_NOTIMPL)

    End Sub

    Public Overrides Function ArrayDateData(nArrayIndex As Integer) As Date()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overrides Property StringValue(nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As String)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property BooleanValue(nParam As Integer) As Boolean
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Boolean)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(nParam As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DoubleValue(nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Double)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    ''' <summary>
    ''' Walks the provider's dates from nStartRec and the symbol's level records together, writing
    ''' flags and levels for each bar whose date matches a level record.
    ''' </summary>
    Private Shared Sub Calc(ByVal sSymbol As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal adDates() As Date, ByRef anUseUpperLvl() As Integer, ByRef afUpperLvl() As Single, ByRef anUseLowerLvl() As Integer, ByRef afLowerLvl() As Single, ByRef nRecs As Integer)

        Dim oSWLevels As CSWLevelData
        Dim i As Integer
        Dim j As Integer

        ' An empty provider (NumRec 0 gives nEndRec -1) clears all arrays and the count.
        If nEndRec < 0 Then
            nRecs = 0
            anUseUpperLvl = Nothing
            afUpperLvl = Nothing
            anUseLowerLvl = Nothing
            afLowerLvl = Nothing
        Else
            ' An absent store or an unknown symbol leaves the arrays and nRecs unchanged.
            If Not moSWLevels Is Nothing Then
                oSWLevels = moSWLevels(sSymbol)
                i = nStartRec
                j = 0
                If Not oSWLevels Is Nothing Then

                    ' Arrays are resized only when the bar count changes. Preserve keeps values
                    ' already written for earlier bars, so a run from a later nStartRec updates
                    ' only the newer bars. Bars with no matching level record keep their previous
                    ' values, which is zero for newly allocated slots.
                    If nRecs <> nEndRec + 1 Then
                        nRecs = nEndRec + 1
                        ReDim Preserve anUseUpperLvl(nEndRec)
                        ReDim Preserve afUpperLvl(nEndRec)
                        ReDim Preserve anUseLowerLvl(nEndRec)
                        ReDim Preserve afLowerLvl(nEndRec)
                    End If

                    ' Skips level records dated before the starting bar; the merge relies on both
                    ' date sequences being in ascending order.
                    While j < oSWLevels.NumRecs AndAlso adDates(i).Date > oSWLevels(j).Date
                        j += 1
                    End While

                    ' Example with bar dates 1, 2, 3, 5 and level dates 2, 4, 5, starting at 0.
                    ' Bar 1 has no match. Bar 2 matches level record 0. For bar 3, j advances to
                    ' date 4, so there is no match. For bar 5, j advances to date 5, which
                    ' matches. The walk then stops at i = 4.
                    While i <= nEndRec And j < oSWLevels.NumRecs
                        If adDates(i).Date = oSWLevels(j).Date Then
                            ' IIf returns an Object, which is converted to Integer on assignment.
                            anUseUpperLvl(i) = IIf(oSWLevels.UsesUpperLvl(j), 1, 0)
                            anUseLowerLvl(i) = IIf(oSWLevels.UsesLowerLvl(j), 1, 0)
                            ' The level is written only when its flag is set; otherwise it is
                            ' zeroed so stale values do not remain.
                            If anUseUpperLvl(i) = 1 Then
                                afUpperLvl(i) = oSWLevels.UpperLvl(j)
                            Else
                                afUpperLvl(i) = 0
                            End If
                            If anUseLowerLvl(i) = 1 Then
                                afLowerLvl(i) = oSWLevels.LowerLvl(j)
                            Else
                                afLowerLvl(i) = 0
                            End If
                        End If

                        i += 1

                        ' The i <= nEndRec test stops the date lookup from indexing past the last
                        ' bar after the final increment.
                        While j < oSWLevels.NumRecs AndAlso i <= nEndRec AndAlso adDates(i).Date > oSWLevels(j).Date
                            j += 1
                        End While

                    End While

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Releases only this instance's arrays; the shared level store stays loaded for other
    ''' instances.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        manUseUpperLvl = Nothing
        mafUpperLvl = Nothing
        manUseLowerLvl = Nothing
        mafLowerLvl = Nothing

    End Sub

End Class
