' Base for indicators that records an indicator type and whether long and short entry data come in
' separate arrays. It builds a hash from the string form, the parameter values and the symbol. It
' also adapts the INSIndicator interface: interface arguments are cast to concrete base types, and
' AdjustDP is applied to the data object before the abstract GetEntryFilterData or Plot runs.
Option Explicit On 
Option Strict On

Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase
    Implements INSIndicator

    ' Variables
    Private mnIndicatorType As enuIndicatorType
    Private mbSeparate As Boolean = False

    Public Sub New()
        mnIndicatorType = enuIndicatorType.enuIndicatorTypeUnknown
    End Sub

    ' Initialize the indicator

    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType, bSignalsBased As Boolean)
        mnIndicatorType = nIndiType
        mbSignalsBased = bSignalsBased
    End Sub
    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType)
        ' Overload for indicators that are not signals-based; it passes False.
        InitializeIndicator(nIndiType, False)
    End Sub

    ' Prepare the filters and indicators required for support of entry filters
    Public MustOverride Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Public MustOverride Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ''' <summary>
    ''' Concatenates ToString, each parameter value as text and, when non-blank, the symbol, then
    ''' hashes that string. For example, ToString "X", parameters 14 and 2, and symbol "AB" hash the
    ''' string "X142AB".
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim sHash As String, nIndex As Integer
        sHash = ToString()
        For nIndex = 0 To NumParameters - 1
            sHash += CStr(ParameterValue(nIndex))
        Next
        If msSymbol IsNot Nothing AndAlso msSymbol.Trim.Length > 0 Then
            sHash += msSymbol
        End If
        Return sHash.GetHashCode
    End Function

    Public Overridable Property SeparateArrays() As Boolean
        Get
            Return mbSeparate
        End Get
        Set(value As Boolean)
            mbSeparate = value
        End Set
    End Property

#Region "Explicit Interface Implementations"

    Private Function INSIndicator_GetEntryFilterData(oDP As INSDP, oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements INSIndicator.GetEntryFilterData
        Dim oDPx As CNSDPBase

        oDPx = CType(oDP, CNSDPBase)
        ' When AdjustDP fails, the wrapper returns False without calling GetEntryFilterData, so
        ' the ByRef arrays and flag stay as the caller passed them.
        If Not AdjustDP(oDPx) Then
            Return False
        End If
        INSIndicator_GetEntryFilterData = Me.GetEntryFilterData(oDPx, CType(oIndicators, CIndicatorLibBase), afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

    Private Sub INSIndicator_Plot(oDP As INSDP, oIndicators As INSIndicatorLib, oPlot As IOTSystemPlot, oSignals As INSVoteLine) Implements INSIndicator.Plot
        Dim oDPx As CNSDPBase

        oDPx = CType(oDP, CNSDPBase)
        ' Plot has no result, so a failed AdjustDP skips plotting without any signal to the
        ' caller.
        If Not AdjustDP(oDPx) Then
            Return
        End If
        Me.Plot(oDPx, CType(oIndicators, CIndicatorLibBase), CType(oPlot, CSystemPlotExBase), CType(oSignals, CVoteLineBase))
    End Sub

    Public ReadOnly Property IndicatorType() As enuIndicatorType Implements INSIndicator.IndicatorType
        Get
            Return Me.mnIndicatorType
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeIndicator
        End Get
    End Property

End Class
