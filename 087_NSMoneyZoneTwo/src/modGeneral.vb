Option Strict On
Option Explicit On

Imports CallaRo

Module modGeneral
    Public Const VBTRACETXTFILE As String = "MoneyZone2.txt"
    Friend goMouse As INSMouse
    ''' <summary>
    ''' afParams needs at least seven values: indices 0 to 3 and 6 are read.
    ''' </summary>
    Friend Function GetMZLevels(oDp As CNSDPBase, oIndicators As CIndicatorLibBase, _
                bPlot As Boolean, oPlot As CSystemPlotBase, nEntryRec As Integer, _
                afParams() As Single, ByRef afMZHigh() As Single, _
                ByRef afMZLow() As Single) As Boolean

        Dim i As Integer
        Dim bReversalBaseCase As Boolean

        Dim oMZ As New CMoneyZone
        If oMZ Is Nothing Then Return False


        ' Run the Money Zone indicator (1 calculation)
        For i = 0 To 3
            oMZ.ParameterValue(i) = afParams(i)
        Next i
        oMZ.ParameterValue(oMZ.NumParameters - 1) = 100.0F
        ' This is written after the last parameter, so if NumParameters is 5 it overwrites the 100
        ' set above.
        oMZ.ParameterValue(4) = afParams(6)
        If Not oMZ.GetEntryFilterDataWithStartRec(oDp, nEntryRec, oIndicators, _
                    afMZHigh, afMZLow, bReversalBaseCase) Then
            Return False
        End If

        oMZ = Nothing
        Return True

    End Function
End Module
