' Fits a polynomial of the given order to paired X/Y samples by searching each coefficient in turn
' so as to shrink the sum of squared errors. Initialize must be called first with the data and the
' order, CalculateRegression then tunes the coefficients in place, and Output evaluates the fitted
' curve at any X. Coefficient e multiplies X^e. The loop counters are class fields shared by f,
' Output and CalculateRegression, so one instance cannot run these methods concurrently.
Imports System.Math

Public Class CRegression

    'Z = Ax^4 + Bx^3 + Cx^2 + Dx^1 + E
    ' Counters 
    Private mnA, mnB, mnC, mnD, mnE, mnG As Integer
    ''' <summary>
    ''' mnPOW is the number of step halvings tried per coefficient, and mdValue keeps the starting
    ''' step so mdRange can be reset.
    ''' </summary>
    Private mnNumPoints, mnNumCoefs, mnIterations, mnPOW As Integer
    Private mdError1, mdError2, mdTotal, mdValue, mdRange As Double
    Private madCoef() As Double
    Private madXData(), madYData() As Single
    Private Const RANGE As Integer = 16
    Private Const PRECISION As Integer = 32
    Private Const ITERATIONS As Integer = 1000

    Public Sub Initialize(ByVal adXData() As Single, ByVal adYData() As Single, ByVal nPolynomialOrder As Integer)
        Dim nE As Integer

        madXData = adXData
        madYData = adYData

        'Number between 1 -> RANGE 
        mdRange = RANGE ^ 2
        ' The step starts at RANGE^2 = 256 and halves after each of the 48 tests, so the last move
        ' is 256/2^47, about 1.8e-12.
        mdValue = mdRange

        'POW = precision 
        mnPOW = 48

        'Number of Regression Coefficients (Order + 1) 
        mnNumCoefs = nPolynomialOrder + 1

        'Iterations 
        mnIterations = ITERATIONS

        'Number of Datapoints 
        mnNumPoints = adYData.Length

        ' Order 2 gives three coefficients, indices 0 to 2.
        ReDim madCoef(mnNumCoefs - 1)

        ' Set Inital Coeficient values to 1.5 
        For nE = 0 To mnNumCoefs - 1
            madCoef(nE) = 1.5
        Next nE

    End Sub

    'Evaluate Polynomial 
    Private Function f(ByVal nX As Integer) As Double
        f = 0
        mnE = 0
        While mnE < mnNumCoefs
            ' Sums coef(e)*X^e for sample nX, e.g. coefficients {1, 2} and X = 3 give 1 + 6 = 7.
            f = f + madCoef(mnE) * madXData(nX) ^ mnE
            mnE += 1
        End While
    End Function

    Public Function Output(ByVal fX As Single) As Double

        Output = 0
        mnE = 0
        While mnE < mnNumCoefs
            Output = Output + madCoef(mnE) * fX ^ mnE
            mnE += 1
        End While

    End Function

    Public Sub CalculateRegression()

        mnA = 0

        ' Each pass costs coefficients × 48 × 2 × points evaluations of f.
        While mnA < mnIterations
            'Update each COEFICENT 
            mnB = 1
            ' Index mnNumCoefs - mnB tunes the highest power first and the constant last.
            While mnB <= mnNumCoefs

                'Test COEFICIENTS 
                mnC = 0
                While mnC < mnPOW
                    'Get Total Error 
                    mdError1 = 0
                    ' The error is measured at coefficient+step and then at coefficient−step.
                    madCoef(mnNumCoefs - mnB) += mdRange
                    mnD = 0

                    While mnD < mnNumPoints
                        mdError1 += (f(mnD) - madYData(mnD)) ^ 2
                        mnD += 1
                    End While

                    mdError2 = 0
                    madCoef(mnNumCoefs - mnB) -= (mdRange + mdRange)
                    mnD = 0
                    While mnD < mnNumPoints
                        mdError2 += (f(mnD) - madYData(mnD)) ^ 2
                        mnD += 1
                    End While

                    'If addition of RANGE gives less ERROR 
                    'Then reverse DECREMENT 
                    If mdError1 < mdError2 Then
                        ' The lower-error side is kept, and a tie keeps the minus side, so every
                        ' test moves the coefficient by the full step.
                        madCoef(mnNumCoefs - mnB) += (mdRange + mdRange)
                    End If

                    mdRange /= 2
                    mnC += 1
                End While

                ' The step is restored to 256 before the next coefficient.
                mdRange = mdValue
                mnB += 1
            End While

            mnA += 1
        End While

    End Sub

End Class
