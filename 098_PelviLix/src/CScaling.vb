Option Strict On
Option Explicit On

Imports System.Math

Public Class CScaling

    ''===========================================================================
    'Name: ConvertCoordinates
    '
    'Inputs:
    '
    'Outputs:   toX coordinate to be returned
    '           toY coordinate to be returned
    '
    'Comments:  Given a set of coordinates from user space (or any other typical
    '           scale) to device space (coords are translated from one defined
    '           scale to another).
    '           It is assumed the values have been properly initialised
    '
    '
    ''===========================================================================
    Public Shared Sub ConvertCoordinates(ByVal tScale As CallaRo.TypeUserScale, ByVal bFromUserCoordinates As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)

        If bFromUserCoordinates Then
            ScaleCoordinates(tScale.tUserScale, tScale.bLogScale, tScale.tDevScale, False, fFromX, fFromY, fToX, fToY)
        Else
            ScaleCoordinates(tScale.tDevScale, False, tScale.tUserScale, tScale.bLogScale, fFromX, fFromY, fToX, fToY)
        End If

    End Sub

    ''===========================================================================
    'Name: ScaleCoordinates
    '
    'Inputs:    tToScale
    '           tFromScale
    '           fFromX              x coordinate to be translated
    '           fFromY              y coordinate to be translated
    '
    'Outputs:   fToX                x coordinate to be returned
    '           fToY                y coordinate to be returned
    '
    'Comments:  Given a set of coordinates from scale to another
    '           It is assumed the values have been properly initialised
    '
    '
    ''===========================================================================
    Friend Shared Sub ScaleCoordinates(ByRef tFromScale As CallaRo.tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As CallaRo.tScale, ByVal bToScaleIsLog As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)

        If bToScaleIsLog Then
            'Scale to logarithmic scale
            ScaleLogCoordinates(True, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
        ElseIf bFromScaleIsLog Then
            'Scale from logarithmic scale
            ScaleLogCoordinates(False, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
        Else
            'Use linear scale
            ScaleLineairCoordinates(tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
        End If

    End Sub

    ''===========================================================================
    'Name: ScaleLineairCoordinates
    '
    'Inputs:    tToScale            tScale for coordinates to be translated to
    '           tFromScale          tScale for coordinates to be translated from
    '           fFromX              x coordinate to be translated
    '           fFromY              y coordinate to be translated
    '
    'Outputs:   fToX                translated x coordinate
    '           fToY                translated y coordinate
    '
    'Comments:  Given a set of coordinates from scale to another
    '           It is assumed the values have been properly initialised
    '
    '
    ''===========================================================================
    Private Shared Sub ScaleLineairCoordinates(ByRef tFromScale As CallaRo.tScale, ByRef tToScale As CallaRo.tScale, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)

        If tFromScale.fWidth = 0 Or tFromScale.fHeight = 0 Then
            fToX = 0
            fToY = 0
        Else

            fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)
            fToY = tToScale.fOriginY + (fFromY - tFromScale.fOriginY) * (tToScale.fHeight / tFromScale.fHeight)

        End If

    End Sub

    ''===========================================================================
    'Name: ScaleLogCoordinates
    '
    'Inputs:    bInverseLog         Flag to indicate conversion (i.e. inverse
    '                                or not)
    '           tToScale                tScale for coordinates to be translated to
    '           tFromScale              tScale for coordinates to be translated from
    '           fFromX                  x coordinate to be translated
    '           fFromY                  y coordinate to be translated
    '
    'Outputs:   fToX                    x coordinate to be returned
    '           fToY                    y coordinate to be returned
    '
    'Comments:  Given a set of coordinates from scale to another
    '           It is assumed the values have been properly initialised
    '
    '
    ''===========================================================================
    Private Shared Sub ScaleLogCoordinates(ByVal bInverseLog As Boolean, ByRef tFromScale As CallaRo.tScale, ByRef tToScale As CallaRo.tScale, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)

        Dim fShift As Single
        Dim fTo As Single, fFrom As Single
        Dim fExp As Single

        If tFromScale.fWidth = 0 Or tFromScale.fHeight = 0 Then
            fToX = 0
            fToY = 0
            Exit Sub
        End If

        fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)
        'Express the origin of the scales in the interval [1,infinity]
        fTo = tToScale.fOriginY
        If (tToScale.fOriginY) < 1 Then
            fShift = 1 - tToScale.fOriginY
            fTo = 1
        End If
        If fTo + tToScale.fHeight < 1 Then
            fShift = fShift + Abs(tToScale.fHeight)
            fTo = fTo + Abs(tToScale.fHeight)
        End If
        fFrom = tFromScale.fOriginY
        If fFrom < 1 Then
            fFromY = fFromY + 1 - tFromScale.fOriginY
            fFrom = 1
        End If
        If fFrom + tFromScale.fHeight < 1 Then
            fFromY = fFromY + Abs(tFromScale.fHeight)
            fFrom = fFrom + Abs(tFromScale.fHeight)
        End If

        If bInverseLog Then
            'Scale from log scale to linear scale
            fExp = CSng(Math.Log(CDbl(Abs(fTo))) + (Math.Log(CDbl(Abs(fTo + tToScale.fHeight))) - Math.Log(CDbl(Abs(fTo)))) * (fFromY - fFrom) / tFromScale.fHeight)
            If fExp > 85 Then
                fToY = 1.0E+38!
            ElseIf fExp < -95 Then
                fToY = 0
            Else
                fToY = CSng(Math.Exp(fExp))
            End If
        Else
            'Scale from linear scale to log scale
            If (fFromY = 0 And tFromScale.fHeight >= 0) Then fFromY = fFrom Else If (fFromY = 0 And tFromScale.fHeight < 0) Then fFromY = fFrom + tFromScale.fHeight
            fToY = CSng(fTo + (Math.Log(CDbl(Abs(fFromY))) - Math.Log(CDbl(Abs(fFrom)))) * tToScale.fHeight / (Math.Log(CDbl(Abs(fFrom + tFromScale.fHeight))) - Math.Log(CDbl(Abs(fFrom)))))
        End If

        fToY = fToY - fShift

    End Sub

End Class
