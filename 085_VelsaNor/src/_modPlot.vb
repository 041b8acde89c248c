' Collects the indicator series, histograms, trend lines, scales and label levels that script
' calls request, then draws them onto a chart in one pass. Each thread keeps its own stack of plot
' contexts (TypePlotData) and a matching stack of plot-enabled flags. Both stacks live in
' module-level SortedLists keyed by managed thread id, and one ReaderWriterLock guards them. A
' caller must first push a context with PushPlotObject and a flag with PushPlotFlag. The Plot*,
' _Plot*, trend-line, scale and label functions then return at once while the top flag is False;
' otherwise they add or update named PlotStruct entries in the top context and sync line color,
' width and style with the CPlottableBase. _PlotMultiple later fills gaps, computes scales and
' sends everything to the CSystemPlotBase, and PopPlotObject and PopPlotFlag unwind the stacks;
' because the context is a Structure, every change is stored by popping it, editing it and pushing
' it back under the writer lock.
Imports System.Drawing
Imports CallaRo
Imports PelviLix

<CLSCompliant(False)>
Public Module _modPlot


#Region " Constants - Enums "

	''' <summary>
	''' Equals the most negative finite Single. Like NaN, it marks a bar with no value: FixInputData
	''' treats it as a gap, FindValidIndex skips it, and _SetScales ignores it as a bound.
	''' </summary>
	Private Const FLRVALUE As Single = -3.4028235E+38!
	''' <summary>
	''' Milliseconds that each lock acquisition waits. ReaderWriterLock throws an
	''' ApplicationException if the lock is not granted in that time.
	''' </summary>
	Private Const TIMEOUT As Integer = 10000

#End Region

#Region " Types "

	''' <summary>
	''' Per-thread plot context holding the target chart and plottable, the named series grouped by
	''' kind, optional per-bar scales and label levels. Being a Structure, a copy read from a stack
	''' is detached, so scalar field changes count only once pushed back, while its array fields
	''' still refer to the same arrays.
	''' </summary>
	Private Structure TypePlotData


		Dim oPlot As CSystemPlotBase
		Dim oPlottable As CPlottableBase
		Dim bPlotted As Boolean
		''' <summary>
		''' Starts at 0 because PushPlotObject leaves it unset. CreateNewLine hands out its value
		''' and then increments it.
		''' </summary>
		Dim nLineCounter As Int32        ' global counter for new line in plotting code
		''' <summary>
		''' One array per plot kind. Value series are looked up by name, so each name appears once
		''' per array; trend arrays can gain further entries with the same name when a line's
		''' coordinates change (see InitPlotTrendStruct).
		''' </summary>
		Dim atPlotStructs() As PlotStruct
		Dim atPlotPriceStructs() As PlotStruct
		Dim atPlotVolStructs() As PlotStruct
		Dim atPlotTrend() As PlotStruct
		Dim atPlotPriceTrend() As PlotStruct
		Dim atPlotVolTrend() As PlotStruct
		Dim atPlotHist() As PlotStruct
		''' <summary>
		''' Per-bar vertical bounds shared by the scaled kinds. They stay Nothing until _SetScales
		''' or SetScales fills them; otherwise _PlotMultiple derives its own from the series.
		''' </summary>
		Dim afMinScales() As Single
		Dim afMaxScales() As Single
		''' <summary>
		''' Label levels appended by AddLabels. When present, _PlotMultiple draws a custom scale at
		''' these levels instead of the automatic one.
		''' </summary>
		Dim afLabels() As Single
	End Structure

	''' <summary>
	''' One named value series or one trend line. Value series use afValues, with nStartRec..nEndRec
	''' set to the first and last valid bar; trend lines use the points (afX1, afY1) and (afX2,
	''' afY2). Color is the scalar lLineColor unless alLineColor is not Nothing, in which case it
	''' holds one Win32 color per bar.
	''' </summary>
	Private Structure PlotStruct
		Dim sName As String
		Dim nType As enuPlotType
		Dim nStartRec As Int32
		Dim nEndRec As Int32
		Dim afValues() As Single
		Dim lLineColor As Int32
		Dim alLineColor() As Int32
		Dim nLineStyle As enuLineStyle
		Dim nLineWidth As Int16
		''' <summary>
		''' Per-bar scale bounds of this series alone, filled by GetMinMax or GetRealMinAndMaxArray
		''' and merged across series by GetMinAndMaxForWholePlot.
		''' </summary>
		Dim afScaleMinValue() As Single
		Dim afScaleMaxvalue() As Single
		''' <summary>
		''' Index of the matching line in the CPlottableBase. Every property read or write for this
		''' series goes through it.
		''' </summary>
		Dim nLineIndex As Int32
		''' <summary>
		''' True once the scale arrays hold this series' computed bounds, so
		''' GetMinAndMaxForWholePlot does not compute them again.
		''' </summary>
		Dim bRealMinMax As Boolean
		Dim afX1 As Single, afX2 As Single, afY1 As Single, afY2 As Single
		''' <summary>
		''' Histogram base level. Only PlotHist entries set it, and GetMinAndMaxForWholePlot also
		''' uses it to widen the shared scale.
		''' </summary>
		Dim fLevel As Single

		''' <summary>
		''' Whole-array series with one color. The values are copied into a new array, so later
		''' changes to the caller's array do not reach the struct; afValues must not be Nothing.
		''' </summary>
		Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal nStart As Int32, ByVal nEnd As Int32, ByVal afValues() As Single, ByVal lLineColor As Int32, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16)
			Me.sName = sName
			Me.nType = nType
			nStartRec = nStart
			nEndRec = nEnd
			ReDim Me.afValues(afValues.Length - 1)
			Array.Copy(afValues, Me.afValues, afValues.Length)
			Me.lLineColor = lLineColor
			Me.nLineStyle = nLineStyle
			Me.nLineWidth = nLineWidth
		End Sub


		''' <summary>
		''' Per-bar color series. lLineColor stays 0, and alLineColor gets one zero entry per value,
		''' so callers set colors bar by bar.
		''' </summary>
		Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal nStart As Int32, ByVal nEnd As Int32, ByVal afValues() As Single, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16)
			Me.sName = sName
			Me.nType = nType
			nStartRec = nStart
			nEndRec = nEnd
			ReDim Me.afValues(afValues.Length - 1)
			Array.Copy(afValues, Me.afValues, afValues.Length)
			Me.nLineStyle = nLineStyle
			Me.nLineWidth = nLineWidth
			ReDim alLineColor(afValues.Length - 1)

		End Sub

		''' <summary>
		''' Trend-line entry holding only the two points, color, style and width. afValues stays
		''' Nothing until the caller assigns it.
		''' </summary>
		Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal lLineColor As Int32, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16)

			Me.sName = sName
			Me.nType = nType
			Me.afX1 = afX1
			Me.afX2 = afX2
			Me.afY1 = afY1
			Me.afY2 = afY2
			Me.lLineColor = lLineColor
			Me.nLineStyle = nLineStyle
			Me.nLineWidth = nLineWidth
		End Sub

	End Structure

	''' <summary>
	''' Plot kind. It selects which context array holds a series and which drawing routine renders
	''' it.
	''' </summary>
	Private Enum enuPlotType
		Plot = 0
		PlotPrice = 1
		PlotVol = 2
		PlotTrend = 3
		PlotPriceTrend = 4
		PlotVolTrend = 5
		PlotHist = 6
	End Enum

#End Region

#Region " Global variables "
	''' <summary>
	''' Guards both SortedLists. Peeks take the reader lock, and each pop-edit-push in this module
	''' takes the writer lock.
	''' </summary>
	Private moDataLock As New System.Threading.ReaderWriterLock()
	''' <summary>
	''' Stack of plot contexts per managed thread id. Plot calls work on the top entry, so a nested
	''' context hides the outer one until it is popped.
	''' </summary>
	Private mcolPlotData As New SortedList(Of Integer, Stack(Of TypePlotData))
	''' <summary>
	''' Per-thread stack of plot-enabled flags. The top value gates the Plot*, _Plot*, trend-line,
	''' scale and label entry points.
	''' </summary>
	Private mcolPlotStack As New SortedList(Of Integer, Stack(Of Boolean))
#End Region


	''' <summary>
	''' Starts a new context for the current thread with empty series arrays and bPlotted False. It
	''' must come before any plot call on this thread, because the lookups by thread id throw
	''' KeyNotFoundException when no stack was ever created.
	''' </summary>
	Friend Sub PushPlotObject(oPlot As CallaRo.CSystemPlotBase, oPlottable As CallaRo.CPlottableBase)
		Dim tPlotData As TypePlotData
		tPlotData.oPlot = oPlot
		tPlotData.oPlottable = oPlottable
		tPlotData.bPlotted = False
		PushPlotData(tPlotData)
	End Sub

	''' <summary>
	''' Discards the thread's top context, along with its series. The thread's entry stays in the
	''' list even when its stack becomes empty.
	''' </summary>
	Friend Sub PopPlotObject()
		PopPlotData()
	End Sub

#Region "Data Objects Handling"
	''' <summary>
	''' Creates the thread's stack on first use and then pushes. Both steps run under the writer
	''' lock because SortedList.Add changes the shared list.
	''' </summary>
	Private Sub PushPlotData(tPlotData As TypePlotData)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			If Not mcolPlotData.ContainsKey(Threading.Thread.CurrentThread.ManagedThreadId) Then
				mcolPlotData.Add(Threading.Thread.CurrentThread.ManagedThreadId, New Stack(Of TypePlotData))
			End If
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tPlotData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	Private Function PopPlotData() As TypePlotData
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			' Stack.Pop throws InvalidOperationException when the stack is empty, so each pop must
			' match an earlier push on the same thread.
			Return mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Function

	''' <summary>
	''' Returns a copy of the top context. Changes to its scalar fields are lost unless pushed back,
	''' but its arrays are the same ones held on the stack.
	''' </summary>
	Private Function PeekPlotData() As TypePlotData
		moDataLock.AcquireReaderLock(TIMEOUT)
		Try
			Return mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Peek()
		Finally
			moDataLock.ReleaseReaderLock()
		End Try
	End Function

	' Returns the current line number for lines added by the user's code.
	Private Function CreateNewLine() As Int32
		' Pop, increment and push, so the updated counter replaces the top context. The first call
		' on a context returns 0, the next returns 1, and so on.
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			Dim oTemp As TypePlotData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			CreateNewLine = oTemp.nLineCounter
			oTemp.nLineCounter += 1
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(oTemp)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Function


	''' <summary>
	''' Tells whether this context produced any drawing. The getter peeks; the setter pops, edits
	''' and pushes under the writer lock.
	''' </summary>
	Public Property _Plotted() As Boolean
		Get
			Return PeekPlotData().bPlotted
		End Get
		Set(value As Boolean)
			moDataLock.AcquireWriterLock(TIMEOUT)
			Try
				Dim oTemp As TypePlotData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
				oTemp.bPlotted = value
				mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(oTemp)
			Finally
				moDataLock.ReleaseWriterLock()
			End Try
		End Set
	End Property

#End Region

#Region "PlotFlag Control"

	''' <summary>
	''' Pushes whether plotting is enabled on this thread. An inner scope can disable drawing, and
	''' PopPlotFlag restores the outer value.
	''' </summary>
	Public Sub PushPlotFlag(bPlot As Boolean)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			If Not mcolPlotStack.ContainsKey(Threading.Thread.CurrentThread.ManagedThreadId) Then
				mcolPlotStack.Add(Threading.Thread.CurrentThread.ManagedThreadId, New Stack(Of Boolean))
			End If
			mcolPlotStack(Threading.Thread.CurrentThread.ManagedThreadId).Push(bPlot)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub


	''' <summary>
	''' Throws if there are more pops than pushes on this thread.
	''' </summary>
	Public Sub PopPlotFlag()
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			mcolPlotStack(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Throws if this thread never pushed a flag, so PushPlotFlag must precede any gated plot call.
	''' </summary>
	Public Function PeekPlotFlag() As Boolean
		moDataLock.AcquireReaderLock(TIMEOUT)
		Try
			Return mcolPlotStack(Threading.Thread.CurrentThread.ManagedThreadId).Peek()
		Finally
			moDataLock.ReleaseReaderLock()
		End Try
	End Function

	' No drawing functions unless the Plot flag is set
#End Region

	''' <summary>
	''' Whole-array line plot with the defaults Blue, width 1 and solid. For a new series,
	''' GivenProperty.None lets the plottable's stored width, color and style replace these
	''' defaults. The array comes from a peeked copy and is passed ByRef so HandlePlotInstanceNoBar
	''' can grow it.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub Plot(sName As String, afData() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, Color.Blue, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		' The local array may now be a new, larger array made by ReDim Preserve. It must replace
		' the field in the stacked context, or the added series would be lost.
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Same as above, but with GivenProperty.Color the given color is written to the plottable;
	''' width and style still come from the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub Plot(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' GivenProperty.ColorWidth writes both color and width to the plottable, with width capped at
	''' 10. Style still comes from the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub Plot(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, nWidth, enuLineStyle.psSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar form that sets only the value at nBar. A new series starts as an all-FLRVALUE array,
	''' so bars that are never set stay gaps. bColorArray False keeps one scalar color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _Plot(nBar As Int32, sName As String, ffData As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, Color.Blue, 1, enuLineStyle.psSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' bColorArray True stores ColorName in a per-bar color array, so each call can give its own
	''' bar a different color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _Plot(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, 1, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar value and color as in the overload above, with the width also written to the
	''' plottable (capped at 10).
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _Plot(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotStructs() As PlotStruct = tData.atPlotStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, nWidth, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.Plot, 0, 0, atPlotStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotStructs = atPlotStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Whole-array series for the price panel. It is drawn through PlotPriceIndicator without the
	''' shared scales, and zeros at either end are trimmed as invalid by FindValidIndex.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPrice(sName As String, afData() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotPric As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, Color.Blue, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotPrice, 0, 0, atPlotPric)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atPlotPric
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Price-panel series whose given color is written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPrice(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocals As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotPrice, 0, 0, atLocals)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atLocals
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Price-panel series whose given color and width are written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPrice(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocals As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, nWidth, enuLineStyle.psSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotPrice, 0, 0, atLocals)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atLocals
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Per-bar price-panel value. Unset bars stay FLRVALUE, and FindValidIndex trims them at the
	''' ends.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotPrice(nBar As Int32, sName As String, ffData As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocals As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, Color.Blue, 1, enuLineStyle.psSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotPrice, 0, 0, atLocals)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atLocals
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar price-panel value with a per-bar color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotPrice(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocals As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, 1, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotPrice, 0, 0, atLocals)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atLocals
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar price-panel value with per-bar color and width.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotPrice(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocals As PlotStruct() = tData.atPlotPriceStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, nWidth, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotPrice, 0, 0, atLocals)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotPriceStructs = atLocals
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Whole-array series for the volume panel. After drawing these series, PlotPlotsNoScales also
	''' draws the volume signals.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolume(sName As String, afData() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotVol As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, Color.Blue, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotVol, 0, 0, atPlotVol)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atPlotVol
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Volume-panel series whose given color is written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolume(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocalStructs As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotVol, 0, 0, atLocalStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atLocalStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Volume-panel series whose given color and width are written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolume(sName As String, afData() As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atLocalStructs As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, 0, ColorName, nWidth, enuLineStyle.psSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotVol, 0, 0, atLocalStructs)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atLocalStructs
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Per-bar volume-panel value with a single scalar color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotVolume(nBar As Int32, sName As String, ffData As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotVol As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, Color.Blue, 1, enuLineStyle.psSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotVol, 0, 0, atPlotVol)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atPlotVol
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar volume-panel value with a per-bar color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotVolume(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotVol As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, 1, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotVol, 0, 0, atPlotVol)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atPlotVol
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' Per-bar volume-panel value with per-bar color and width.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotVolume(nBar As Int32, sName As String, ffData As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atPlotVol As PlotStruct() = tData.atPlotVolStructs
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, ffData, 0, ColorName, nWidth, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotVol, 0, 0, atPlotVol)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotVolStructs = atPlotVol
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub


	''' <summary>
	''' Two-point line on the indicator panel, drawn with the shared scales. X values are bar
	''' indexes and are accepted only from 0 to NumRec - 1.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotTrendLine(Name As String, aFX1 As Single, aFY1 As Single, aFX2 As Single, aFY2 As Single)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, Color.Blue, 1, enuLineStyle.psSolid, enuPlotType.PlotTrend, CPlottableBase.GivenProperty.None)

	End Sub

	''' <summary>
	''' Indicator-panel trend line whose given color is written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotTrendLine(Name As String, aFX1 As Single, aFY1 As Single, aFX2 As Single, aFY2 As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, ColorName, 1, enuLineStyle.psSolid, enuPlotType.PlotTrend, CPlottableBase.GivenProperty.Color)

	End Sub

	''' <summary>
	''' Indicator-panel trend line whose given color and width are written to the plottable.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotTrendLine(Name As String, aFX1 As Single, aFY1 As Single, aFX2 As Single, aFY2 As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, ColorName, nWidth, enuLineStyle.psSolid, enuPlotType.PlotTrend, CPlottableBase.GivenProperty.ColorWidth)

	End Sub
	''' <summary>
	''' Two-point line on the price panel. It is drawn by PlotPriceLine without the shared scales.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPriceTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, Color.Blue, 1, enuLineStyle.psSolid, enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.None)

	End Sub

	''' <summary>
	''' Price-panel trend line with a given color.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPriceTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, 1, enuLineStyle.psSolid, enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.Color)

	End Sub
	''' <summary>
	''' Price-panel trend line with a given color and width.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotPriceTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, nWidth, enuLineStyle.psSolid, enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.ColorWidth)

	End Sub

	''' <summary>
	''' Two-point line on the volume panel, drawn by PlotVolumeLine without the shared scales.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolumeTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, Color.Blue, 1, enuLineStyle.psSolid, enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.None)

	End Sub

	''' <summary>
	''' Volume-panel trend line with a given color.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolumeTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, 1, enuLineStyle.psSolid, enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.Color)

	End Sub
	''' <summary>
	''' Volume-panel trend line with a given color and width.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotVolumeTrendLine(Name As String, FX1 As Single, FY1 As Single, FX2 As Single, FY2 As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, nWidth, enuLineStyle.psSolid, enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.ColorWidth)

	End Sub

	''' <summary>
	''' Whole-array histogram. The base level is the single value afBaseLevel(NumRec - 1), so only
	''' the last bar's entry counts, and afBaseLevel needs at least NumRec elements or the index
	''' throws.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotHist(sName As String, afData() As Single, afBaseLevel() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, afBaseLevel(SymbolData.NumRec - 1), Color.Blue, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Histogram with a given color and width. The base level again comes only from the last bar of
	''' afBaseLevel.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotHist(sName As String, afData() As Single, afBaseLevel() As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, afBaseLevel(SymbolData.NumRec - 1), ColorName, nWidth, enuLineStyle.psSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Histogram with a given color.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotHist(sName As String, afData() As Single, afBaseLevel() As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceNoBar(tData.oPlottable, sName, afData, afBaseLevel(SymbolData.NumRec - 1), ColorName, 1, enuLineStyle.psSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Per-bar histogram. The fBaseLevel given is stored only when the series is first created;
	''' later calls change only that bar's value.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotHist(nBar As Int32, sName As String, fData As Single, fBaseLevel As Single)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, fData, fBaseLevel, Color.Blue, 1, enuLineStyle.psSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Per-bar histogram with per-bar color and width.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotHist(nBar As Int32, sName As String, fData As Single, fBaseLevel As Single, <COTLangIgnore()> ColorName As Color, nWidth As Int16)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, fData, fBaseLevel, ColorName, nWidth, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Per-bar histogram with a per-bar color.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotHist(nBar As Int32, sName As String, fData As Single, fBaseLevel As Single, <COTLangIgnore()> ColorName As Color)

		If Not PeekPlotFlag() Then Exit Sub
		Dim tData As TypePlotData = PeekPlotData()
		Dim atHist As PlotStruct() = tData.atPlotHist
		HandlePlotInstanceWithbar(tData.oPlottable, nBar, sName, fData, fBaseLevel, ColorName, 1, enuLineStyle.psSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotHist, 0, 0, atHist)
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			tData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.atPlotHist = atHist
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub


	''' <summary>
	''' Sets per-bar scale bounds. On the first call, with the arrays still Nothing, it allocates
	''' NumRec-length arrays and fills every bar with the given bounds, or leaves zeros where a
	''' bound is NaN or FLRVALUE. Later calls overwrite only bar nBar.
	''' </summary>
	Public Sub _SetScales(nBar As Int32, fMinScale As Single, fMaxScale As Single)

		Dim fMinScales() As Single, fMaxScales() As Single, nNumRec As Int32

		If Not PeekPlotFlag() Then Exit Sub
		nNumRec = SymbolData.NumRec
		' The arrays read from the peeked copy are the stacked ones, so per-bar writes already
		' land there. The push at the end matters for the first allocation.
		With PeekPlotData()
			fMaxScales = .afMaxScales
			fMinScales = .afMinScales
		End With

		' A missing max (NaN or FLRVALUE), or one below the min, collapses to the min: for
		' example, min 10 and max 5 gives max 10.
		If Not (Not Single.IsNaN(fMaxScale) AndAlso fMaxScale <> FLRVALUE) OrElse fMaxScale < fMinScale Then
			fMaxScale = fMinScale
		End If

		'Set the upper scale value for the bar, according to the input data
		'First call.
		If fMinScales Is Nothing OrElse fMaxScales Is Nothing Then
			ReDim fMinScales(nNumRec - 1)
			ReDim fMaxScales(nNumRec - 1)
			If Not Single.IsNaN(fMinScale) AndAlso fMinScale <> FLRVALUE Then
				InitSingleArray(fMinScales, fMinScale)
			End If
			If Not Single.IsNaN(fMaxScale) AndAlso fMaxScale <> FLRVALUE Then
				InitSingleArray(fMaxScales, fMaxScale)
			End If
		Else
			'Other calls - all other indicators
			If nBar < nNumRec AndAlso nBar >= 0 Then
				If Not Single.IsNaN(fMinScale) AndAlso fMinScale <> FLRVALUE Then
					fMinScales(nBar) = fMinScale
				End If
				If Not Single.IsNaN(fMaxScale) AndAlso fMaxScale <> FLRVALUE Then
					fMaxScales(nBar) = fMaxScale
				End If
			End If
		End If

		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			Dim tData As TypePlotData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.afMaxScales = fMaxScales
			tData.afMinScales = fMinScales
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Stores the caller's arrays by reference, replacing any per-bar scales, so later edits the
	''' caller makes to them show at drawing time. Because afMinScales is no longer Nothing,
	''' _PlotMultiple skips its own scale computation.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub SetScales(afMinScales() As Single, afMaxScales() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			Dim tData As TypePlotData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			tData.afMaxScales = afMaxScales
			tData.afMinScales = afMinScales
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Only the last element becomes a label level, so each call adds exactly one level.
	''' </summary>
	<Editor.COTLanguageFunctions>
	Public Sub PlotLabel(afValues() As Single)

		If Not PeekPlotFlag() Then Exit Sub
		If afValues Is Nothing OrElse afValues.Length = 0 Then Exit Sub
		AddLabels(afValues(afValues.Length - 1))
	End Sub

	''' <summary>
	''' The value is taken only on the last bar, so a per-bar script adds one label per run instead
	''' of one per bar.
	''' </summary>
	<Editor.COTLanguageFunctions(False)>
	Public Sub _PlotLabel(nBar As Int32, fValue As Single)

		If Not PeekPlotFlag() Then Exit Sub
		If nBar = SymbolData.NumRec - 1 Then
			AddLabels(fValue)
		End If
	End Sub

	''' <summary>
	''' Sets _Plotted first, taking and releasing the writer lock, and then appends fValue under a
	''' new writer lock.
	''' </summary>
	Private Sub AddLabels(fValue As Single)

		_Plotted = True
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			Dim tData As TypePlotData = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			If tData.afLabels Is Nothing Then
				ReDim tData.afLabels(0)
			Else
				' ReDim Preserve with an upper bound equal to the current length adds one slot: 2
				' levels become 3, and the new value goes to index 2.
				ReDim Preserve tData.afLabels(tData.afLabels.Length)
			End If
			tData.afLabels(tData.afLabels.Length - 1) = fValue
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(tData)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try

	End Sub

	''' <summary>
	''' Renders the current context: gap filling, scale computation when none was set, each kind
	''' drawn, then the scale axis. It does not check the plot flag, and it returns quietly when the
	''' context has no CSystemPlotBase.
	''' </summary>
	Public Sub _PlotMultiple()

		Dim tData As TypePlotData = PeekPlotData()
		Dim oPlot As CSystemPlotBase = tData.oPlot
		Dim fNoMinAndMaxScales As Boolean = False
		If oPlot Is Nothing Then Exit Sub
		Dim nNumRec As Int32, aFMinScales() As Single, aFMaxScales() As Single

		' FixInputData edits elements of the shared arrays, so the bounds and filled gaps persist
		' in the stacked context. Trend entries only get their bounds; their afValues come from
		' SymbolData.ArrClose.
		If Not tData.atPlotTrend Is Nothing Then
			For i As Int32 = 0 To tData.atPlotTrend.Length - 1
				FixInputData(tData.atPlotTrend(i), enuPlotType.PlotTrend)
			Next
		End If
		If Not tData.atPlotStructs Is Nothing Then
			For i As Int32 = 0 To tData.atPlotStructs.Length - 1
				FixInputData(tData.atPlotStructs(i), enuPlotType.Plot)
			Next
		End If
		If Not tData.atPlotHist Is Nothing Then
			For i As Int32 = 0 To tData.atPlotHist.Length - 1
				FixInputData(tData.atPlotHist(i), enuPlotType.PlotHist)
			Next
		End If

		' Scales come from the series only when no script set them. The first non-empty group
		' (trend, then line, then histogram) seeds them, and fNoMinAndMaxScales records the
		' seeding. The result stays in the local copy tData, so the stacked context keeps Nothing
		' and the next call computes again.
		If tData.afMinScales Is Nothing Then
			nNumRec = SymbolData.NumRec
			ReDim aFMinScales(nNumRec - 1)
			ReDim aFMaxScales(nNumRec - 1)
			GetMinAndMaxForWholePlot(tData.atPlotTrend, nNumRec, fNoMinAndMaxScales, aFMinScales, aFMaxScales)
			GetMinAndMaxForWholePlot(tData.atPlotStructs, nNumRec, fNoMinAndMaxScales, aFMinScales, aFMaxScales)
			GetMinAndMaxForWholePlot(tData.atPlotHist, nNumRec, fNoMinAndMaxScales, aFMinScales, aFMaxScales)
			tData.afMinScales = aFMinScales
			tData.afMaxScales = aFMaxScales
		End If
		' Drawing order is line series, price, volume, the three trend kinds, then histograms. The
		' price and volume kinds have their gaps filled inside PlotPlotsNoScales.
		PlotPlotsWithScales(oPlot, enuPlotType.Plot, tData.atPlotStructs, tData.afMinScales, tData.afMaxScales)
		PlotPlotsNoScales(oPlot, enuPlotType.PlotPrice, tData.atPlotPriceStructs)
		PlotPlotsNoScales(oPlot, enuPlotType.PlotVol, tData.atPlotVolStructs)
		PlotTrendLines(oPlot, enuPlotType.PlotTrend, tData.atPlotTrend, tData.afMinScales, tData.afMaxScales)
		PlotTrendLines(oPlot, enuPlotType.PlotPriceTrend, tData.atPlotPriceTrend, tData.afMinScales, tData.afMaxScales)
		PlotTrendLines(oPlot, enuPlotType.PlotVolTrend, tData.atPlotVolTrend, tData.afMinScales, tData.afMaxScales)
		PlotPlotsWithScales(oPlot, enuPlotType.PlotHist, tData.atPlotHist, tData.afMinScales, tData.afMaxScales)
		' An axis is drawn only when a scaled kind has entries; output made only of price or
		' volume series draws none.
		If (Not tData.atPlotStructs Is Nothing AndAlso tData.atPlotStructs.Length > 0) OrElse
            (Not tData.atPlotTrend Is Nothing AndAlso tData.atPlotTrend.Length > 0) OrElse
            (Not tData.atPlotHist Is Nothing AndAlso tData.atPlotHist.Length > 0) Then

			If tData.afLabels Is Nothing Then
				oPlot.PlotFullScaleAuto(tData.afMinScales, tData.afMaxScales)
			Else
				PlotScaleLabels(oPlot, tData.afMinScales, tData.afMaxScales, tData.afLabels)
			End If
		End If

	End Sub

	'Plot Trend Lines
	Private Sub PlotTrendLines(oPlot As CallaRo.CSystemPlotBase, nType As enuPlotType, atPlots() As PlotStruct, afMinScales() As Single, afMaxScales() As Single)
		' Indicator-panel trend lines get the shared scales, while price and volume trend lines
		' are drawn in those panels' own coordinates. _Plotted is set whenever the array is not
		' Nothing, even if it is empty.
		Dim i As Int32, nNumOfLines As Int32

		If atPlots Is Nothing Then
			Exit Sub
		Else
			nNumOfLines = atPlots.Length
			_Plotted = True
			If nType = enuPlotType.PlotTrend Then
				For i = 0 To nNumOfLines - 1 Step 1
					oPlot.PlotFullLine(atPlots(i).afX1, atPlots(i).afY1, atPlots(i).afX2, atPlots(i).afY2, atPlots(i).lLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth, afMinScales, afMaxScales)
				Next
			ElseIf nType = enuPlotType.PlotPriceTrend Then
				For i = 0 To nNumOfLines - 1 Step 1
					oPlot.PlotPriceLine(atPlots(i).afX1, atPlots(i).afY1, atPlots(i).afX2, atPlots(i).afY2, atPlots(i).lLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth)
				Next

			ElseIf nType = enuPlotType.PlotVolTrend Then
				For i = 0 To nNumOfLines - 1 Step 1
					oPlot.PlotVolumeLine(atPlots(i).afX1, atPlots(i).afY1, atPlots(i).afX2, atPlots(i).afY2, atPlots(i).lLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth)
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' Line series use PlotFullIndicator, or its WithColors form when a per-bar color array exists,
	''' and the signals are drawn after them. Histograms use each entry's fLevel as the bar base,
	''' picking the colored form the same way.
	''' </summary>
	Private Sub PlotPlotsWithScales(oPlot As CallaRo.CSystemPlotBase, nType As enuPlotType, atPlots() As PlotStruct, afMinScales() As Single, afMaxScales() As Single)

		Dim i As Int32, nNumOfPlots As Int32, aFHistLevel() As Single
		If atPlots Is Nothing Then
			Exit Sub
		Else
			nNumOfPlots = atPlots.Length
			_Plotted = True
			If nType = enuPlotType.Plot Then
				For i = 0 To nNumOfPlots - 1 Step 1
					If atPlots(i).alLineColor Is Nothing Then
						oPlot.PlotFullIndicator(atPlots(i).nStartRec, atPlots(i).nEndRec, atPlots(i).afValues, atPlots(i).lLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth, afMinScales, afMaxScales)
					Else
						oPlot.PlotFullIndicatorWithColors(atPlots(i).nStartRec, atPlots(i).nEndRec, atPlots(i).afValues, atPlots(i).alLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth, afMinScales, afMaxScales)
					End If
				Next
				oPlot.PlotFullSignals(GetSignalObj(), afMinScales, afMaxScales)

			ElseIf nType = enuPlotType.PlotHist Then
				'Building up the historigram base level array
				ReDim aFHistLevel(nNumOfPlots - 1)
				For i = 0 To nNumOfPlots - 1 Step 1
					aFHistLevel(i) = atPlots(i).fLevel
				Next
				'Normal Historigrams without color arrays
				For i = 0 To nNumOfPlots - 1 Step 1
					If atPlots(i).alLineColor Is Nothing Then
						oPlot.PlotFullHistogram(atPlots(i).nStartRec, atPlots(i).nEndRec, atPlots(i).fLevel, atPlots(i).afValues, atPlots(i).lLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth, afMinScales, afMaxScales)
					Else
						oPlot.PlotFullHistogramWithColors(atPlots(i).nStartRec, atPlots(i).nEndRec, atPlots(i).fLevel, atPlots(i).afValues, atPlots(i).alLineColor, atPlots(i).nLineStyle, atPlots(i).nLineWidth, afMinScales, afMaxScales)
					End If
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' Each level is labelled with its own value as text; CStr follows the current culture, so 70.5
	''' may show as "70,5". The level count is narrowed with CShort.
	''' </summary>
	Private Sub PlotScaleLabels(oPlot As CallaRo.CSystemPlotBase, afMin() As Single, afMax() As Single, afLevels() As Single)
		Dim sDesc(afLevels.Length - 1) As String, nIndex As Int32

		For nIndex = 0 To sDesc.Length - 1
			sDesc(nIndex) = CStr(afLevels(nIndex))
		Next
		oPlot.PlotFullScaleCustom(CShort(afLevels.Length), afLevels, sDesc, afMin, afMax, True, 255)
	End Sub


	''' <summary>
	''' Price and volume series are gap-filled and then drawn in their own panels without the shared
	''' scales. The per-bar color array again selects the WithColors routine.
	''' </summary>
	Private Sub PlotPlotsNoScales(oPlot As CallaRo.CSystemPlotBase, nType As enuPlotType, atLocal() As PlotStruct)
		Dim i As Int32, nNumOfPlots As Int32

		If atLocal Is Nothing Then
			Exit Sub
		Else
			_Plotted = True
			nNumOfPlots = atLocal.Length
			If nType = enuPlotType.PlotPrice Then
				For i = 0 To nNumOfPlots - 1 Step 1
					FixInputData(atLocal(i), nType)
					If atLocal(i).alLineColor Is Nothing Then
						oPlot.PlotPriceIndicator(atLocal(i).nStartRec, atLocal(i).nEndRec, atLocal(i).afValues, atLocal(i).lLineColor, atLocal(i).nLineStyle, atLocal(i).nLineWidth)
					Else
						oPlot.PlotPriceIndicatorWithColors(atLocal(i).nStartRec, atLocal(i).nEndRec, atLocal(i).afValues, atLocal(i).alLineColor, atLocal(i).nLineStyle, atLocal(i).nLineWidth)
					End If
				Next
			ElseIf nType = enuPlotType.PlotVol Then
				For i = 0 To nNumOfPlots - 1 Step 1
					FixInputData(atLocal(i), nType)
					If atLocal(i).alLineColor Is Nothing Then
						oPlot.PlotVolumeIndicator(atLocal(i).nStartRec, atLocal(i).nEndRec, atLocal(i).afValues, atLocal(i).lLineColor, atLocal(i).nLineStyle, atLocal(i).nLineWidth)
					Else
						oPlot.PlotVolumeIndicatorWithColors(atLocal(i).nStartRec, atLocal(i).nEndRec, atLocal(i).afValues, atLocal(i).alLineColor, atLocal(i).nLineStyle, atLocal(i).nLineWidth)
					End If
				Next
				oPlot.PlotVolumeSignals(GetSignalObj())
			End If
		End If
	End Sub

	''' <summary>
	''' Clamps each element toward fValue. In min mode, values above fValue drop to it; in max mode,
	''' values below rise to it. For example, [3,8,5] with a min of 4 gives [3,4,4].
	''' </summary>
	Private Sub SetMinMaxScaleInArray(ByRef afScales() As Single, fValue As Single, bMinScale As Boolean)
		Dim i As Int32

		If bMinScale Then
			For i = 0 To afScales.Length - 1
				If afScales(i) > fValue Then
					afScales(i) = fValue
				End If
			Next

		Else
			For i = 0 To afScales.Length - 1
				If afScales(i) < fValue Then
					afScales(i) = fValue
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Fills NumRec-length arrays with the constant bounds and then lets GetRealMinAndMaxArray
	''' combine them with the series over the whole range and copy them into the struct.
	''' </summary>
	Private Sub InitMinAndMaxInStruct(fMin As Single, fMax As Single, nNumRec As Int32, bGetReal As Boolean, ByRef tPlot As PlotStruct)
		Dim afMin(nNumRec - 1) As Single, afMax(nNumRec - 1) As Single
		InitSingleArray(afMin, fMin)
		InitSingleArray(afMax, fMax)
		GetRealMinAndMaxArray(tPlot, afMin, afMax, bGetReal, 0, nNumRec - 1, True)
	End Sub

	''' <summary>
	''' Finds the plottable line by trimmed, case-insensitive name, or returns -1.
	''' </summary>
	Private Function FindIndexOfThisLineByName(oPlottable As CPlottableBase, sName As String) As Int32
		Dim nIndex As Int32

		For nIndex = 0 To oPlottable.NumLines - 1
			' An empty or missing name stops the search, so lines after it are never compared.
			If oPlottable.LineName(nIndex) Is Nothing OrElse oPlottable.LineName(nIndex).Length = 0 Then
				Return -1
			End If
			If StrComp(oPlottable.LineName(nIndex).Trim(), sName.Trim(), CompareMethod.Text) = 0 Then
				' this is the line or not ?
				Return nIndex
			End If
		Next
		Return -1

	End Function

	''' <summary>
	''' With bGetReal set, the bounds are combined with the series values over nStart..nEnd through
	''' the indicator library, and bRealMinMax is marked. With bCopyToStructScales set, the result
	''' is written into the struct's NumRec-length scale arrays, which are allocated on first use.
	''' </summary>
	Private Sub GetRealMinAndMaxArray(ByRef tPlot As PlotStruct, afMin() As Single, afMax() As Single, bGetReal As Boolean, nStart As Int32, nEnd As Int32, bCopyToStructScales As Boolean)

		Dim nIndex As Int32
		'Get the real min and max of the given indicator.
		If bGetReal Then
			' The count passed is nEnd - nStart + 1; for example, a range of 2..6 gives 5 bars.
			afMin = _modIndicators._IndicatorLibBase.indMinArray(nStart, nEnd - nStart + 1, afMin, tPlot.afValues)
			afMax = _modIndicators._IndicatorLibBase.indMaxArray(nStart, nEnd - nStart + 1, afMax, tPlot.afValues)
			tPlot.bRealMinMax = True
		Else
			tPlot.bRealMinMax = False
		End If

		'Copy the processed arrays to the given structure
		If bCopyToStructScales Then
			If tPlot.afScaleMinValue Is Nothing Then
				ReDim tPlot.afScaleMinValue(SymbolData.NumRec - 1)
			End If
			If tPlot.afScaleMaxvalue Is Nothing Then
				ReDim tPlot.afScaleMaxvalue(SymbolData.NumRec - 1)
			End If
			' Bars outside the range take the edge values. With NumRec 5 and range 1..3, index 0
			' gets the values at 1 and index 4 gets the values at 3.
			For nIndex = 0 To nStart - 1 Step 1
				tPlot.afScaleMaxvalue(nIndex) = afMax(nStart)
				tPlot.afScaleMinValue(nIndex) = afMin(nStart)
			Next
			For nIndex = nEnd + 1 To SymbolData.NumRec - 1 Step 1
				tPlot.afScaleMaxvalue(nIndex) = afMax(nEnd)
				tPlot.afScaleMinValue(nIndex) = afMin(nEnd)
			Next
			Array.Copy(afMin, nStart, tPlot.afScaleMinValue, nStart, nEnd - nStart + 1)
			Array.Copy(afMax, nStart, tPlot.afScaleMaxvalue, nStart, nEnd - nStart + 1)
		End If

	End Sub


	''' <summary>
	''' Sets nStartRec and nEndRec to the first and last valid bar, then fills interior gaps of
	''' line, price and volume series by straight-line interpolation. For example, [5, FLR, FLR, 8]
	''' gives a slope of 1 and an intercept of 5, so the values become [5,6,7,8].
	''' </summary>
	Private Sub FixInputData(ByRef tLocals As PlotStruct, nType As enuPlotType)
		Dim fSlope As Single, fX1 As Single, fX2 As Single, fY1 As Single, fY2 As Single
		Dim nIndex As Int32, fIntersect As Single
		Dim bIsHole As Boolean = False

		fX1 = -1
		fX2 = -1
		fY1 = -1
		fY2 = -1

		'Checking for every hole between valid series.
		If tLocals.afValues Is Nothing OrElse SymbolData.NumRec = 0 Then
			Exit Sub
		End If
		Dim nStart As Int32 = FindValidIndex(tLocals.afValues, True, nType)
		Dim nEnd As Int32 = FindValidIndex(tLocals.afValues, False, nType)
		tLocals.nStartRec = nStart
		tLocals.nEndRec = nEnd
		' Histograms and trend entries get only their bounds set, not gap filling.
		If nType <> enuPlotType.Plot AndAlso nType <> enuPlotType.PlotPrice AndAlso nType <> enuPlotType.PlotVol Then
			Exit Sub
		End If
		'Calculate holes
		For nIndex = nStart To nEnd Step 1
			If Not bIsHole Then
				'Look for a hole
				If nIndex > 0 AndAlso (tLocals.afValues(nIndex) = FLRVALUE OrElse Single.IsNaN(tLocals.afValues(nIndex))) Then
					fX1 = nIndex - 1
					fY1 = tLocals.afValues(nIndex - 1)
					bIsHole = True
				End If
			Else
				'Look for a value
				If tLocals.afValues(nIndex) <> FLRVALUE AndAlso Not Single.IsNaN(tLocals.afValues(nIndex)) Then
					bIsHole = False
					fX2 = nIndex
					fY2 = tLocals.afValues(nIndex)
					fSlope = CalculateSlope(fX1, fY1, fX2, fY2, fIntersect)
					FillInValues(tLocals, fSlope, fX1, fX2, fIntersect)
				End If

			End If

		Next

	End Sub

	''' <summary>
	''' Overwrites bars fStart..fEnd with slope * i + intercept, the two anchor bars included. When
	''' a color array exists, the left anchor's color is copied forward through every following bar
	''' up to and including fEnd.
	''' </summary>
	Private Sub FillInValues(ByRef tLocal As PlotStruct, fSlope As Single, fStart As Single, fEnd As Single, fIntersection As Single)
		Dim i As Int32
		For i = fStart To fEnd
			tLocal.afValues(i) = fSlope * i + fIntersection
			If Not tLocal.alLineColor Is Nothing AndAlso i < fEnd Then
				tLocal.alLineColor(i + 1) = tLocal.alLineColor(i)
			End If
		Next

	End Sub

	''' <summary>
	''' The intercept comes from the right-hand point. Callers pass fX2 greater than fX1, so the
	''' divisor is positive.
	''' </summary>
	Private Function CalculateSlope(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByRef fIntesection As Single) As Single
		Dim fSlope As Single
		fSlope = (fY2 - fY1) / (fX2 - fX1)
		' line formula: y = slope*x + int --> int = y - slope*x
		fIntesection = fY2 - fSlope * fX2
		Return fSlope
	End Function

	''' <summary>
	''' Scans from the start or the end for the first bar that is neither FLRVALUE nor NaN. If none
	''' is found it returns 0, so an all-gap series gets the range 0..0.
	''' </summary>
	Private Function FindValidIndex(ByVal afValues() As Single, bStartFlag As Boolean, nType As enuPlotType) As Int32
		Dim i As Int32, nLength As Int32

		'Signals indicators have short arrays.
		If SymbolData.NumRec < afValues.Length Then
			nLength = SymbolData.NumRec
		Else
			nLength = afValues.Length
		End If

		If bStartFlag Then
			' For price series, a zero also counts as invalid at the ends.
			If nType = enuPlotType.PlotPrice Then
				For i = 0 To nLength - 1 Step +1
					If afValues(i) <> FLRVALUE AndAlso Not Single.IsNaN(afValues(i)) AndAlso Not afValues(i) = 0.0F Then
						Return i
					End If
				Next
			Else
				For i = 0 To nLength - 1 Step +1
					If afValues(i) <> FLRVALUE AndAlso Not Single.IsNaN(afValues(i)) Then
						Return i
					End If
				Next
			End If

		Else
			If nType = enuPlotType.PlotPrice Then
				For i = nLength - 1 To 0 Step -1
					If afValues(i) <> FLRVALUE AndAlso Not Single.IsNaN(afValues(i)) AndAlso Not afValues(i) = 0.0F Then
						Return i
					End If
				Next
			Else
				For i = nLength - 1 To 0 Step -1
					If afValues(i) <> FLRVALUE AndAlso Not Single.IsNaN(afValues(i)) Then
						Return i
					End If
				Next
			End If
		End If
		Return 0
	End Function

	''' <summary>
	''' Matches by trimmed, case-insensitive name and sets nIndex only when a match is found. An
	''' empty or Nothing array gives False.
	''' </summary>
	Private Function IsInPlotStructsCollection(sName As String, atLocal() As PlotStruct, ByRef nIndex As Int32) As Boolean

		Dim i As Int32

		If atLocal Is Nothing OrElse atLocal.Length = 0 Then
			Return False
		End If
		For i = 0 To atLocal.Length - 1 Step 1
			If StrComp(atLocal(i).sName.Trim(), sName.Trim(), CompareMethod.Text) = 0 Then
				nIndex = i
				Return True
			End If
		Next

		Return False
	End Function

	''' <summary>
	''' Builds this series' scale arrays. When none exist it copies the values into them, so each
	''' bar's bound starts at its own value. A series flat across nStart..nEnd is widened so the
	''' chart has height.
	''' </summary>
	Private Sub GetMinMax(nNumRec As Int32, ByRef tPlot As PlotStruct, nStart As Int32, nEnd As Int32)
		Dim afMin() As Single, afMax() As Single, bScaleSet As Boolean
		Dim afValues() As Single = tPlot.afValues
		If tPlot.afValues Is Nothing OrElse nNumRec = 0 Then
			Exit Sub
		End If

		'Deal with the min scale:
		If tPlot.afScaleMinValue Is Nothing Then
			ReDim afMin(nNumRec - 1)
			ReDim tPlot.afScaleMinValue(nNumRec - 1)
			Array.Copy(afValues, afMin, nNumRec)
			bScaleSet = True
		Else
			afMin = tPlot.afScaleMinValue
		End If

		'Deal with the max scale
		If tPlot.afScaleMaxvalue Is Nothing Then
			ReDim afMax(nNumRec - 1)
			ReDim tPlot.afScaleMaxvalue(nNumRec - 1)
			Array.Copy(afValues, afMax, nNumRec)
		Else
			afMax = tPlot.afScaleMaxvalue
		End If

		' A range ending past NumRec returns before the flat-line and copy steps.
		If nEnd > nNumRec Then
			Exit Sub
		End If

		' A flat line whose bar 0 is 0 gets -1..1. Otherwise both arrays are set to 99% and 101%
		' of their bar 0 value, so 50 gives 49.5..50.5. When the scales already existed, afMin and
		' afMax are the struct's own arrays and are changed in place.
		If bScaleSet OrElse IsTwoArraySame(afMin, afMax, nStart, nEnd) Then
			If IsFlatLine(afMin, nStart, nEnd) Then
				If afMin(0) = 0.0F Then
					InitSingleArray(afMin, -1) : InitSingleArray(afMax, 1)
				Else
					InitSingleArray(afMin, afMin(0) * 0.99F) : InitSingleArray(afMax, afMax(0) * 1.01F)
				End If

			End If

		End If

		' Fresh scales are copied only over nStart..nEnd. Existing scales not yet marked real go
		' through GetRealMinAndMaxArray without copying back, which marks bRealMinMax.
		If bScaleSet Then
			tPlot.bRealMinMax = True
			Array.Copy(afMin, nStart, tPlot.afScaleMinValue, nStart, nEnd - nStart + 1)
			Array.Copy(afMax, nStart, tPlot.afScaleMaxvalue, nStart, nEnd - nStart + 1)

		ElseIf Not tPlot.bRealMinMax Then
			GetRealMinAndMaxArray(tPlot, afMin, afMax, True, nStart, nEnd, False)

		End If

	End Sub
	''' <summary>
	''' Compares each bar with the one before it; a range of a single bar counts as flat.
	''' </summary>
	Private Function IsFlatLine(afValues() As Single, nStart As Int32, nEnd As Int32) As Boolean
		Dim i As Int32

		For i = nStart + 1 To nEnd
			If afValues(i) <> afValues(i - 1) Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Merges the per-series scales of one group into afMin and afMax. bScaleSet is shared across
	''' the calls from _PlotMultiple, so the first non-empty group seeds the arrays from its entry 0
	''' by reference and later groups only combine into them.
	''' </summary>
	Private Sub GetMinAndMaxForWholePlot(atPlots() As PlotStruct, nNumRec As Int32, ByRef bScaleSet As Boolean, ByRef afMin() As Single, ByRef afMax() As Single)
		Dim i As Int32, j As Int32, nStart As Int32, nEnd As Int32

		If atPlots Is Nothing OrElse atPlots.Length = 0 Then
			Exit Sub

		Else
			For i = 0 To atPlots.Length - 1 Step +1
				If Not atPlots(i).afValues Is Nothing AndAlso atPlots(i).afValues.Length <> 0 Then
					GetMinMax(nNumRec, atPlots(i), atPlots(i).nStartRec, atPlots(i).nEndRec)
					If Not atPlots(i).bRealMinMax Then
						GetRealMinAndMaxArray(atPlots(i), atPlots(i).afScaleMinValue, atPlots(i).afScaleMaxvalue, True, nStart, nEnd, True)
					End If
				End If
			Next
			' Seeding takes entry 0's own arrays, so later edits to afMin and afMax also change
			' that entry's scales.
			If Not bScaleSet Then
				afMin = atPlots(0).afScaleMinValue
				afMax = atPlots(0).afScaleMaxvalue
			End If
			For i = 0 To atPlots.Length - 1 Step +1
				' Histogram base levels widen every bar's bounds, so a level of 0 stays visible
				' even when all values are positive.
				If atPlots(i).nType = enuPlotType.PlotHist Then
					For j = 0 To nNumRec - 1
						If atPlots(i).fLevel < afMin(j) Then
							afMin(j) = atPlots(i).fLevel
						End If
						If atPlots(i).fLevel > afMax(j) Then
							afMax(j) = atPlots(i).fLevel
						End If

					Next
				End If
			Next
			' When this group seeded the arrays, entry 0 is already in them, so merging starts at
			' 1; bScaleSet still holds the value passed in here.
			For i = modUtility.TIIf(bScaleSet, 0, 1) To atPlots.Length - 1
				afMin = _modIndicators._IndicatorLibBase.indMinArray(atPlots(i).nStartRec, nNumRec - atPlots(i).nStartRec, afMin, atPlots(i).afScaleMinValue)
				afMax = _modIndicators._IndicatorLibBase.indMaxArray(atPlots(i).nStartRec, nNumRec - atPlots(i).nStartRec, afMax, atPlots(i).afScaleMaxvalue)
			Next

		End If
		bScaleSet = True
	End Sub

	''' <summary>
	''' Sets every element of the array to fFixedValue.
	''' </summary>
	Private Sub InitSingleArray(ByRef afValues() As Single, fFixedValue As Single)
		Dim i As Int32

		For i = 0 To afValues.Length - 1 Step 1
			afValues(i) = fFixedValue
		Next

	End Sub

	''' <summary>
	''' True when min and max are equal at every bar of nStart..nEnd.
	''' </summary>
	Private Function IsTwoArraySame(afMin() As Single, afMax() As Single, nStart As Int32, nEnd As Int32) As Boolean
		Dim i As Int32

		For i = nStart To nEnd Step 1
			If afMin(i) <> afMax(i) Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' The next append slot equals the current count, or 0 when the array is Nothing.
	''' </summary>
	Private Function GetNextIndexInStructArray(atLocalStruct() As PlotStruct) As Int32
		If atLocalStruct Is Nothing Then
			Return 0
		Else
			Return atLocalStruct.Length
		End If

	End Function

	''' <summary>
	''' Passing nBar -1 selects the scalar color instead of a per-bar entry.
	''' </summary>
	Private Sub ResetInstanceOfPlotStruct(nParam As CPlottableBase.GivenProperty, oPlottable As CPlottableBase, ByRef tPlotStruct As PlotStruct, bResetAll As Boolean)
		ResetInstanceOfPlotStruct(-1, nParam, oPlottable, tPlotStruct, bResetAll)
	End Sub

	''' <summary>
	''' Syncs the series with its plottable line according to which properties the script supplied.
	''' With bResetAll set (new series), it reads the line's current color, records nParam as the
	''' line's property, and takes unsupplied width, color and style from the line; supplied ones
	''' are written to the line through the *Changed properties.
	''' </summary>
	Private Sub ResetInstanceOfPlotStruct(nBar As Int32, nParam As CPlottableBase.GivenProperty, ByRef oPlottable As CPlottableBase, ByRef tPlotStruct As PlotStruct, bResetAll As Boolean)

		Dim ilCol As Int32

		'Intializing the addition, the width and color of the laoded Line
		If bResetAll Then
			' ColorTranslator.ToWin32 turns the Color into the integer Win32 form used by
			' lLineColor.
			ilCol = ColorTranslator.ToWin32(oPlottable.LineColor(tPlotStruct.nLineIndex))
			oPlottable.LineProperty(tPlotStruct.nLineIndex) = nParam
		End If

		Select Case nParam
			Case CPlottableBase.GivenProperty.None
				' Nothing supplied: on creation the line's stored width, color and style replace
				' the defaults; on updates nothing changes.
				If bResetAll Then
					tPlotStruct.nLineWidth = oPlottable.LineWidth(tPlotStruct.nLineIndex)
					If nBar = -1 Then
						tPlotStruct.lLineColor = ilCol
					Else
						' For a per-bar series, only bar nBar receives the line's color.
						tPlotStruct.alLineColor(nBar) = ilCol
					End If
					tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
				End If

			Case CPlottableBase.GivenProperty.Color
				If bResetAll Then
					tPlotStruct.nLineWidth = oPlottable.LineWidth(tPlotStruct.nLineIndex)
					tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
				End If
				If nBar = -1 Then
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
				Else
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
				End If

			Case CPlottableBase.GivenProperty.ColorWidth
				If bResetAll Then
					tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
				End If
				If nBar = -1 Then
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
				Else
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
				End If
				' Width is capped at 10 before being written, so a width of 15 is stored and shown
				' as 10.
				If tPlotStruct.nLineWidth > 10 Then
					tPlotStruct.nLineWidth = 10
				End If
				oPlottable.LineWidthChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineWidth

			Case CPlottableBase.GivenProperty.All
				If nBar = -1 Then
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
				Else
					oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
				End If
				If tPlotStruct.nLineWidth > 10 Then
					tPlotStruct.nLineWidth = 10
				End If
				oPlottable.LineWidthChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineWidth
				oPlottable.LineStyleChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineStyle

		End Select
	End Sub

	''' <summary>
	''' Trend line without a scale override.
	''' </summary>
	Private Sub HandleTrend(sName As String, afX1 As Single, afY1 As Single, afX2 As Single, afY2 As Single, colorName As Color, nWidth As Int16, nStyle As enuLineStyle, nPlotType As enuPlotType, nType As CPlottableBase.GivenProperty)
		HandleTrend(sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, False, 0, 0)
	End Sub


	''' <summary>
	''' Adds or updates a trend entry of the given kind in the top context and stores all three
	''' trend arrays back. Other plot kinds fall through the Select and change nothing.
	''' </summary>
	Private Sub HandleTrend(sName As String, afX1 As Single, afY1 As Single, afX2 As Single, afY2 As Single, colorName As Color, nWidth As Int16, nStyle As enuLineStyle, nPlotType As enuPlotType, nType As CPlottableBase.GivenProperty, bWithScale As Boolean, fMin As Single, fMax As Single)
		' _Plotted is set even if the context then turns out to have no plottable.
		_Plotted = True
		Dim oTemp As TypePlotData = PeekPlotData()

		'Return if the plottable object does not exists
		If oTemp.oPlottable Is Nothing Then
			Exit Sub
		End If

		' The arrays are passed ByRef below, so they may come back as new, larger arrays.
		Dim atTrend() As PlotStruct = oTemp.atPlotTrend
		Dim atPriceTrend() As PlotStruct = oTemp.atPlotPriceTrend
		Dim atVolTrend() As PlotStruct = oTemp.atPlotVolTrend

		Select Case nPlotType
			Case enuPlotType.PlotTrend
				InitPlotTrendStruct(oTemp.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atTrend)

			Case enuPlotType.PlotPriceTrend
				InitPlotTrendStruct(oTemp.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atPriceTrend)

			Case enuPlotType.PlotVolTrend
				InitPlotTrendStruct(oTemp.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atVolTrend)

			Case enuPlotType.Plot, enuPlotType.PlotPrice, enuPlotType.PlotVol, enuPlotType.PlotHist

		End Select
		' All three arrays are written back, because only the returned references hold newly added
		' entries.
		moDataLock.AcquireWriterLock(TIMEOUT)
		Try
			oTemp = mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Pop()
			oTemp.atPlotTrend = atTrend
			oTemp.atPlotPriceTrend = atPriceTrend
			oTemp.atPlotVolTrend = atVolTrend
			mcolPlotData(Threading.Thread.CurrentThread.ManagedThreadId).Push(oTemp)
		Finally
			moDataLock.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>
	''' A new entry is appended when no entry has the name, or when the first entry with that name
	''' has different coordinates. Moving a line therefore adds another entry and keeps the old one.
	''' When the name and coordinates match, the style fields are refreshed.
	''' </summary>
	Private Sub InitPlotTrendStruct(oPlottable As CPlottableBase, sName As String, afX1 As Single, afY1 As Single, afX2 As Single, afY2 As Single,
							colorName As Color, nWidth As Int16, nStyle As enuLineStyle, nPlotType As enuPlotType, nType As CPlottableBase.GivenProperty,
							bWithScale As Boolean, fMin As Single, fMax As Single, ByRef atPlot() As PlotStruct)
		Dim nIndex As Int32, nNumRec As Int32, nColor As Int32
		nNumRec = SymbolData.NumRec
		nColor = ColorTranslator.ToWin32(colorName)

		' check if this trend line already exist
		'false = Plot isnt already defined with this name or diiferent from the earlier point of view
		'then create a new one, true = plot is already defined and is the same = update coordinates
		If Not IsInPlotStructsCollection(sName, atPlot, nIndex) OrElse Not IsTheSameTrendLine(sName, afX1, afY1, afX2, afY2, atPlot(nIndex)) Then
			' try to create a new Instance of plotstruct
			If Not CreateNewTrendStruct(oPlottable, sName, afX1, afY1, afX2, afY2, nColor, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atPlot) Then
				Exit Sub
			End If
		Else
			' This update branch requires both X values strictly above 0, while creation also
			' accepts 0.
			If nIndex > -1 AndAlso afX1 < nNumRec AndAlso afX1 > 0 AndAlso afX2 > 0 AndAlso afX2 < nNumRec Then
				atPlot(nIndex).afX1 = afX1
				atPlot(nIndex).afX2 = afX2
				atPlot(nIndex).afY1 = afY1
				atPlot(nIndex).afY2 = afY2
				atPlot(nIndex).lLineColor = nColor
				atPlot(nIndex).nLineWidth = nWidth
				atPlot(nIndex).nLineStyle = nStyle
				If bWithScale Then
					InitMinAndMaxInStruct(fMin, fMax, nNumRec, True, atPlot(nIndex))
				End If
				ResetInstanceOfPlotStruct(nType, oPlottable, atPlot(nIndex), False)
			End If

		End If
	End Sub

	''' <summary>
	''' Appends a trend entry after checking that both X values are bar indexes from 0 to NumRec -
	''' 1, and links it to a plottable line by name or to a new line number. Returns False when the
	''' points are out of range.
	''' </summary>
	Private Function CreateNewTrendStruct(oPlottableBase As CPlottableBase, sName As String, afX1 As Single, afY1 As Single, afX2 As Single, afY2 As Single,
								nLIneColor As Int32, nWidth As Int16, nStyle As enuLineStyle, nPlotType As enuPlotType, nType As CPlottableBase.GivenProperty,
								bWithScale As Boolean, fMin As Single, fMax As Single, ByRef atPlot() As PlotStruct) As Boolean
		Dim nLastIndex As Int32, nNumRec As Int32
		nNumRec = SymbolData.NumRec

		'Check that X1 and X2 lie within the records
		If afX1 >= nNumRec OrElse afX2 >= nNumRec OrElse afX1 < 0 OrElse afX2 < 0 Then
			Return False
		End If
		' GetNextIndexInStructArray returns the current count, so the new entry goes at the end.
		nLastIndex = GetNextIndexInStructArray(atPlot)
		If nLastIndex = -1 Then
			Return False
		End If
		If nLastIndex > 0 Then
			ReDim Preserve atPlot(nLastIndex)
		Else
			ReDim atPlot(nLastIndex)
		End If
		atPlot(nLastIndex) = New PlotStruct(sName, nPlotType, afX1, afY1, afX2, afY2, nLIneColor, enuLineStyle.psSolid, nWidth)
		' The closing-price array from SymbolData gives the entry a per-bar series, which
		' FixInputData and the scale routines use.
		atPlot(nLastIndex).afValues = SymbolData.ArrClose()
		'initialize adding, width, color
		Dim nLineIndex As Integer = FindIndexOfThisLineByName(oPlottableBase, sName)
		' A line with no matching name gets the next number from this context's counter.
		If nLineIndex = -1 Then nLineIndex = CreateNewLine()
		atPlot(nLastIndex).nLineIndex = nLineIndex
		If bWithScale Then
			InitMinAndMaxInStruct(fMin, fMax, nNumRec, True, atPlot(nLastIndex))
		End If
		'Reset lines width and meaybe color
		ResetInstanceOfPlotStruct(nType, oPlottableBase, atPlot(nLastIndex), True)
		Return True

	End Function

	''' <summary>
	''' Requires exact Single equality of all four coordinates plus a trimmed, case-insensitive name
	''' match.
	''' </summary>
	Private Function IsTheSameTrendLine(sName As String, afX1 As Single, afY1 As Single, afX2 As Single, afY2 As Single, tPlot As PlotStruct) As Boolean
		If tPlot.afX1 = afX1 AndAlso tPlot.afX2 = afX2 AndAlso tPlot.afY1 = afY1 AndAlso tPlot.afY2 = afY2 Then
			If StrComp(sName.Trim(), tPlot.sName.Trim(), CompareMethod.Text) = 0 Then
				Return True
			End If
		End If

		Return False
	End Function


	''' <summary>
	''' Adds or refreshes a whole-array series. A new name is appended with a copy of afData, a
	''' plottable line and properties from ResetInstanceOfPlotStruct. An existing name has its
	''' values overwritten in place and its color, width and style replaced. A missing or empty
	''' afData, or no plottable, leaves everything unchanged.
	''' </summary>
	Private Sub HandlePlotInstanceNoBar(oPlottable As CPlottableBase, sName As String, afData() As Single, fLevel As Single, ColorName As Color,
								nWidth As Int16, nStyle As enuLineStyle, nProperty As CPlottableBase.GivenProperty, bScale As Boolean,
								nType As enuPlotType, fMin As Single, fMax As Single, ByRef atLocal() As PlotStruct)

		'Intalizing the array's length to the number of records
		Dim nIndex As Int32 = -1, nLineIndex As Int32, bIsInStructsArray As Boolean, nColor As Int32
		nColor = ColorTranslator.ToWin32(ColorName)

		'Return if the data array is invalid or oPlottable not initialized
		If afData Is Nothing OrElse afData.Length = 0 Then
			Exit Sub
		End If
		If oPlottable Is Nothing Then
			Exit Sub
		End If
		' Set after validation, so an ignored call does not mark the context as plotted.
		_Plotted = True

		'Find if the index exists in the structs array
		bIsInStructsArray = IsInPlotStructsCollection(sName, atLocal, nIndex)
		'If the instance of plotstruct doesnt exists the create it
		If Not bIsInStructsArray Then
			nIndex = GetNextIndexInStructArray(atLocal)
			If nIndex = -1 Then
				Exit Sub
			End If
			' With existing entries, ReDim Preserve grows the array by one while keeping them; an
			' empty array is created with one slot.
			If nIndex > 0 Then
				ReDim Preserve atLocal(nIndex)
			Else
				ReDim atLocal(nIndex)
			End If
			' The range starts as the whole array; FixInputData narrows it to the valid bars
			' before drawing.
			atLocal(nIndex) = New PlotStruct(sName, nType, 0, afData.Length - 1, afData, nColor, nStyle, nWidth)
			'initialize adding, width, color
			nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
			If nLineIndex = -1 Then nLineIndex = CreateNewLine()
			atLocal(nIndex).nLineIndex = nLineIndex
			ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nIndex), True)

			If nType = enuPlotType.PlotHist Then
				atLocal(nIndex).fLevel = fLevel
			End If
		Else
			'If it is already there then change the values
			If nIndex > -1 Then
				' Values are copied into the stored array: a longer afData than the stored one
				' throws, and a shorter one leaves the tail unchanged.
				Array.Copy(afData, atLocal(nIndex).afValues, afData.Length)
				atLocal(nIndex).lLineColor = nColor
				' A whole-array call drops any per-bar colors set earlier, so the series returns
				' to one color.
				atLocal(nIndex).alLineColor = Nothing
				atLocal(nIndex).nLineWidth = nWidth
				atLocal(nIndex).nLineStyle = nStyle
				ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nIndex), False)
				If nType = enuPlotType.PlotHist Then
					atLocal(nIndex).fLevel = fLevel
				End If
			End If
		End If


	End Sub

	''' <summary>
	''' Adds or updates one bar of a named series. A new name goes through
	''' CreatePlotInstanceWithBar. For an existing name, only the value at nBar changes, plus that
	''' bar's color when bColorArray is set; bars outside 0..NumRec-1 are ignored.
	''' </summary>
	Private Sub HandlePlotInstanceWithbar(oPlottable As CPlottableBase, nBar As Int32, sName As String, fData As Single, fLevel As Single, ColorName As Color, nWidth As Int16, nStyle As enuLineStyle, bColorArray As Boolean, nProperty As CPlottableBase.GivenProperty, bScale As Boolean, nType As enuPlotType, fMin As Single, fMax As Single, ByRef atLocal() As PlotStruct)
		Dim nIndex As Int32, bIsInStructArray As Boolean, nColor As Int32
		nColor = ColorTranslator.ToWin32(ColorName)

		'Return if the PLottable object is not initialized
		If oPlottable Is Nothing Then
			Exit Sub
		End If
		' Set before the name lookup, so even an out-of-range bar marks the context as plotted.
		_Plotted = True

		'Find if the index exists in the structs array
		bIsInStructArray = IsInPlotStructsCollection(sName, atLocal, nIndex)

		'If the instance of plotstruct doesnt exists the create it
		If Not bIsInStructArray Then
			If Not CreatePlotInstanceWithBar(oPlottable, nBar, sName, fData, nColor, nWidth, nStyle, bColorArray, nProperty, nType, nIndex, atLocal) Then
				Exit Sub
			End If

			If nType = enuPlotType.PlotHist Then
				atLocal(nIndex).fLevel = fLevel
			End If

		Else
			'If it is already there then change the values
			If nIndex > -1 AndAlso nBar >= 0 AndAlso nBar < SymbolData.NumRec Then
				' The series array has NumRec elements from creation, so nBar indexes it directly.
				atLocal(nIndex).afValues(nBar) = fData
				If bColorArray Then
					' A series created with a scalar color gets its per-bar color array on the
					' first colored call; bars not yet colored hold 0.
					If atLocal(nIndex).alLineColor Is Nothing Then
						ReDim atLocal(nIndex).alLineColor(SymbolData.NumRec - 1)
					End If
					atLocal(nIndex).alLineColor(nBar) = nColor
					ResetInstanceOfPlotStruct(nBar, nProperty, oPlottable, atLocal(nIndex), False)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Creates a NumRec-length series where only bar nBar has a value, the rest are FLRVALUE gaps,
	''' and appends it to atLocal. For example, NumRec 4, bar 2 and value 7 give [FLR, FLR, 7, FLR],
	''' which FixInputData later bounds to 2..2. Returns False for a bar outside the records.
	''' </summary>
	Private Function CreatePlotInstanceWithBar(oPlottable As CPlottableBase, nBar As Int32, sName As String, fData As Single, nLineColor As Int32, nWidth As Int16, nStyle As enuLineStyle, bColorArray As Boolean, nProperty As CPlottableBase.GivenProperty, nType As enuPlotType, ByRef nLastIndex As Int32, ByRef atLocal() As PlotStruct) As Boolean
		Dim afDataArray() As Single, nNumRec As Int32, nLineIndex As Int32 = -1
		nNumRec = SymbolData.NumRec

		If nBar > nNumRec - 1 OrElse nBar < 0 Then
			Return False
		End If
		ReDim afDataArray(nNumRec - 1)
		nLastIndex = GetNextIndexInStructArray(atLocal)
		If nLastIndex = -1 Then
			Return False
		End If
		If nLastIndex > 0 Then
			ReDim Preserve atLocal(nLastIndex)
		Else
			ReDim atLocal(nLastIndex)
		End If
		' Filling with FLRVALUE makes bars never set count as gaps, not as zeros.
		InitSingleArray(afDataArray, FLRVALUE)
		'Creatign the new instance of plotstruct depnding if a color array is sent to the function
		If bColorArray Then
			' This constructor allocates the per-bar color array, which is why bar nBar's color
			' can be set right away.
			atLocal(nLastIndex) = New PlotStruct(sName, nType, 0, afDataArray.Length - 1, afDataArray, nStyle, nWidth)
			atLocal(nLastIndex).alLineColor(nBar) = nLineColor
			'initialize adding, width, color
			nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
			If nLineIndex = -1 Then nLineIndex = CreateNewLine()
			atLocal(nLastIndex).nLineIndex = nLineIndex
			ResetInstanceOfPlotStruct(nBar, nProperty, oPlottable, atLocal(nLastIndex), True)
		Else
			atLocal(nLastIndex) = New PlotStruct(sName, nType, 0, afDataArray.Length - 1, afDataArray, nLineColor, nStyle, nWidth)
			'initialize adding, width, color
			nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
			If nLineIndex = -1 Then nLineIndex = CreateNewLine()
			atLocal(nLastIndex).nLineIndex = nLineIndex
			'Reset lines width and meaybe color
			ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nLastIndex), True)
		End If
		' The value is set after the struct is built, because the constructor copied the
		' all-FLRVALUE array.
		atLocal(nLastIndex).afValues(nBar) = fData
		Return True
	End Function

End Module
