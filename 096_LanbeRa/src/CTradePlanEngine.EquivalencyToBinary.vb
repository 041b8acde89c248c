Imports System.IO

''' <summary>
''' The rest of COptionSearchEquivalency (the class is Partial in CTradePlanEngine.vb, whose half
''' only reads): ToBinary, written for this project as FromBinary reads, four Int32 legs and the
''' operator as an Int16.
''' </summary>
Partial Public Class COptionSearchEquivalency

    Private Sub ToBinary(oWriter As BinaryWriter) Implements IOptionSearchEquivalency.ToBinary
        oWriter.Write(mnLegA1)
        oWriter.Write(mnLegA2)
        oWriter.Write(mnLegB1)
        oWriter.Write(mnLegB2)
        oWriter.Write(CShort(mnLegOperator))
    End Sub

End Class
