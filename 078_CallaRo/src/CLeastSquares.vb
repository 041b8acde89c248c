Option Strict Off
Option Explicit On

''' <summary>
''' The straight-line fits of the pattern parts (trend lines, consolidations, support and
''' resistance): in no folder, written for this project from its callers. A line is
''' y = fCoefA + fCoefB * x, x being the bar number; the fit's correlation is its R squared
''' (1 for a perfect fit, a horizontal line through equal values included).
''' </summary>
Public Class CLeastSquares

    ''' <summary>The line's value at x.</summary>
    Public Shared Function Value(ByVal fCoefA As Double, ByVal fCoefB As Double, ByVal x As Double) As Double
        Return fCoefA + fCoefB * x
    End Function

    ''' <summary>The line through two points (correlation 1).</summary>
    Public Shared Sub PointSlope(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef fCoefA As Double, ByRef fCoefB As Double, Optional ByRef fCorrelation As Single = 0)
        fCoefB = (y2 - y1) / (x2 - x1)
        fCoefA = y1 - fCoefB * x1
        fCorrelation = 1
    End Sub

    ''' <summary>The intercept (fCoefA) of the line of slope fSlope through (x, y).</summary>
    Public Shared Function PointSlope(ByVal x As Double, ByVal y As Double, ByVal fSlope As Double) As Double
        Return y - fSlope * x
    End Function

    ''' <summary>Fits the values afData(anRecs(0)) ... afData(anRecs(nLastIndex)) at those bars.</summary>
    Public Shared Sub LinearFit(ByVal afData() As Single, ByVal anRecs As IList(Of Integer), ByVal nLastIndex As Integer, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelation As Single)
        Fit(afData, Enumerable.Range(0, nLastIndex + 1).Select(Function(n) anRecs(n)), fCoefA, fCoefB, fCorrelation)
    End Sub

    ''' <summary>Fits the values of bars nRecLo to nRecHi.</summary>
    Public Shared Sub LinearFit(ByVal afData() As Single, ByVal nRecLo As Integer, ByVal nRecHi As Integer, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelation As Single)
        Fit(afData, Enumerable.Range(nRecLo, nRecHi - nRecLo + 1), fCoefA, fCoefB, fCorrelation)
    End Sub

    Private Shared Sub Fit(ByVal afData() As Single, ByVal colRecs As IEnumerable(Of Integer), ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelation As Single)
        Dim anX() As Integer = colRecs.ToArray()
        Dim fMeanX As Double = anX.Average(Function(x) CDbl(x))
        Dim fMeanY As Double = anX.Average(Function(x) CDbl(afData(x)))
        Dim fSxx, fSxy, fSyy As Double
        For Each x As Integer In anX
            fSxx += (x - fMeanX) ^ 2
            fSxy += (x - fMeanX) * (afData(x) - fMeanY)
            fSyy += (afData(x) - fMeanY) ^ 2
        Next
        ' A single bar gives a flat line through it that fits nothing
        fCoefB = If(fSxx = 0, 0, fSxy / fSxx)
        fCoefA = fMeanY - fCoefB * fMeanX
        fCorrelation = CSng(If(fSxx = 0, 0, If(fSyy = 0, 1, fSxy * fSxy / (fSxx * fSyy))))
    End Sub

End Class
