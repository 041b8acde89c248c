Imports CallaRo

''' <summary>
''' 090's volume climaxes and trends as a CPRM3 pattern, whose results are flagged bCPRM3: in no folder, written for this
''' project from the pattern engine (089) and the systems (057, 060) that create it.
''' </summary>
Public Class CPatternVolume3
    Inherits CPatternVolume

    Public Sub New()
        CPRM3 = True
    End Sub

End Class
