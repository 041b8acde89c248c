''' <summary>
''' A dated record of an interest rate and two parameter sets. Ordering uses the date alone, against
''' another record or a boxed Date; any other type throws InvalidCastException.
''' </summary>
Public Structure TypeOptionableHistoryRecord
    Implements IComparable
    Public [Date] As DateTime
    Public fInterestRate As Single
    Public tParamsCalls As TypeIVParams
    Public tParamsPuts As TypeIVParams

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf (obj) Is TypeOptionableHistoryRecord Then
            Return Me.Date.CompareTo(CType(obj, TypeOptionableHistoryRecord).Date)
        Else
            Return Me.Date.CompareTo(DirectCast(obj, Date))
        End If
    End Function

End Structure
