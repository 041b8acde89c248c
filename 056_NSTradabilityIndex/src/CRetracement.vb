' Custom indicator that reports how far price has moved back across the latest swing between two
' pivots, as a percentage of that swing, for a chosen term. indRetracement first loads peak and
' valley arrays for each term from the data provider's pivot-point calculation. Then, for each
' bar, it rebuilds the pivot chains in one shared ARM2_PivotPoint object and reads the selected
' term's chain in GetValueOfRetracement. That read has to follow the GetPivotPionts calls for the
' same bar, because the next bar's calls overwrite the chain. Bars with too few pivots, or a swing
' of zero height, get FLT_FLOOR.
Imports CallaRo

Public Class CRetracement
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' Single's most negative value, written to bars with no retracement value.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38F
    Private Const TERM_MIN = 0
    Private Const TERM_MAX = 2

    ''' <summary>
    ''' Point starts at 2 because GetValueOfRetracement reads slots Point-2 through Point, and slot
    ''' 0 is the evaluated bar.
    ''' </summary>
    Private Const POINT_MIN = 2
    Private Const POINT_MAX = 6

    Public Sub New()

        Dim sParamNames(1) As String
        Dim anParamTypes(1) As enuParamType
        Dim nMin(1) As Single
        Dim nMax(1) As Single
        Dim nDefaults(1) As Single
        Dim nStep(1) As Single
        Dim bShowDefault(1) As Boolean
        'Prameter Display Settings
        Dim nDisplayMin(1) As Single
        Dim nDisplayMax(1) As Single
        Dim bDisplayAsPercent(1) As Boolean
        Dim anDecimalPlaces(1) As Integer
        Dim anOptionValues()() As Integer = {New Integer(2) {}, New Integer(2) {}}
        Dim asOptionNames()() As String = {New String(2) {}, New String(2) {}}


        sParamNames(0) = "Term"
        sParamNames(1) = "Point"

        anParamTypes(0) = enuParamType.ePTOptionList
        anParamTypes(1) = enuParamType.ePTInteger

        nMin(0) = TERM_MIN
        ' Term defaults to medium; the chosen enuTerm value is passed as the term index into
        ' ARM2_PivotPoint's arrays.
        nDefaults(0) = enuTerm.eMedium
        nMax(0) = TERM_MAX
        nStep(0) = 1

        nMin(1) = POINT_MIN
        nDefaults(1) = POINT_MIN
        nMax(1) = POINT_MAX
        nStep(1) = 1

        nDisplayMin(0) = TERM_MIN
        nDisplayMin(1) = POINT_MIN
        nDisplayMax(0) = TERM_MAX
        nDisplayMax(1) = POINT_MAX

        bDisplayAsPercent(0) = False
        bDisplayAsPercent(1) = False

        bShowDefault(0) = True
        bShowDefault(1) = False

        anDecimalPlaces(0) = 3
        anDecimalPlaces(1) = 0

        anOptionValues(0)(0) = enuTerm.eShort
        anOptionValues(0)(1) = enuTerm.eMedium
        anOptionValues(0)(2) = enuTerm.eLong

        asOptionNames(0)(0) = "Short"
        asOptionNames(0)(1) = "Medium"
        asOptionNames(0)(2) = "Long"


        Me.InitializeIndicator(enuIndicatorType.eINDCustomIndicator)

        InitializeDescription("Retracement", "RET", "")
        InitializeDisplaySettings(1)
        InitializeParameters(2, sParamNames, anParamTypes, nDefaults)
        InitializeParameterDisplaySettings(nDisplayMin, nDisplayMax, bShowDefault, anDecimalPlaces, anOptionValues, asOptionNames)
        InitializeOptimization(nMin, nMax, nStep, bDisplayAsPercent)
    End Sub
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase,
                              ByVal oIndicators As CallaRo.CIndicatorLibBase,
                              ByVal oPlot As CallaRo.CSystemPlotExBase,
                              ByVal oSignals As CallaRo.CVoteLineBase)

        Dim arr As Single()

        'if there is no data, then exit
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' Nothing is drawn when the computation fails; the same array serves as the data and scale
        ' arguments.
        If indRetracement(oDP, arr) = True Then

            oPlot.PlotFullScaleAuto(arr, arr)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, arr, manLineColor(0), manLineStyle(0), manLineWidth(0), arr, arr)

        End If

    End Sub
    ''' <summary>
    ''' The messages hard-code the limits, so they must be updated together with the constants.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ValidParameters = False
        If mafParamValue(0) < TERM_MIN Or mafParamValue(0) > TERM_MAX Then
            sErrorDescription = "Term can be 0, 1 or 2."
            Exit Function
        End If

        If mafParamValue(1) < POINT_MIN Or mafParamValue(1) > POINT_MAX Then
            sErrorDescription = "Point must be between 2 and 6."
            Exit Function
        End If

        ValidParameters = True

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase,
                                                 ByVal oIndicators As CallaRo.CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        'if there is no data, then exit
        If oDP.NumRec <= 0 Then
            GetEntryFilterData = False
            Exit Function
        End If


        ' The short filter is a clone of the long one, and bSeperateArrays False marks them as
        ' identical.
        GetEntryFilterData = indRetracement(oDP, afLongIndicator)
        If (GetEntryFilterData = True) Then
            afShortIndicator = afLongIndicator.Clone
        End If

        bSeperateArrays = False

    End Function

    ''' <summary>
    ''' Returns True with one value per bar once pivot data loads. It returns False without
    ''' allocating on missing data, out-of-range parameters or when no pivot arrays load.
    ''' </summary>
    Private Function indRetracement(ByVal oDP As CallaRo.CNSDPBase,
                              ByRef afIndicator() As Single) As Boolean

        Dim oPivotPoint As New ARM2_PivotPoint
        Dim nToday As Integer
        Dim anShortPPivots() As Integer
        Dim anMediumPPivots() As Integer
        Dim anLongPPivots() As Integer
        Dim anShortVPivots() As Integer
        Dim anMediumVPivots() As Integer
        Dim anLongVPivots() As Integer

        If oDP.NumRec <= 0 Then
            indRetracement = False
            Exit Function
        End If

        If mafParamValue(0) < TERM_MIN Or mafParamValue(0) > TERM_MAX Or
           mafParamValue(1) < POINT_MIN Or mafParamValue(1) > POINT_MAX Then
            indRetracement = False
            Exit Function
        End If

        Dim afOpen() As Single = oDP.ArrOpen
        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afVolume() As Single = oDP.ArrVolume

        ' Proceeds if at least one of the six arrays was loaded; for a term with a missing array,
        ' GetPivotPionts leaves the chain empty, so that term yields FLT_FLOOR.
        If GetPivotArrays(oDP, anShortPPivots, anMediumPPivots, anLongPPivots,
                          anShortVPivots, anMediumVPivots, anLongVPivots) = True Then
            With oDP

                ReDim afIndicator(.NumRec - 1)
                For nToday = 0 To .NumRec - 1

                    ' All three terms are rebuilt for every bar although only the selected one is
                    ' read; each call overwrites that term's row in oPivotPoint.
                    oPivotPoint.GetPivotPionts(nToday, .NumRec - 1, afClose, afHigh, afLow, anShortPPivots, anShortVPivots, enuTerm.eShort)
                    oPivotPoint.GetPivotPionts(nToday, .NumRec - 1, afClose, afHigh, afLow, anMediumPPivots, anMediumVPivots, enuTerm.eMedium)
                    oPivotPoint.GetPivotPionts(nToday, .NumRec - 1, afClose, afHigh, afLow, anLongPPivots, anLongVPivots, enuTerm.eLong)

                    ' Parameter 0 (Term) picks which chain to read and parameter 1 (Point) picks
                    ' the slots within it.
                    afIndicator(nToday) = GetValueOfRetracement(afHigh, afLow, afClose, CInt(mafParamValue(0)),
                                                                oPivotPoint, CInt(mafParamValue(1)))

                Next
            End With
            indRetracement = True
        Else
            indRetracement = False
        End If

    End Function

    ''' <summary>
    ''' Returns True if any of the six arrays came back non-Nothing, so partial data still counts as
    ''' success.
    ''' </summary>
    Private Function GetPivotArrays(ByVal oDP As CallaRo.CNSDPBase,
                                    ByRef anShortPPivots() As Integer,
                                    ByRef anMediumPPivots() As Integer,
                                    ByRef anLongPPivots() As Integer,
                                    ByRef anShortVPivots() As Integer,
                                    ByRef anMediumVPivots() As Integer,
                                    ByRef anLongVPivots() As Integer) As Boolean

        Dim oIOTDP As IOTDP = oDP
        anShortPPivots = GetPivotArray(oIOTDP, enuTerm.eShort, enuPivotType.enuPivotTypePeak)
        anMediumPPivots = GetPivotArray(oIOTDP, enuTerm.eMedium, enuPivotType.enuPivotTypePeak)
        anLongPPivots = GetPivotArray(oIOTDP, enuTerm.eLong, enuPivotType.enuPivotTypePeak)

        anShortVPivots = GetPivotArray(oIOTDP, enuTerm.eShort, enuPivotType.enuPivotTypeValley)
        anMediumVPivots = GetPivotArray(oIOTDP, enuTerm.eMedium, enuPivotType.enuPivotTypeValley)
        anLongVPivots = GetPivotArray(oIOTDP, enuTerm.eLong, enuPivotType.enuPivotTypeValley)

        Return (anShortPPivots IsNot Nothing) Or (anMediumPPivots IsNot Nothing) Or (anLongPPivots IsNot Nothing) Or
               (anShortVPivots IsNot Nothing) Or (anMediumVPivots IsNot Nothing) Or (anLongVPivots IsNot Nothing)

    End Function

    ''' <summary>
    ''' Requests the provider's pivot-point calculation for the term and takes the integer array
    ''' indexed by the pivot type value, 0 for peaks and 1 for valleys. Returns Nothing when that
    ''' array is Nothing.
    ''' </summary>
    Private Function GetPivotArray(ByVal oIOTDP As IOTDP, ByVal nSystemTerm As enuTerm, ByVal nPivotType As enuPivotType) As Integer()

        Dim anPPivots() As Integer = Nothing
        Dim nParams() As Single = {1}
        Dim atPivots As Array = oIOTDP.GetDPCalculation(enuDPCalculationType.ePivotPoints, nSystemTerm, nParams).ArrayIntegerData(nPivotType)

        If atPivots IsNot Nothing Then
            ' Copies into a new Integer array sized to the first dimension, so later reads use
            ' this method's own array.
            ReDim anPPivots(atPivots.GetLength(0) - 1)
            atPivots.CopyTo(anPPivots, 0)
        End If
        Return anPPivots
    End Function

    ''' <summary>
    ''' Reads three consecutive slots of the term's chain: slot nPPoint-2 supplies the bar whose
    ''' close is measured, nPPoint-1 the newer pivot and nPPoint the older pivot. Because slots run
    ''' newest first, Point 2 measures the evaluated bar's close (slot 0) against the latest swing.
    ''' </summary>
    Private Function GetValueOfRetracement(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single,
                                        ByVal nTerm As CallaRo.enuTerm, ByVal oPivotPoint As ARM2_PivotPoint,
                                        ByVal nPPoint As Integer) As Single

        Dim nTodayIndex As Integer
        Dim nLastPivotIndex As Integer
        Dim nThisPivotIndex As Integer
        Dim nLastPivotType As Integer
        Dim fRetracement As Single = 0

        ' A Point below 2 would index slot -1.
        If nPPoint - 2 < 0 Then
            GetValueOfRetracement = FLT_FLOOR
            Exit Function
        End If

        ' The chain must hold at least nPPoint pivots; an empty chain, with anFound 0, always
        ' fails here.
        If oPivotPoint.anFound(nTerm) < nPPoint Then
            GetValueOfRetracement = FLT_FLOOR
            Exit Function
        End If

        nTodayIndex = oPivotPoint.anPoint(nTerm, nPPoint - 2)
        nLastPivotIndex = oPivotPoint.anPoint(nTerm, nPPoint - 1)
        nThisPivotIndex = oPivotPoint.anPoint(nTerm, nPPoint)
        nLastPivotType = oPivotPoint.anType(nTerm, nPPoint - 1)

        ' The newer pivot is a valley after an older peak, so the value is the close's rise above
        ' the valley as a percent of the peak-to-valley drop: 0 at the valley and 100 at the peak.
        ' Example: peak high 120, valley low 100 and close 110 give 50.
        If nLastPivotType = enuPivotType.enuPivotTypeValley Then

            If afHigh(nThisPivotIndex) <> afLow(nLastPivotIndex) Then
                fRetracement = 100 * (afClose(nTodayIndex) - afLow(nLastPivotIndex)) / (afHigh(nThisPivotIndex) - afLow(nLastPivotIndex))
            Else
                GetValueOfRetracement = FLT_FLOOR
                Exit Function
            End If
        Else

            ' The newer pivot is a peak after an older valley, so the value is the close's
            ' distance from the peak as a percent of the swing: 0 at the peak and -100 at the
            ' valley. Example: high 120, low 100 and close 115 give -25.
            If afHigh(nLastPivotIndex) <> afLow(nThisPivotIndex) Then

                fRetracement = (afClose(nTodayIndex) - afHigh(nLastPivotIndex)) / (afHigh(nLastPivotIndex) - afLow(nThisPivotIndex)) * 100
            Else
                GetValueOfRetracement = FLT_FLOOR
                Exit Function
            End If
        End If

        GetValueOfRetracement = fRetracement

    End Function


    ''' <summary>
    ''' Values 0 and 1 must match the anType codes written by ARM2_PivotPoint and the
    ''' ArrayIntegerData index used in GetPivotArray.
    ''' </summary>
    Public Enum enuPivotType As Short
        enuPivotTypePeak = 0
        enuPivotTypeValley = 1
    End Enum

End Class
