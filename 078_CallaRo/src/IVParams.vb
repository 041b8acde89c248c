' Declares two structures with the same eight fields, one in Single and one in Double; copying
' from the Double form to the Single one narrows each value.
#Region "Option Finder structures"
Public Structure TypeIVParams
    Dim IVA As Single
    Dim IVB As Single
    Dim IVC As Single
    Dim IVD As Single
    Dim IVE As Single
    Dim IVAvg As Single
    Dim VolSum As Single
    Dim OISum As Single
End Structure

Public Structure TypeIVParamsDouble
    Dim IVA As Double
    Dim IVB As Double
    Dim IVC As Double
    Dim IVD As Double
    Dim IVE As Double
    Dim IVAvg As Double
    Dim VolSum As Double
    Dim OISum As Double
End Structure

#End Region
