Imports System.Data
Imports System.Text
Imports CallaRo.modLocalize

''' <summary>
''' The report of a GA rule's samples: how many, how many won, the average profit, APR, bars in
''' trade, signal to noise, Wilder's risk and excursion, over all the samples and per symbol.
''' GenerateReport shows it, or (bSaveToFile) writes it beside the user's reports. In no folder of
''' this part: written for this project from its caller (the GA probe's rule information).
''' </summary>
Public Class CGARulesReport

    Private msUniqueID As String = ""
    Private mnRule As Integer
    Private mdsSamples As DataSet

    Public Sub Initialize(ByVal sUniqueID As String, ByVal nRule As Integer, ByVal dsSamples As DataSet)
        msUniqueID = sUniqueID
        mnRule = nRule
        mdsSamples = dsSamples
    End Sub

    Public Function ReportText() As String
        Dim sb As New StringBuilder
        sb.AppendLine(TL("Rule %1 of %2", mnRule, msUniqueID))
        If mdsSamples Is Nothing OrElse mdsSamples.Tables.Count = 0 Then Return sb.ToString
        Dim dtSamples As DataTable = mdsSamples.Tables(0)
        sb.AppendLine()
        sb.AppendLine(Heading())
        sb.AppendLine(Line(TL("All"), dtSamples.Select()))
        Dim lstSymbols As New SortedSet(Of String)
        For Each oRow As DataRow In dtSamples.Rows
            lstSymbols.Add(CStr(oRow("Symbol")))
        Next
        For Each sSymbol As String In lstSymbols
            sb.AppendLine(Line(sSymbol, dtSamples.Select("Symbol = '" & sSymbol.Replace("'", "''") & "'")))
        Next
        Return sb.ToString
    End Function

    Private Shared ReadOnly masMeasures() As String = {"Profit", "APR", "BarsInTrade", "SNR", "WildersRisk", "Excursion"}

    Private Shared Function Heading() As String
        Dim s As String = TL("Symbol").PadRight(12) & TL("Samples").PadLeft(8) & TL("Won").PadLeft(8)
        For Each sMeasure As String In masMeasures
            s &= sMeasure.PadLeft(12)
        Next
        Return s
    End Function

    Private Shared Function Line(ByVal sName As String, ByVal aoRows() As DataRow) As String
        Dim nWon As Integer = aoRows.Count(Function(r) Not IsDBNull(r("Profit")) AndAlso CDbl(r("Profit")) > 0)
        Dim s As String = sName.PadRight(12) & aoRows.Length.ToString.PadLeft(8) & nWon.ToString.PadLeft(8)
        For Each sMeasure As String In masMeasures
            Dim adValues() As Double = (From r In aoRows Where r.Table.Columns.Contains(sMeasure) AndAlso Not IsDBNull(r(sMeasure)) Select CDbl(r(sMeasure))).ToArray
            s &= If(adValues.Length = 0, "", adValues.Average.ToString("0.00")).PadLeft(12)
        Next
        Return s
    End Function

    Public Sub GenerateReport(ByVal bSaveToFile As Boolean)
        Dim sText As String = ReportText()
        If bSaveToFile Then
            Dim sPath As String = PelviLix.modAppUtils.UserAppPath & "\Reports\" & msUniqueID & "_Rule" & mnRule & ".txt"
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
            IO.File.WriteAllText(sPath, sText)
        Else
            Using frm As New FrmSystemAssistant(TL("Rule Information"), Nothing, TL("Rule %1", mnRule), "", "", "", sText, False, CallaRo.enuSystemClass.enuSystemClassOscillator)
                frm.ShowDialog()
            End Using
        End If
    End Sub

End Class
