''' <summary>
''' The comparison half of modCommonPattern's structPatternKey, which stands in no folder: written
''' for this project from its callers. Keys order by start record, then end record, then type; two
''' keys that are equal in all three are one pattern for the SortedLists that hold them.
''' </summary>
Partial Module modCommonPattern
    Partial Public Structure structPatternKey
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim tX As structPatternKey = CType(x, structPatternKey)
            Dim tY As structPatternKey = CType(y, structPatternKey)

            If tX.nStartRec <> tY.nStartRec Then Return tX.nStartRec.CompareTo(tY.nStartRec)
            If tX.nEndRec <> tY.nEndRec Then Return tX.nEndRec.CompareTo(tY.nEndRec)
            Return CInt(tX.nType).CompareTo(CInt(tY.nType))
        End Function
    End Structure
End Module
