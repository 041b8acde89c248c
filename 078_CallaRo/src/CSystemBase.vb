' Abstract base for trading systems that bridges IOTSystem to typed overridable methods: each
' interface call rejects an empty record range where it has one, casts its arguments to the
' project's base classes, asks AdjustDP, and only then calls the subclass's CreatePlot,
' CreateSignals or CalculateSystemMeasurements. It also keeps the system's class and a list of
' named measurements, which subclasses fill through the two protected initializers and callers
' read by index or look up by name.
Option Strict On
Option Explicit On

Public MustInherit Class CSystemBase
    Inherits CPlottableBase
    Implements IOTSystem

    Private mnClass As enuSystemClass
    Protected mnNumMeasurements As Integer
    ''' <summary>
    ''' Holds the caller's array itself rather than a copy; only the first mnNumMeasurements entries
    ''' are searched.
    ''' </summary>
    Protected masSystemMeasurements() As String

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' mnClass is private and set only here, so a subclass that never calls this reports the enum's
    ''' zero value from Class.
    ''' </summary>
    Protected Sub InitializeSystem(ByVal nClass As enuSystemClass)

        mnClass = nClass

    End Sub

    Protected Sub InitializeSystemMeasurements(ByVal nNumber As Integer, ByVal asMeasurementNames() As String)
        ' nNumber must not exceed the array's length, since lookups index up to nNumber - 1
        ' without checking the array's bounds.
        mnNumMeasurements = nNumber
        masSystemMeasurements = asMeasurementNames
    End Sub

    Public Overridable ReadOnly Property AdvisorText() As String Implements IOTSystem.AdvisorText
        Get
            ' The article comes from the first character only, and only upper-case vowels count:
            ' "Oscillator" gives "an Oscillator" but "oscillator" gives "a oscillator"; an empty
            ' Name throws because Chars(0) does not exist.
            Select Case Me.Name.Chars(0)
                Case "A"c, "E"c, "I"c, "O"c, "U"c
                    Return ("an " & Name)

                Case Else
                    Return ("a " & Name)
            End Select

        End Get
    End Property

    Public ReadOnly Property [Class]() As enuSystemClass Implements IOTSystem.Class
        Get
            Return (mnClass)
        End Get
    End Property

    Public ReadOnly Property NumMeasurements() As Integer Implements IOTSystem.NumMeasurements
        Get
            Return (mnNumMeasurements)
        End Get
    End Property

    Public ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String Implements IOTSystem.MeasurementName
        Get
            Return (masSystemMeasurements(nIndex))
        End Get
    End Property

    Public Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer Implements IOTSystem.GetMeasurementIndex
        Dim nLoop As Integer

        ' Linear scan returning the first exact match, so a duplicated name always resolves to its
        ' lower index; a count of zero skips the loop and gives -1.
        For nLoop = 0 To mnNumMeasurements - 1
            If masSystemMeasurements(nLoop) = sMeasurementName Then
                Return (nLoop)
            End If
        Next nLoop

        Return (-1)
    End Function

    Public MustOverride Sub CreatePlot(ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase)

    Public MustOverride Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase)

    Public Overridable Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal nIndex As Integer, _
                ByRef afMeasurement() As Single)

        '   does nothing by default.  custom systems should 
        '   just add code to overwrite this and add their own
        '   measurements
    End Sub

    ''' <summary>
    ''' The system's entry-filter data (long and short arrays, and a stop where it gives one), as an
    ''' indicator's GetEntryFilterData gives it (076's SignalsEngine asks each system). None by
    ''' default: a system that gives some overrides this.
    ''' </summary>
    Public Overridable Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef oStop As CStopBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' The ByRef outputs are left as passed, so callers should read them only after a True
        ' result.
        Return False
    End Function


#Region " IOTSystem Returns Proper Types "

    Private Sub CreatePlot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot) Implements IOTSystem.CreatePlot
        Dim oDPBase As CNSDPBase = DirectCast(oDP, CNSDPBase)

        ' When AdjustDP reports False, the subclass's CreatePlot is never called and the plot is
        ' left untouched.
        If Not AdjustDP(oDPBase) Then
            Return
        End If

        CreatePlot(oDPBase, DirectCast(oSignals, CSignalsBase), DirectCast(oIndicators, CIndicatorLibBase), DirectCast(oPlot, CSystemPlotBase))

    End Sub

    Private Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib) Implements IOTSystem.CreateSignals

        ' A range whose end precedes its start returns before any cast or provider adjustment;
        ' equal start and end still runs for that single record.
        If lEndRec < lStartRec Then
            Return
        End If

        Dim oDPBase As CNSDPBase = DirectCast(oDP, CNSDPBase)

        If Not AdjustDP(oDPBase) Then
            Return
        End If


        CreateSignals(lStartRec, lEndRec, oDPBase, DirectCast(oSignals, CSignalsBase), DirectCast(oIndicators, CIndicatorLibBase))

    End Sub

    Private Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, _
                 ByVal lEndRec As Integer, _
                 ByVal oDP As INSDP, _
                 ByVal oSignals As IOTSignals, _
                 ByVal oIndicators As INSIndicatorLib, _
                 ByVal nIndex As Integer, _
                 ByRef afMeasurement() As Single) Implements IOTSystem.CalculateSystemMeasurements

        ' Same guards as CreateSignals: nothing is written to afMeasurement when the range is
        ' empty or AdjustDP fails.
        If lEndRec < lStartRec Then
            Return
        End If

        Dim oDPBase As CNSDPBase = DirectCast(oDP, CNSDPBase)

        If Not AdjustDP(oDPBase) Then
            Return
        End If

        CalculateSystemMeasurements(lStartRec, lEndRec, oDPBase, DirectCast(oSignals, CSignalsBase), DirectCast(oIndicators, CIndicatorLibBase), nIndex, afMeasurement)

    End Sub

    ''' <summary>
    ''' NotOverridable, so every system subclass reports the system plot type.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As CallaRo.enuPlotType
        Get
            Return enuPlotType.enuPlotTypeSystem
        End Get
    End Property
#End Region

End Class
