''' <summary>
''' Four exception types for matrix operations, each deriving from ApplicationException with a fixed
''' message: a null matrix, unsuitable dimensions for two matrices, a matrix that is not square, and
''' a zero determinant that prevents inversion.
''' </summary>
Class MatrixNullException
	Inherits System.ApplicationException
	Public Sub New()
		MyBase.New("To do this operation, matrix can not be null")
	End Sub

End Class

Class MatrixDimensionException
	Inherits System.ApplicationException
	Public Sub New()
		MyBase.New("Dimension of the two matrices not suitable for this operation !")
	End Sub

End Class

Class MatrixNotSquare
	Inherits System.ApplicationException
	Public Sub New()
		MyBase.New("To do this operation, matrix must be a square matrix !")
	End Sub

End Class

Class MatrixDeterminentZero
	Inherits System.ApplicationException
	Public Sub New()
		MyBase.New("Determinent of matrix equals zero, inverse can't be found !")
	End Sub

End Class
