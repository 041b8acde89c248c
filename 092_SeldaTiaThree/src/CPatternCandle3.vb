Imports CallaRo

''' <summary>
''' 090's candle patterns as a CPRM3 pattern, whose results are flagged bCPRM3 and whose codes are
''' the CPRM3 ones (the direction letter in the pattern code: "HL" for a hammer, the bar count in
''' the slope code): in no folder, written for this project from the pattern engine (089) and the
''' systems (057, 060) that create it.
''' </summary>
Public Class CPatternCandle3
    Inherits CPatternCandle

    Public Sub New()
        CPRM3 = True
    End Sub

End Class
