Imports System.Data
Imports CallaRo.modLocalize

''' <summary>
''' The samples a GA rule matched, as a scatter plot: one of their measures (profit, APR, bars in
''' trade, signal to noise, Wilder's risk, excursion) against another, a point a sample (green for
''' a long rule, red for a short one), with the zero lines. In no folder of this part: written for
''' this project from its caller (the GA probe's rule samples).
''' </summary>
Public Class frmBlockGASignalsScatter
    Inherits CallaRo.frmBase

    Private ReadOnly cmbX As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly cmbY As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly lblX As New Label With {.AutoSize = True}
    Private ReadOnly lblY As New Label With {.AutoSize = True}
    Private ReadOnly picPlot As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private ReadOnly mdtSamples As DataTable
    Private ReadOnly mbLong As Boolean

    Public Sub New(ByVal dtSamples As DataTable, ByVal bLong As Boolean)
        MyBase.New()
        mdtSamples = dtSamples
        mbLong = bLong
        Size = New Size(560, 460)
        StartPosition = FormStartPosition.CenterParent
        Dim oTop As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        oTop.Controls.AddRange(New Control() {lblX, cmbX, lblY, cmbY})
        Controls.Add(picPlot)
        Controls.Add(oTop)
        For Each oColumn As DataColumn In dtSamples.Columns
            If oColumn.DataType IsNot GetType(String) AndAlso oColumn.DataType IsNot GetType(Date) Then
                cmbX.Items.Add(oColumn.ColumnName)
                cmbY.Items.Add(oColumn.ColumnName)
            End If
        Next
        cmbX.SelectedIndex = Math.Max(0, cmbX.Items.IndexOf("BarsInTrade"))
        cmbY.SelectedIndex = Math.Max(0, cmbY.Items.IndexOf("Profit"))
        AddHandler cmbX.SelectedIndexChanged, Sub() picPlot.Invalidate()
        AddHandler cmbY.SelectedIndexChanged, Sub() picPlot.Invalidate()
        AddHandler picPlot.Paint, AddressOf picPlot_Paint
        AddHandler picPlot.Resize, Sub() picPlot.Invalidate()
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Rule Samples (%1)", TL(If(mbLong, "Long", "Short")))
        lblX.Text = TL("X:")
        lblY.Text = TL("Y:")
    End Sub

    Private Sub picPlot_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If cmbX.SelectedItem Is Nothing OrElse cmbY.SelectedItem Is Nothing Then Return
        Dim lstPoints As New List(Of PointF)
        For Each oRow As DataRow In mdtSamples.Rows
            If IsDBNull(oRow(CStr(cmbX.SelectedItem))) OrElse IsDBNull(oRow(CStr(cmbY.SelectedItem))) Then Continue For
            lstPoints.Add(New PointF(CSng(oRow(CStr(cmbX.SelectedItem))), CSng(oRow(CStr(cmbY.SelectedItem)))))
        Next
        Const nMargin As Integer = 40
        Dim rcPlot As New Rectangle(nMargin, 10, Math.Max(1, picPlot.Width - nMargin - 10), Math.Max(1, picPlot.Height - nMargin - 10))
        e.Graphics.DrawRectangle(Pens.Gray, rcPlot)
        If lstPoints.Count = 0 Then Return
        Dim fMinX As Single = Math.Min(0, lstPoints.Min(Function(p) p.X)), fMaxX As Single = Math.Max(0, lstPoints.Max(Function(p) p.X))
        Dim fMinY As Single = Math.Min(0, lstPoints.Min(Function(p) p.Y)), fMaxY As Single = Math.Max(0, lstPoints.Max(Function(p) p.Y))
        If fMaxX = fMinX Then fMaxX = fMinX + 1
        If fMaxY = fMinY Then fMaxY = fMinY + 1
        Dim ToX = Function(f As Single) rcPlot.Left + (f - fMinX) / (fMaxX - fMinX) * rcPlot.Width
        Dim ToY = Function(f As Single) rcPlot.Bottom - (f - fMinY) / (fMaxY - fMinY) * rcPlot.Height
        e.Graphics.DrawLine(Pens.LightGray, rcPlot.Left, ToY(0), rcPlot.Right, ToY(0))
        e.Graphics.DrawLine(Pens.LightGray, ToX(0), rcPlot.Top, ToX(0), rcPlot.Bottom)
        Using oBrush As New SolidBrush(If(mbLong, Color.Green, Color.Red))
            For Each p As PointF In lstPoints
                e.Graphics.FillEllipse(oBrush, ToX(p.X) - 2, ToY(p.Y) - 2, 4, 4)
            Next
        End Using
        e.Graphics.DrawString(fMinX.ToString("0.##") & " .. " & fMaxX.ToString("0.##"), Font, Brushes.Black, rcPlot.Left, rcPlot.Bottom + 4)
        e.Graphics.DrawString(fMaxY.ToString("0.##"), Font, Brushes.Black, 2, rcPlot.Top)
        e.Graphics.DrawString(fMinY.ToString("0.##"), Font, Brushes.Black, 2, rcPlot.Bottom - Font.Height)
    End Sub

End Class
