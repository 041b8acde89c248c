' Provides the shared base for measurements. A subclass computes one value per data record through
' Transform and supplies its own display name, parameters and thresholds. Plot calls Transform
' once for each record and draws the results as a black line on a fixed scale from -1 to 1. The
' INSMeasure members pass every interface call through to the matching public member. Transform is
' reached that way after its interface-typed arguments are cast to the concrete base classes.
' PlotType is sealed so that every measurement reports the measurement plot type.
Imports System.Drawing

Public MustInherit Class CMeasurementBase
    Inherits CPlottableBase
    Implements INSMeasure

#Region "Interface"
    Public MustOverride ReadOnly Property DisplayName() As String

    Default Public MustOverride Property Parameter(ByVal nParameter As Short) As Single

    Public MustOverride ReadOnly Property PositiveThreshold() As Single

    Public MustOverride ReadOnly Property NegativeThreshold() As Single

    Public MustOverride Function Transform(ByVal oDP As CNSDPBase, _
                                           ByVal oIndicators As CIndicatorLibBase, _
                                           ByVal nRec As Integer, _
                                           ByVal bCalculateMaxValue As Boolean, _
                                           ByVal dLastTradeDate As Date, _
                                           ByRef fValue As Single, _
                                           ByRef fMaxValue As Single) As Boolean

    Public MustOverride Function TransformAll(ByVal oDP As CNSDPBase, _
                                              ByVal oIndicators As CIndicatorLibBase, _
                                              ByRef afValue() As Single) As Boolean
#End Region

    Protected Sub New()
    End Sub

#Region "Instance methods"
    ''' <summary>
    ''' Plots the measurement values on a fixed scale from -1 to 1.
    ''' </summary>
    Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        ' A series needs at least two records to be drawn. With no data provider, or with zero or
        ' one record, the method returns without touching oPlot.
        If oDP Is Nothing OrElse Not (oDP.NumRec > 1) Then
            Return
        End If

        ' VB array bounds are inclusive, so NumRec - 1 gives exactly one slot per record, indexed
        ' 0 to NumRec - 1.
        Dim afValues(oDP.NumRec - 1) As Single
        Dim afMin(oDP.NumRec - 1) As Single
        Dim afMax(oDP.NumRec - 1) As Single
        Dim fValue As Single
        Dim fMaxValue As Single
        Dim nRec As Integer

        For nRec = 0 To oDP.NumRec - 1
            ' The Boolean result is not checked. bCalculateMaxValue is False, so fMaxValue is not
            ' used here. fValue is declared outside the loop and passed ByRef, so a call that
            ' leaves it unassigned keeps the value from the previous record.
            Transform(oDP, oIndicators, nRec, False, Now, fValue, fMaxValue)
            afValues(nRec) = fValue
            ' Every record gets the same bounds of -1 and 1. These arrays fix the vertical scale,
            ' so it does not depend on the data.
            afMin(nRec) = -1
            afMax(nRec) = 1
        Next nRec

        With oPlot
            ' Sets up the scale with five gridlines at -1, -0.5, 0, 0.5 and 1, each paired by
            ' position with its label, in the colour of line slot 0.
            .PlotFullScaleCustom(5, New Single() {-1, -0.5, 0, 0.5, 1}, New String() {"-1", "-0.5", "0", "0.5", "1"}, afMin, afMax, False, ColorTranslator.ToWin32(LineColor(0)))
        End With
        ' Draws the whole series from record 0 to the last one in black, using line style and
        ' width slot 0, against the same -1 to 1 bounds passed to the scale call.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, ColorTranslator.ToWin32(Color.Black), LineStyle(0), LineWidth(0), afMin, afMax)
    End Sub
#End Region

#Region "Instance Properties"
    Public Overridable ReadOnly Property ProgID() As String
        Get
            Dim sProgID As String

            ' ToString gives the namespace-qualified name. InStr is 1-based, so using it as a
            ' 0-based Substring start drops everything through the first dot. Example:
            ' "CallaRo.CFoo" gives position 7 and then "CFoo". "A.B.CFoo" gives "B.CFoo".
            sProgID = Me.GetType().ToString()
            ' When the type name has no dot, it is returned whole.
            If InStr(sProgID, ".", CompareMethod.Text) > 0 Then
                sProgID = sProgID.Substring(InStr(sProgID, ".", CompareMethod.Text))
            End If
            Return sProgID
        End Get
    End Property
#End Region

#Region "INSMeasure"
    ''' <summary>
    ''' Each INSMeasure member below only forwards to the public member of the same meaning, so
    ''' subclasses override those and never these.
    ''' </summary>
    Private ReadOnly Property INSMeasure_Name() As String Implements INSMeasure.Name
        Get
            Return Name
        End Get
    End Property

    Private ReadOnly Property INSMeasure_DisplayName() As String Implements INSMeasure.DisplayName
        Get
            Return DisplayName
        End Get
    End Property

    Private Sub INSMeasure_Dispose() Implements INSMeasure.Dispose
        Dispose()
    End Sub

    Private ReadOnly Property INSMeasure_NegativeThreshold() As Single Implements INSMeasure.NegativeThreshold
        Get
            Return NegativeThreshold
        End Get
    End Property

    Private ReadOnly Property INSMeasure_PositiveThreshold() As Single Implements INSMeasure.PositiveThreshold
        Get
            Return PositiveThreshold
        End Get
    End Property

    Private Property INSMeasure_Parameter(ByVal nParameter As Short) As Single Implements INSMeasure.Parameter
        Get
            ' Me(nParameter) goes through the default Parameter property, so reads and writes land
            ' in the subclass implementation.
            Return Me(nParameter)
        End Get
        Set(ByVal fValue As Single)
            Me(nParameter) = fValue
        End Set
    End Property

    Private Function INSMeasure_Transform(ByVal oDP As INSDP, _
                                          ByVal oIndicators As INSIndicatorLib, _
                                          ByVal nRec As Integer, _
                                          ByVal bCalculateMaxValue As Boolean, _
                                          ByVal dLastTradeDate As Date, _
                                          ByRef fValue As Single, _
                                          ByRef fMaxValue As Single) As Boolean Implements INSMeasure.Transform
        ' CType on these reference types throws InvalidCastException unless the objects are
        ' CNSDPBase and CIndicatorLibBase instances or derive from them. Nothing passes through
        ' unchanged. fValue and fMaxValue stay ByRef all the way, so the caller sees the
        ' subclass's outputs.
        Return Transform(CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), nRec, bCalculateMaxValue, dLastTradeDate, fValue, fMaxValue)
    End Function
#End Region

#Region "CPlottable Interface"
    ''' <summary>
    ''' NotOverridable fixes the measurement plot type for every subclass.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeMeasurement
        End Get
    End Property
#End Region

End Class
