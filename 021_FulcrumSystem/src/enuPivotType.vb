''' <summary>
''' The swing that CPivots follows: a top (positive, following a rising high) or a bottom
''' (negative, following a falling low); bCalculatePivots reads only the sign.
''' </summary>
Friend Enum enuPivotType
    Bottom = -1
    Top = 1
End Enum
