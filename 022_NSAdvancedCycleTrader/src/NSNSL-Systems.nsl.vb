' Fits a least-squares autoregressive model to a weighted close series at every bar and turns its
' coefficients into a normalized power spectrum, which is drawn as a heatmap of periods or
' returned as each bar's peak period; a separate system raises buy and sell signals when an
' adaptive ADX falls through a level. Matrix supplies the linear algebra: CalculateBar builds XᵀX
' with Transpose and SpecialMultiply, checks it with Det, factors it with CholeskyDecomp and
' solves with LowerSolve then UpperSolve. CreatePlot queues one CalculateBar per eligible bar on
' the thread pool, all sharing one read-only CSpectrumParam, and polls each bar's bRecordDone flag
' before reading its results. CSystemAdaptADX sends both signal creation and plotting through
' RunSignals, which computes the indicator arrays and hands them to GenerateSignalsADX.
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports CallaRo

''' <summary>
''' Shared helpers on zero-based Double arrays in which every size is handled as an upper bound, so
''' a 3×2 matrix reports Row = 2, Col = 1; none of the methods write into the arrays passed to them.
''' </summary>
Public Class Matrix

    ''' <summary>
    ''' Reports upper bounds, not counts; a Nothing array throws here, and callers turn that into
    ''' MatrixNullException.
    ''' </summary>
    Private Shared Sub Find_R_C(ByVal Mat(,) As Double, ByRef Row As Integer, ByRef Col As Integer)
        Row = Mat.GetUpperBound(0)
        Col = Mat.GetUpperBound(1)
    End Sub

    Private Shared Sub Find_R_C(ByVal Mat() As Double, ByRef Row As Integer)
        Row = Mat.GetUpperBound(0)
    End Sub

    ''' <summary>
    ''' Row-by-column product. The compatibility check compares upper bounds, so Mat1 with bounds
    ''' (2,1) and Mat2 with bounds (1,3) pass and give a result with bounds (2,3), i.e. 3×2 times
    ''' 2×4 gives 3×4.
    ''' </summary>
    Public Shared Function Multiply(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)

        Dim iR1, iR2, iC1, iC2 As Integer
        Dim dSum As Double = 0.0

        '*******************************************************************
        ' extract the dimensions of each matrix.
        '*******************************************************************
        Try
            Find_R_C(Mat1, iR1, iC1)
            Find_R_C(Mat2, iR2, iC2)

        Catch
            ' Any failure while reading the bounds, such as a Nothing argument, is rethrown as
            ' MatrixNullException and the original exception is dropped.
            Throw New MatrixNullException

        End Try

        '*******************************************************************
        ' Check to see if the matricies are compatible and fit for 
        ' multiplication.
        '*******************************************************************
        If iC1 <> iR2 Then
            Throw New MatrixDimensionException
        End If

        '*******************************************************************
        ' create temp matrix to hold results.
        ' mulitply each element of mat1, row i by each element of mat2 column
        ' j and sum the products. Repeat for all rows and columns.
        '******************************************************************* 
        Dim Result(iR1, iC2) As Double
        For i As Integer = 0 To iR1
            For j As Integer = 0 To iC2
                For k As Integer = 0 To iC1
                    dSum += Mat1(i, k) * Mat2(k, j)
                Next k
                Result(i, j) = dSum
                ' The running sum must be reset after each cell because dSum is declared once,
                ' outside all the loops.
                dSum = 0
            Next j
        Next i

        Return Result

    End Function

    ''' <summary>
    ''' Matrix-times-vector form: Mat2 is treated as a column, so its length must equal Mat1's
    ''' column count, and the result has one entry per row of Mat1. CalculateBar uses it to form
    ''' Xᵀy.
    ''' </summary>
    Public Shared Function Multiply(ByVal Mat1(,) As Double, ByVal Mat2() As Double) As Double()

        Dim iR1, iR2, iC1 As Integer
        Dim dSum As Double = 0.0

        '*******************************************************************
        ' extract the dimensions of each matrix.
        '*******************************************************************
        Try
            Find_R_C(Mat1, iR1, iC1)
            iR2 = Mat2.GetUpperBound(0)
        Catch
            Throw New MatrixNullException

        End Try

        '*******************************************************************
        ' Check to see if the matricies are compatible and fit for 
        ' multiplication.
        '*******************************************************************
        If iC1 <> iR2 Then
            Throw New MatrixDimensionException
        End If

        '*******************************************************************
        ' create temp matrix to hold results.
        ' mulitply each element of mat1, row i by each element of mat2 column
        ' j And sum the products. repeat For all rows And columns.
        '******************************************************************* 
        Dim Result(iR1) As Double

        For i As Integer = 0 To iR1
            For k As Integer = 0 To iC1
                dSum += Mat1(i, k) * Mat2(k)
            Next k
            Result(i) = dSum
            dSum = 0
        Next i

        Return Result


    End Function

    ''' <summary>
    ''' Determinant by Gaussian elimination on a copy, with the product of pivots collected in D.
    ''' When a diagonal entry is zero, it searches row k from column k for a nonzero entry, swaps
    ''' that column with column k (which flips the sign of D), and returns 0 if none is found.
    ''' Example: [[0,2],[3,4]] becomes [[2,0],[4,3]] and D = -1; pivot 2 gives D = -2, the update
    ''' leaves 3, and the result is -6.
    ''' </summary>
    Public Shared Function Det(ByVal Mat(,) As Double) As Double

        Dim iR, iC As Integer
        Dim temp(,) As Double
        Dim above, pivot As Double

        Dim lp As Integer
        Dim iPivotRow As Integer
        Dim D As Double

        '*******************************************************************
        ' extract the dimensions of each matrix.
        '*******************************************************************
        Try
            ' Clone copies the Double values, so the elimination below never changes the caller's
            ' matrix; Clone on Nothing throws and is reported as MatrixNullException.
            temp = Mat.Clone
            Find_R_C(Mat, iR, iC)

        Catch
            Throw New MatrixNullException

        End Try

        '*******************************************************************
        ' Check to see if the matricies are compatible and square for 
        ' multiplication.
        '*******************************************************************
        If iR <> iC Then
            Throw New MatrixNotSquare
        End If

        Dim n As Integer = iR

        D = 1

        For k As Integer = 0 To n

            If temp(k, k) = 0 Then
                iPivotRow = k

                Do While iPivotRow < n
                    If temp(k, iPivotRow) <> 0 Then
                        Exit Do
                    End If
                    iPivotRow += 1
                Loop

                If temp(k, iPivotRow) = 0 Then
                    Return 0
                End If

                For i As Integer = k To n
                    above = temp(i, iPivotRow)
                    temp(i, iPivotRow) = temp(i, k)
                    temp(i, k) = above
                Next i

                D = -D
            End If

            pivot = temp(k, k)
            D = D * pivot

            ' Only the trailing block from lp onward is updated. The entries below the pivot in
            ' column k are left as they are, because no later pivot search, swap or update reads
            ' them.
            If k < n Then
                lp = k + 1
                For i As Integer = lp To n
                    For j As Integer = lp To n
                        temp(i, j) = temp(i, j) - temp(i, k) * (temp(k, j) / pivot)
                    Next j
                Next i
            End If
        Next k

        Return D

    End Function

    ''' <summary>
    ''' Builds a new array with the bounds swapped, where Result(j, i) takes Mat(i, j).
    ''' </summary>
    Public Shared Function Transpose(ByVal Mat(,) As Double) As Double(,)

        Dim iR, iC As Integer

        '*******************************************************************
        ' extract the dimensions of each matrix.
        '*******************************************************************
        Try
            Find_R_C(Mat, iR, iC)

        Catch
            Throw New MatrixNullException

        End Try


        Dim Result(iC, iR) As Double

        For i As Integer = 0 To iR
            For j As Integer = 0 To iC
                Result(j, i) = Mat(i, j)
            Next j
        Next i

        Return Result

    End Function

    ''' <summary>
    ''' Column-by-column Cholesky factor: returns lower-triangular L with L·Lᵀ equal to the input
    ''' when that input is symmetric positive definite. Only the diagonal and the entries below it
    ''' are read, and the upper triangle of the result stays zero. Example: [[4,2],[2,5]] gives
    ''' L(0,0) = 2, L(1,0) = 2/2 = 1, L(1,1) = Sqrt(5 - 1) = 2.
    ''' </summary>
    Public Shared Function CholeskyDecomp(ByVal MatIn(,) As Double) As Double(,)

        Dim Mat(,) As Double
        Dim Result(,) As Double
        Dim sum As Double
        Dim row, col As Integer

        Mat = MatIn.Clone
        ReDim Result(Mat.GetUpperBound(0), Mat.GetUpperBound(1))

        For lp1 = 0 To Mat.GetUpperBound(1)
            sum = 0
            For col = 0 To lp1 - 1
                sum = sum + Result(lp1, col) * Result(lp1, col)
            Next col

            ' When the remaining diagonal would be negative, the whole column below and including
            ' the diagonal is set to zero instead of taking a square root.
            If Mat(lp1, lp1) >= sum Then
                Result(lp1, lp1) = Sqrt(Mat(lp1, lp1) - sum)
                For row = lp1 + 1 To Mat.GetUpperBound(0)
                    sum = 0.0

                    For col = 0 To lp1 - 1
                        sum = sum + Result(lp1, col) * Result(row, col)
                    Next col

                    Result(row, lp1) = (Mat(row, lp1) - sum) / Result(lp1, lp1)
                Next row
            Else
                Result(lp1, lp1) = 0
                For i As Integer = lp1 + 1 To Mat.GetUpperBound(0)
                    Result(i, lp1) = 0.0
                Next i
            End If
        Next

        Return Result

    End Function

    ''' <summary>
    ''' Same product as Multiply, but it computes only cells with j &gt;= i and copies each one into
    ''' (j, i), which halves the work. The mirrored copy is correct only for a square, symmetric
    ''' product, such as the XᵀX formed in CalculateBar.
    ''' </summary>
    Public Shared Function SpecialMultiply(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)

        Dim iR1, iR2, iC1, iC2 As Integer
        Dim dSum As Double = 0.0

        '*******************************************************************
        ' extract the dimensions of each matrix.
        '*******************************************************************
        Try
            Find_R_C(Mat1, iR1, iC1)
            Find_R_C(Mat2, iR2, iC2)

        Catch
            Throw New MatrixNullException
        End Try

        '*******************************************************************
        ' Check to see if the matricies are compatible and fit for 
        ' multiplication.
        '*******************************************************************
        If iC1 <> iR2 Then
            Throw New MatrixDimensionException
        End If

        '*******************************************************************
        ' create temp matrix to hold results.
        ' mulitply each element of mat1, row i by each element of mat2 column
        ' j and sum the products. Repeat for all rows and columns.
        '******************************************************************* 
        Dim Result(iR1, iC2) As Double
        For i As Integer = 0 To iR1
            For j As Integer = i To iC2
                For k As Integer = 0 To iC1
                    dSum += Mat1(i, k) * Mat2(k, j)
                Next k
                Result(i, j) = dSum
                Result(j, i) = dSum
                dSum = 0
            Next j
        Next i

        Return Result


    End Function

    ''' <summary>
    ''' Back substitution for an upper-triangular system, from the last row upward. It reads only
    ''' entries on and to the right of the diagonal and takes its size from Vec. Example: Mat
    ''' [[2,1],[0,4]] and Vec [5,8] give x1 = 8/4 = 2, then x0 = (5 - 1·2)/2 = 1.5.
    ''' </summary>
    Public Shared Function UpperSolve(ByVal Mat(,) As Double, ByVal Vec() As Double) As Double()

        Dim Sum As Double
        Dim lp1, lp2 As Integer
        Dim Result(Vec.GetUpperBound(0)) As Double

        For lp1 = Vec.GetUpperBound(0) To 0 Step -1
            Sum = 0
            For lp2 = lp1 + 1 To Vec.GetUpperBound(0)
                Sum = Sum + Mat(lp1, lp2) * Result(lp2)
            Next lp2

            Result(lp1) = (Vec(lp1) - Sum) / Mat(lp1, lp1)
        Next lp1
        UpperSolve = Result
    End Function

    ''' <summary>
    ''' Forward substitution for a lower-triangular system, from the first row down, reading only
    ''' entries on and to the left of the diagonal. With L from CholeskyDecomp, LowerSolve on L
    ''' followed by UpperSolve on Lᵀ solves the full system.
    ''' </summary>
    Public Shared Function LowerSolve(ByVal Mat(,) As Double, ByVal Vec() As Double) As Double()

        Dim Sum As Double
        Dim lp1, lp2 As Integer
        Dim Result(Vec.GetUpperBound(0)) As Double

        For lp1 = 0 To Vec.GetUpperBound(0)
            Sum = 0.0
            For lp2 = 0 To lp1 - 1
                Sum = Sum + Mat(lp1, lp2) * Result(lp2)
            Next lp2

            Result(lp1) = (Vec(lp1) - Sum) / Mat(lp1, lp1)
        Next lp1
        LowerSolve = Result

    End Function

End Class

#Region " Spectrum "

''' <summary>
''' Indicator whose output at each bar is the spectrum of a weighted close series over a range of
''' periods. It is plotted as a colored heatmap, or reduced to the single peak period when used as
''' an entry filter.
''' </summary>
Public Class CSpectrumIndicator
    Inherits CallaRo.CIndicatorBase

    Private Const msNAME As String = "Spectrum"
    Private Const msHELP As String = "Spec"

    ''' <summary>
    ''' Inputs shared by every bar's work item, with fields set once in the constructor. mnWindow is
    ''' the number of fitted rows, mnParamCount the model order, and mnLines the number of periods
    ''' sampled from mnMinPeriod toward mnMaxPeriod.
    ''' </summary>
    Private Class CSpectrumParam
        Public ReadOnly mafClose() As Single

        Public ReadOnly mnWindow As Integer
        Public ReadOnly mnParamCount As Integer
        Public ReadOnly mnLines As Integer
        Public ReadOnly mnMinPeriod As Integer
        Public ReadOnly mnMaxPeriod As Integer

        Public Sub New(ByVal afClose() As Single, ByVal nWindow As Integer, ByVal nParamCount As Integer, _
            ByVal nLines As Integer, ByVal nMinPeriod As Integer, ByVal nMaxPeriod As Integer)

            mafClose = afClose
            mnWindow = nWindow
            mnParamCount = nParamCount
            mnLines = nLines
            mnMinPeriod = nMinPeriod
            mnMaxPeriod = nMaxPeriod

        End Sub

    End Class

    ''' <summary>
    ''' Per-bar work item and result slot: nRec is the bar, afPower receives the normalized power
    ''' per line, fMaxPeriod receives the peak period, and bRecordDone is the flag CreatePlot polls.
    ''' </summary>
    Private Class CSpectrumThread
        Public nRec As Integer
        Public afPower() As Single
        Public fMaxPeriod As Single
        Public bRecordDone As Boolean

        Public oParam As CSpectrumParam

    End Class

    ''' <summary>
    ''' Registers three heatmap colors (hot, medium, cold) that CreatePlot blends. It also sets two
    ''' parameters: Periods becomes the fitting window, and Max Cycles becomes both the model order
    ''' and the top period.
    ''' </summary>
    Public Sub New()

        MyBase.InitializeIndicator(enuIndicatorType.Unusual)
        MyBase.InitializeDescription(msNAME, msHELP, "Spectrum")

        Const nNumLines As Integer = 3
        Dim asLineLabels() As String = {"Hot", "Medium", "Cold"}
        Dim acLineColor() As Color = {Color.White, Color.Pink, Color.Blue}
        Dim aeLineStyle(nNumLines - 1) As enuLineStyle
        Dim asLineWidth() As Short = {1, 1, 1}
        MyBase.InitializeDisplaySettings(nNumLines, asLineLabels, acLineColor, aeLineStyle, asLineWidth)

        Dim asParamName() As String = {"Periods", "Max Cycles"}
        Dim aeParamType() As enuParamType = {enuParamType.Periods, enuParamType.Periods}
        Dim afParamValue() As Single = {50, 20}

        MyBase.InitializeParameters(asParamName.Length, asParamName, aeParamType, afParamValue)

        Dim afParamIncrement() As Single = {2, 2}
        Dim afParamMax() As Single = {100, 50}
        MyBase.InitializeParameterDisplaySettings(afParamIncrement, afParamMax)

        Dim afMinLimit() As Single = {2, 2}
        Dim afMaxLimit() As Single = {20, 50}
        Dim afStep() As Single = {1, 1, 1, 1}
        Dim abOptimized(1) As Boolean
        MyBase.InitializeOptimization(afMinLimit, afMaxLimit, afStep, abOptimized)

    End Sub

    ''' <summary>
    ''' Only Periods is checked, and it must be at least 2.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If Me.ParameterValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return False
        End If
        Return True

    End Function

#Region " Indicator-Specific "

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        ' Nothing can be passed for the output array because CreatePlot reallocates it.
        CreatePlot(oDP, Nothing, True, oPlot)
    End Sub

#End Region

    ''' <summary>
    ''' Fills afLongIndicator with the peak period per bar and hands the same array back as the
    ''' short side.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, _
        ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        If CreatePlot(oDP, afLongIndicator, False, Nothing) = False Then
            Return False
        End If
        afShortIndicator = afLongIndicator
        Return True

    End Function


    ''' <summary>
    ''' Thread-pool work item for one bar. It regresses each smoothed close in the window on the
    ''' mnParamCount values before it and solves XᵀX·a = Xᵀy through a Cholesky factor. It then
    ''' evaluates 1 / ((1 - Σ a_k·cos(w·k))² + (Σ a_k·sin(w·k))²) at each sampled period and stores
    ''' the results divided by the largest.
    ''' </summary>
    Public Shared Sub CalculateBar(ByVal oObject As Object)

        Dim oMe As CSpectrumThread = CType(oObject, CSpectrumThread)
        Dim oParam As CSpectrumParam = oMe.oParam
        Dim nParam As Integer

        Dim adClose(oParam.mnWindow - 1, oParam.mnParamCount - 1) As Double
        Dim adMeasure(oParam.mnWindow - 1) As Double
        Dim adParameters() As Double

        Dim nRow, nCol As Integer
        Dim dMatrix(,) As Double
        Dim dDeterminant As Double
        Dim dLowerTri(,) As Double
        Dim adTemp() As Double

        Dim dSumReal, dSumImaginary, dAngleSpeed As Double

        Dim fFilter As Single
        Dim adSpectrum(oParam.mnLines - 1) As Double
        Dim fPowerMax As Double
        Dim fMaxPeriod As Single

        Try
            ' Create X values

            For nRow = 0 To oParam.mnWindow - 1
                For nCol = 0 To oParam.mnParamCount - 1
                    ' Row nRow holds lags 1 to mnParamCount of its measure value. Example with
                    ' nRec = 100, mnWindow = 50 and mnParamCount = 20: row 0 reads indices 50 down
                    ' to 31 and its measure is index 51, while the last row's measure is index
                    ' 100, the current bar.
                    adClose(nRow, nCol) = oParam.mafClose(oMe.nRec - oParam.mnWindow + nRow - nCol)
                Next nCol
                adMeasure(nRow) = oParam.mafClose(oMe.nRec - oParam.mnWindow + 1 + nRow)
            Next nRow

            ' Create Parameter Values

            dMatrix = Matrix.SpecialMultiply(Matrix.Transpose(adClose), adClose.Clone)
            ' The determinant is used only to decide whether to raise the diagonal below.
            dDeterminant = Matrix.Det(dMatrix)
            ' When XᵀX is near singular, or singular because the window has fewer rows than the
            ' model has parameters, each diagonal entry is raised by 0.001% before
            ' decomposition, so the Cholesky diagonal is less likely to reach zero. The right-hand
            ' side is not scaled.
            If dDeterminant < 0.00000001 Or oParam.mnWindow < oParam.mnParamCount Then
                For nParam = 0 To oParam.mnParamCount - 1
                    dMatrix(nParam, nParam) = dMatrix(nParam, nParam) * 1.00001
                Next nParam
            End If
            ' Solving L·z = Xᵀy and then Lᵀ·a = z gives the coefficients a without forming an
            ' inverse.
            dLowerTri = Matrix.CholeskyDecomp(dMatrix)
            adTemp = Matrix.LowerSolve(dLowerTri, Matrix.Multiply(Matrix.Transpose(adClose), adMeasure))
            adParameters = Matrix.UpperSolve(Matrix.Transpose(dLowerTri), adTemp)


            ' Calculate Spectrum
            fPowerMax = 0
            ' The peak period starts at the minimum period, so if no line's power rises above
            ' zero, the bar reports mnMinPeriod.
            fMaxPeriod = oParam.mnMinPeriod

            For nRow = 0 To oParam.mnLines - 1

                dSumReal = 0
                dSumImaginary = 0
                ' Each line samples period p = mnMinPeriod + nRow·(mnMaxPeriod -
                ' mnMinPeriod)/mnLines using floating division. With 6, 20 and 100 lines, nRow =
                ' 50 gives p = 13 and frequency 1/13, and the top line stops one step short of
                ' mnMaxPeriod at 19.86.
                dAngleSpeed = 1 / (oParam.mnMinPeriod + nRow * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines)
                For nParam = 1 To oParam.mnParamCount
                    dSumReal += adParameters(nParam - 1) * System.Math.Cos(6.28 * dAngleSpeed * nParam)
                    dSumImaginary += adParameters(nParam - 1) * System.Math.Sin(6.28 * dAngleSpeed * nParam)
                Next nParam
                dSumReal = 1 - dSumReal
                ' Power is the reciprocal of the squared magnitude built above, so it grows as
                ' that magnitude nears zero; it is stored in a Single.
                fFilter = 1 / (dSumReal * dSumReal + dSumImaginary * dSumImaginary)
                If fFilter > fPowerMax Then
                    fPowerMax = fFilter
                    ' Same period formula as the frequency above, so fMaxPeriod matches the line
                    ' that held the largest power.
                    fMaxPeriod = oParam.mnMinPeriod + nRow * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines
                End If

                fPowerMax = Math.Max(fPowerMax, fFilter)
                adSpectrum(nRow) = fFilter
            Next nRow

            oMe.fMaxPeriod = fMaxPeriod

            For nRow = 0 To oParam.mnLines - 1
                ' Dividing by the largest power puts the peak line at 1; for example, powers 2, 8
                ' and 4 become 0.25, 1 and 0.5.
                oMe.afPower(nRow) = Math.Max(adSpectrum(nRow) / fPowerMax, 0)
            Next nRow

        Finally
            ' Set in Finally so the flag is raised even when the calculation throws; otherwise
            ' CreatePlot's wait loop would spin forever on this bar.
            oMe.bRecordDone = True

        End Try

    End Sub

    ''' <summary>
    ''' Drives the indicator: it smooths the closes, queues one CalculateBar per eligible bar and
    ''' waits for them in order. It then either paints one heatmap row per sampled period or copies
    ''' each bar's peak period into afSpectrum, and returns True on every path shown.
    ''' </summary>
    Private Function CreatePlot(ByRef oDP As CallaRo.CNSDPBase, _
        ByRef afSpectrum() As Single, ByVal bPlot As Boolean, _
        ByRef oPlot As CallaRo.CSystemPlotExBase) As Boolean

        Dim oParam As CSpectrumParam
        Dim aoThread() As CSpectrumThread
        Dim nRec, nLine As Integer

        Dim afClosePrime() As Single
        Dim afPower(oDP.NumRec - 1) As Single
        Dim anLineColor(oDP.NumRec - 1) As Integer
        Dim afMinVal(oDP.NumRec - 1) As Single
        Dim afMaxVal(oDP.NumRec - 1) As Single

        Dim fPower As Single
        Dim fLine As Single
        Dim iRed, iGreen, iBlue As Integer


        Dim cHotColor As Color = Color.FromArgb(manLineColor(0))
        Dim cMediumColor As Color = Color.FromArgb(manLineColor(1))
        Dim cColdColor As Color = Color.FromArgb(manLineColor(2))

        ReDim afSpectrum(oDP.NumRec - 1)

        ReDim afClosePrime(oDP.NumRec - 1)
        ' Weighted 4-3-2-1 average of the current and three previous closes, while indices 0 to 2
        ' stay zero. Example: closes 10, 11, 12, 13 give (4·13 + 3·12 + 2·11 + 10)/10 = 12.
        For nRec = 3 To oDP.NumRec - 1
            afClosePrime(nRec) = (4 * oDP.ArrClose(nRec) + 3 * oDP.ArrClose(nRec - 1) + _
                2 * oDP.ArrClose(nRec - 2) + oDP.ArrClose(nRec - 3)) / 10
        Next nRec

        ' The window is Periods, the model order and top period are both Max Cycles, and there are
        ' 100 lines with a fixed minimum period of 6. Every bar's work item shares this one
        ' object.
        oParam = New CSpectrumParam(afClosePrime, Me.ParameterValue(0), Me.ParameterValue(1), _
            100, 6, Me.ParameterValue(1))


        ' Every bar gets a work item, including bars that are not queued, so the drawing loop can
        ' read afPower and fMaxPeriod for any record.
        ReDim aoThread(oDP.NumRec - 1)
        For nRec = 0 To oDP.NumRec - 1
            aoThread(nRec) = New CSpectrumThread
            aoThread(nRec).nRec = nRec
            aoThread(nRec).oParam = oParam
            ReDim aoThread(nRec).afPower(oParam.mnLines - 1)
            ' Only bars whose lagged window reads weighted closes alone (from index 3 on) are
            ' queued. Earlier bars keep all-zero power and a peak period of zero.
            If nRec >= (oParam.mnParamCount + oParam.mnWindow + 2) Then
                Threading.ThreadPool.QueueUserWorkItem(AddressOf CSpectrumIndicator.CalculateBar, aoThread(nRec))
            End If
        Next nRec

        ' Waits for bars in index order, polling every 5 ms. It starts at the same index as the
        ' queueing condition, so it never waits on a bar that was not queued.
        nRec = oParam.mnParamCount + oParam.mnWindow + 2
        Do While nRec <= oDP.NumRec - 1
            If aoThread(nRec).bRecordDone = True Then
                nRec += 1
            Else
                Threading.Thread.Sleep(5)
            End If
        Loop

        For nLine = 0 To oParam.mnLines - 1

            ' Period of this heatmap row, from the same formula as in CalculateBar, so row nLine
            ' matches afPower(nLine).
            fLine = CSng(oParam.mnMinPeriod + nLine * (oParam.mnMaxPeriod - oParam.mnMinPeriod) / oParam.mnLines)

            For nRec = 0 To oDP.NumRec - 1

                afMaxVal(nRec) = oParam.mnMaxPeriod
                afMinVal(nRec) = oParam.mnMinPeriod
                afPower(nRec) = fLine

                ' Normalized power in 0..1 is doubled. Below 1 it blends from cold toward medium,
                ' and from 1 up it blends from medium toward hot. Example: 0.75 becomes 1.5, then
                ' 0.5, halfway between medium and hot; 0.25 becomes 0.5, halfway between cold and
                ' medium.
                fPower = 2 * aoThread(nRec).afPower(nLine)
                If bPlot = True Then
                    If fPower < 1 Then
                        iRed = fPower * cMediumColor.R + (1 - fPower) * cColdColor.R
                        iGreen = fPower * cMediumColor.G + (1 - fPower) * cColdColor.G
                        iBlue = fPower * cMediumColor.B + (1 - fPower) * cColdColor.B
                    Else
                        fPower -= 1
                        iRed = fPower * cHotColor.R + (1 - fPower) * cMediumColor.R
                        iGreen = fPower * cHotColor.G + (1 - fPower) * cMediumColor.G
                        iBlue = fPower * cHotColor.B + (1 - fPower) * cMediumColor.B
                    End If
                    ' Packs the color as R·65536 + G·256 + B; the Double blends were rounded to
                    ' Integer on assignment.
                    anLineColor(nRec) = CInt(256 * 256 * iRed + 256 * iGreen + iBlue)
                Else
                    ' In filter mode nLine does not matter: every pass writes the same peak
                    ' period, so the array ends with one value per bar.
                    afSpectrum(nRec) = aoThread(nRec).fMaxPeriod
                End If

            Next nRec
            If bPlot = True Then
                ' One heatmap call per sampled period, covering all records, with the per-record
                ' colors just built.
                oPlot.PlotFullHeatmap(fLine, CSng(oParam.mnMinPeriod), CSng(oParam.mnMaxPeriod), oParam.mnLines, 0, oDP.NumRec - 1, anLineColor)
            End If

        Next nLine

        If bPlot = True Then
            ' The scale runs from mnMinPeriod to mnMaxPeriod on every record.
            oPlot.PlotFullScaleAuto(afMinVal, afMaxVal)
        End If

        Return True

    End Function

End Class

#End Region


''' <summary>
''' Trading system that computes an adaptive ADX with +DI and -DI, signals when ADX falls through a
''' level, and can plot all three lines together with the signals.
''' </summary>
Public Class CSystemAdaptADX


    Inherits CallaRo.CSystemBase


#Region " System Description "

    Private Const msNAME As String = "Adaptive Average Directional Movement"
    Private Const msHELP As String = "AADX-B"

    Private Const msDESCRIPTION As String = _
        "ADX stands for Average Directional Movement.  " & _
        "The Adaptive ADX Breakout System attempts to determine trend by looking for the Adaptive ADX indicator " & _
        "to move above a specific level, typically +30.  " & _
        "When ADX crosses the given level, the system generates " & _
        "a signal according to the rules for the +DI/=DI Crossover system."

#End Region

#Region " Initialization Routine "


    ''' <summary>
    ''' Min Periods and Max Periods bound the adaptive ADX length, and ADX Level is the threshold;
    ''' only the level is flagged for optimization.
    ''' </summary>
    Public Sub New()

        MyBase.InitializeSystem(enuSystemClass.Advanced)
        MyBase.InitializeDescription(msNAME, msHELP, TL(msDESCRIPTION))

        Dim asLineLabels() As String = Nothing
        Dim acLineColor() As Color = {Color.DarkGray, Color.DarkRed, Color.Purple}
        Dim aeLineStyle(2) As enuLineStyle
        Dim asLineWidth() As Short = Nothing
        MyBase.InitializeDisplaySettings(3, asLineLabels, acLineColor, aeLineStyle, asLineWidth)

        Dim asParamName() As String = {"Min Periods", "Max Periods", "ADX Level"}
        Dim aeParamType() As enuParamType = {enuParamType.Periods, enuParamType.Periods, enuParamType.Default}
        Dim afParamValue() As Single = {6, 50, 25}
        MyBase.InitializeParameters(asParamName.Length, asParamName, aeParamType, afParamValue)

        Dim afParamIncrement() As Single = {1, 2, 10}
        Dim afParamMax() As Single = {100, 100, 50}
        MyBase.InitializeParameterDisplaySettings(afParamIncrement, afParamMax)

        Dim afMinLimit() As Single = {5, 10, 20} ' Default minimum limits for optimization
        Dim afMaxLimit() As Single = {21, 100, 35} ' Default maximum limits for optimization
        Dim afStep() As Single = {4, 8, 5} ' Default step size. Step values of Zero are not optimized.
        Dim abOptimized() As Boolean = {False, False, True} 'Indicates whether parameter is optimized.
        MyBase.InitializeOptimization(afMinLimit, afMaxLimit, afStep, abOptimized)

    End Sub

#End Region

    ' To use, do not remove this function: override and add a brief description of your trading system
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive Average Directional Movement Breakout"
        End Get
    End Property


#Region " Calculation Order "

    ''' <summary>
    ''' Three times the largest Max Periods; for example, an optimization ceiling of 100 needs 300
    ''' warm-up records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The maximum value of the parameters must be passed to this routine. The longest necessary calculation period can then be returned.
        Return CInt(afMaxParm(1)) * 3
    End Function

    ''' <summary>
    ''' Values are rounded by CInt before comparing, so Min 5.6 and Max 6.4 both become 6 and are
    ''' rejected by the third check.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False

        ElseIf CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False

        ElseIf CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False

        End If
        Return True

    End Function

#End Region

#Region " Create Signals "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        ' Signal-only path: with no plot object and bPlot False, RunSignals skips the drawing
        ' branch.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase)

        ' The plot path always covers the whole data set.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim nMinPeriods, nMaxPeriods As Integer
        Dim fLevel As Single

        Dim afADX() As Single
        Dim afPlusDIP() As Single
        Dim afMinusDIP() As Single

        Dim afLine(3) As Single
        Dim asLabel(3) As String
        Dim afMaximum() As Single
        Dim afMinimum() As Single
        Dim afTemp() As Single

        Dim nStart, nLen As Integer

        nMinPeriods = CInt(mafParamValue(0))
        nMaxPeriods = CInt(mafParamValue(1))
        fLevel = mafParamValue(2)

        nLen = nEndRec - nStartRec + 1

        ' Returns quietly on an empty range or invalid periods, leaving oSignals untouched.
        If nLen <= 0 OrElse nMinPeriods < 1 OrElse nMaxPeriods < 2 OrElse nStartRec < 0 Then
            Exit Sub
        End If


        With New CAdaptiveIndicatorLib
            ' indAdaptADX fills the ByRef arrays, and a False return stops both signals and
            ' plotting.
            If .indAdaptADX(nStartRec, nLen, nMinPeriods, nMaxPeriods, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afADX, afTemp, afPlusDIP, afMinusDIP) = False Then Exit Sub
        End With


        ' nMaxPeriods is passed as the lookback, so signals begin only that many bars after
        ' nStartRec.
        GenerateSignalsADX(fLevel, nMaxPeriods, nStartRec, nEndRec, afADX, afPlusDIP, afMinusDIP, oSignals)

        If bPlot = True Then

            ' The plot maximum is the element-wise larger of the three lines, built in two
            ' pairwise passes. The minimum is built the same way, but each pass skips the leading
            ' records given by GetStartIndex for the arrays involved.
            afMaximum = oIndicators.indMaxArray(nStartRec, nLen, afADX, afPlusDIP)
            afMaximum = oIndicators.indMaxArray(nStartRec, nLen, afMaximum, afMinusDIP)

            nStart = Math.Max(GetStartIndex(afADX), GetStartIndex(afPlusDIP))
            afMinimum = oIndicators.indMinArray(nStartRec + nStart, nLen - nStart, afADX, afPlusDIP)

            nStart = Math.Max(nStart, GetStartIndex(afMinusDIP))
            afMinimum = oIndicators.indMinArray(nStartRec + nStart, nLen - nStart, afMinimum, afMinusDIP)

            afLine(0) = fLevel
            asLabel(0) = CStr(fLevel)
            ' The level is drawn as one reference line, labeled with its own value, on the shared
            ' scale.
            oPlot.PlotFullScaleCustom(1, afLine, asLabel, afMinimum, afMaximum, True, oPlot.Palette(enuPCDPalette.Light))

            ' Each line is drawn from its own start index against the shared minimum and maximum.
            nStart = GetStartIndex(afADX)
            oPlot.PlotFullIndicator(nStartRec + nStart, nEndRec, afADX, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinimum, afMaximum)

            nStart = GetStartIndex(afPlusDIP)
            oPlot.PlotFullIndicator(nStartRec + nStart, nEndRec, afPlusDIP, manLineColor(1), manLineStyle(1), manLineWidth(1), afMinimum, afMaximum)

            nStart = GetStartIndex(afMinusDIP)
            oPlot.PlotFullIndicator(nStartRec + nStart, nEndRec, afMinusDIP, manLineColor(2), manLineStyle(2), manLineWidth(2), afMinimum, afMaximum)

            oPlot.PlotFullSignals(oSignals, afMinimum, afMaximum)

        End If

    End Sub

    ''' <summary>
    ''' Fires when ADX moves from above fLevel on the previous bar to at or below it on this bar.
    ''' Example with level 25: ADX 27 then 24 fires, but 25 then 24 does not. The side comes from
    ''' the DI lines on the same bar, a tie gives Sell, and the marker is drawn 3 units above the
    ''' level.
    ''' </summary>
    Private Shared Sub GenerateSignalsADX(ByVal fLevel As Single, ByVal nPeriods As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByRef afADX() As Single, ByRef afPlusDIP() As Single, ByRef afMinusDIP() As Single, ByVal oSignals As CallaRo.CSignalsBase)

        Dim nRec As Integer

        ' Starting nPeriods after nStartRec keeps nRec - 1 at or after nStartRec.
        For nRec = nStartRec + nPeriods To nEndRec
            If afADX(nRec - 1) > fLevel AndAlso afADX(nRec) <= fLevel Then
                ' ADX Below Level

                If afPlusDIP(nRec) > afMinusDIP(nRec) Then
                    oSignals.AddSignalToPlot(enuSignals.Buy, nRec, (fLevel + 3), enuPCDChartZone.enuChartZoneSystemPlot)
                Else
                    oSignals.AddSignalToPlot(enuSignals.Sell, nRec, (fLevel + 3), enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            End If
        Next

    End Sub

#End Region

End Class
