' Orders pattern results ascending by end date, then strength, then start date, for use wherever a
' non-generic IComparer is expected.
Imports CallaRo

Friend Class CResultsComparer : Implements System.Collections.IComparer

    Public Function Compare(ByVal oX As Object, _
                            ByVal oY As Object) As Integer Implements System.Collections.IComparer.Compare

        ' If either argument is not a TypePatternResult, or all three keys are equal, the function
        ' returns its default value of 0, so such pairs count as equal.
        If (TypeOf oX Is CPatternBase.TypePatternResult) AndAlso _
           (TypeOf oY Is CPatternBase.TypePatternResult) Then

            Dim oXP As CPatternBase.TypePatternResult = oX
            Dim oYP As CPatternBase.TypePatternResult = oY

            Dim r As Integer

            r = oXP.dEndDate.CompareTo(oYP.dEndDate)
            If (r <> 0) Then
                Compare = r
                Exit Function
            End If

            r = oXP.nStrength.CompareTo(oYP.nStrength)
            If (r <> 0) Then
                Compare = r
                Exit Function
            End If

            r = oXP.dStartDate.CompareTo(oYP.dStartDate)
            If (r <> 0) Then
                Compare = r
                Exit Function
            End If

        End If

    End Function

End Class
