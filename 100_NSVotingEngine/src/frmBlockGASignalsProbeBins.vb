''' <summary>
''' Shows a read-only grid of bins, built once in the constructor in one of three layouts: boolean
''' False/True, system No Signal/Long/Short, or numeric ranges taken from an array of boundaries.
''' The system layout also loads two icons from the resource assembly and turns on owner drawing for
''' the signal column, so the OwnerDrawCell handler can paint icons instead of the "Long" and
''' "Short" text. The icons and their streams stay in fields until the Disposed handler releases
''' them. OK only closes the form.
''' </summary>
Public Class frmBlockGASignalsProbeBins

#Region " Windows Form Designer generated code "

	Public Sub New(bSystem As Boolean, bBoolOperator As Boolean, afBins() As Single)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

    mdtBins = New DataTable
    ' The boolean layout wins when both flags are set, and afBins is read only by the indicator
    ' layout.
    If bBoolOperator Then
      SetupBoolean()
    ElseIf bSystem Then
      SetupSystem()
    Else
      SetupIndicator(afBins)
    End If
	End Sub

#End Region
  Dim mdtBins As DataTable

  Private Sub SetupSystem()
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Bin"), System.Type.GetType("System.String"))
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Signal"), System.Type.GetType("System.String"))

    Dim oNewRow As DataRow

    oNewRow = mdtBins.NewRow
    oNewRow.Item(0) = 0
    oNewRow.Item(1) = "No Signal"
    mdtBins.Rows.Add(oNewRow)

    oNewRow = mdtBins.NewRow
    oNewRow.Item(0) = 1
    oNewRow.Item(1) = "Long"
    mdtBins.Rows.Add(oNewRow)

    oNewRow = mdtBins.NewRow
    oNewRow.Item(0) = 2
    oNewRow.Item(1) = "Short"
    mdtBins.Rows.Add(oNewRow)

    tdbBins.DataSource = mdtBins

    SetupSystemGridDrawing(tdbBins)
  End Sub

  Private Sub SetupBoolean()
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Bin"), System.Type.GetType("System.String"))
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Value"), System.Type.GetType("System.String"))

    Dim oNewRow As DataRow

    oNewRow = mdtBins.NewRow
    oNewRow.Item(0) = 0
    oNewRow.Item(1) = "False"
    mdtBins.Rows.Add(oNewRow)

    oNewRow = mdtBins.NewRow
    oNewRow.Item(0) = 1
    oNewRow.Item(1) = "True"
    mdtBins.Rows.Add(oNewRow)

    tdbBins.DataSource = mdtBins

  End Sub

  Private Sub SetupIndicator(afBins() As Single)
    Dim nCounter As Integer

    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Bin"), System.Type.GetType("System.String"))
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Range Start"), System.Type.GetType("System.String"))
    mdtBins.Columns.Add(CallaRo.modLocalize.TL("Range End"), System.Type.GetType("System.String"))

    ' N boundaries give N+1 bins, with the first open at the bottom and the last open at the top.
    ' For example, {1.5, 3} gives bin 0 from "" to 1.5, bin 1 from 1.5 to 3, and bin 2 from 3 to
    ' "". When afBins is Nothing, the grid gets its columns but no rows.
    If Not afBins Is Nothing Then

      Dim oNewRow As DataRow = mdtBins.NewRow
      oNewRow.Item(0) = 0
      oNewRow.Item(1) = ""
      oNewRow.Item(2) = afBins(0)
      Dim nPreviousBin As Single = afBins(0)

      mdtBins.Rows.Add(oNewRow)
      For nCounter = 1 To afBins.GetUpperBound(0)
        oNewRow = mdtBins.NewRow
        oNewRow.Item(0) = nCounter
        oNewRow.Item(1) = nPreviousBin
        oNewRow.Item(2) = afBins(nCounter)
        nPreviousBin = afBins(nCounter)
        mdtBins.Rows.Add(oNewRow)
      Next 'nCounter

      oNewRow = mdtBins.NewRow
      ' After the loop, nCounter is the upper bound plus one, which is the index of the last,
      ' open-ended bin. For a one-element array the loop body never runs and this is 1.
      oNewRow.Item(0) = nCounter
      oNewRow.Item(1) = nPreviousBin
      oNewRow.Item(2) = ""
      mdtBins.Rows.Add(oNewRow)
    End If

    tdbBins.SetDataBinding(mdtBins, "", True)
    tdbBins.DataSource = mdtBins
  End Sub

  Dim moLongImage As Image
  Dim moShortImage As Image
  ''' <summary>
  ''' The streams are kept because Image.FromStream needs its stream to stay open for as long as the
  ''' image is used.
  ''' </summary>
  Dim moLongStream As System.IO.Stream
  Dim moShortStream As System.IO.Stream

  Private Sub SetupSystemGridDrawing(ByRef tdbGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
    Dim oRes As New NSVotingEngineResource.VotingEngineResource
    Dim oResStream As System.IO.Stream

    ' Only display column 1, which holds the signal text, is owner-drawn.
    tdbGrid.Splits(0).DisplayColumns(1).OwnerDraw = True

    oResStream = oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
    moLongStream = oResStream
    moLongImage = Image.FromStream(oResStream)

    oResStream = oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
    moShortStream = oResStream
    moShortImage = Image.FromStream(oResStream)
  End Sub

  Private Sub frmBlockGASignalsProbeBins_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
    ' The images are disposed before the streams they were read from.
    If moLongImage IsNot Nothing Then moLongImage.Dispose()
    If moShortImage IsNot Nothing Then moShortImage.Dispose()
    If moLongStream IsNot Nothing Then moLongStream.Dispose()
    If moShortStream IsNot Nothing Then moShortStream.Dispose()
  End Sub

	Protected Overrides Sub TranslateForm()
    Me.Text = CallaRo.modLocalize.TL("Gene's Bins")
    cmdOK.Text = CallaRo.modLocalize.TL("&OK")
  End Sub

  Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
    Me.Close()
  End Sub

  Private Sub tdbBins_OwnerDrawCell(sender As Object, e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbBins.OwnerDrawCell
    ' This compares against the untranslated cell values set in SetupSystem, so only those two
    ' rows are painted and "No Signal" keeps the default drawing.
    If e.Col = 1 And (e.Text = "Long" Or e.Text = "Short") Then
      ' Setting Handled stops the grid from drawing the text, so the back colour is filled first
      ' to clear the cell before the icon is drawn 2 pixels inside its top-left corner.
      e.Handled = True
      Dim oBackPen As New SolidBrush(e.Style.BackColor)
      e.Graphics.FillRectangle(oBackPen, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
      If e.Text = "Long" Then
        e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
      Else
        e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
      End If
      oBackPen.Dispose()
    End If
  End Sub
End Class
