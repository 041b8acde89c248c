Option Strict Off
Option Explicit On

Imports NSVotingEngine
Imports CallaRo
Imports PelviLix.modUtility
Imports System.Collections.Generic
Imports CallaRo.modOTError
Imports PelviLix

Namespace Global.NSVotingEngine

    ''' <summary>
    ''' Serves as a chart graph through CGraphBase and also as the graph manager for the child
    ''' graphs it hosts in mcolGraphs, passing itself to each child's Initialize. Script-change
    ''' notifications arrive through IOTVBAScriptNotify and make it re-check the stop tables against
    ''' the global stop list.
    ''' </summary>
    Public Class CSignalWithStops
        Inherits CGraphBase
        Implements IOTGraphManager
        Implements IOTVBAScriptNotify

        ''' <summary>
        ''' Half the side of a selection handle in device units. DoSelection accepts a press within
        ''' BOX_DIM of a corner, DrawSelection draws squares of side 2*BOX_DIM, and MouseMove keeps
        ''' dragged points at least BOX_DIM or 2*BOX_DIM apart so the handles do not overlap.
        ''' </summary>
        Const BOX_DIM As Short = 3
        ''' <summary>
        ''' Settings tagged with this version have no EntryCalcOption stop column; LoadSettings adds
        ''' that column when it reads such data.
        ''' </summary>
        Const VERSION_1 As Int16 = 1
        ''' <summary>
        ''' SaveSettings stamps every saved blob with this version, whatever value
        ''' mtSettings.nVersion holds at the time.
        ''' </summary>
        Const CURRENT_VERSION As Int16 = 2

        'the following constant specifies the ratio of the height to the width of the triangle signal.
        'the ratio specified here refers to the ratio of the height of one of the triangle sides to the base.
        Const SIG_RATIO = 1.2!

        ''' <summary>
        ''' Which part of the triangle a press hit, as returned by DoSelection and held in mnSelect
        ''' during a drag. Point 1 is the reference point (mfDevX1, mfDevY1), points 2 and 3 are the
        ''' base corners, and All moves the whole shape without reshaping it.
        ''' </summary>
        Private Enum enuSelect
            enuSelectNone = 0
            enuSelectPoint1 = 1
            enuSelectPoint2 = 2
            enuSelectPoint3 = 3
            enuSelectAll = 4
        End Enum

        ''' <summary>
        ''' Property IDs that GetProperties and SetProperties test first. Any ID not matched here is
        ''' reinterpreted as an enuGraphProp value, so a value added here that equals an
        ''' enuGraphProp ID would hide that graph property.
        ''' </summary>
        Enum enuSignalProp
            enuSignal = 0
            enuDate1 = 1
            enuPrice1 = 2
            enuWidth = 3
            enuNoClip = 4
            enuReal = 5
            enuTag = 6
        End Enum


        ''' <summary>
        ''' Fields persisted for the signal. The position is stored as a date, and Initialize and
        ''' SetSettings convert it back with ConvertDateToTBO, so the X is recomputed for whatever
        ''' periodicity and compression the data provider has at that time.
        ''' </summary>
        Private Structure TypeSignalSettings
            Public nVersion As Int16
            Public nSignal As enuSignals
            Public dX1 As Date
            Public fY1 As Single
            Public fWidth As Single
            Public nPeriodicity As enuPeriodicity
            Public nCompression As Int16
            Public sTPExchange As String
            Public bNoClip As Boolean
            Public nTag As Integer
            Public nChartZone As enuPCDChartZone
            Public bShowAcrossTimeframes As Boolean

            ''' <summary>
            ''' Reads the fields in exactly the order ToBinary writes them, so a change to either
            ''' method must be mirrored in the other. The date comes from an OLE Automation double,
            ''' and any nonzero byte or Int16 reads back as True.
            ''' </summary>
            Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
                'read the reader stream and assign it here
                nVersion = oReader.ReadInt16()
                nSignal = CType(oReader.ReadInt32, enuSignals)
                dX1 = Date.FromOADate(oReader.ReadDouble)
                fY1 = oReader.ReadSingle()
                fWidth = oReader.ReadSingle()
                nPeriodicity = CType(oReader.ReadInt16, enuPeriodicity)
                nCompression = oReader.ReadInt16
                sTPExchange = oReader.ReadString
                bNoClip = (oReader.ReadByte <> 0)
                nTag = oReader.ReadInt32
                nChartZone = CType(oReader.ReadInt16, enuPCDChartZone)
                bShowAcrossTimeframes = (oReader.ReadInt16() <> 0)
            End Sub
            ''' <summary>
            ''' Writes each field with a fixed width, with enums narrowed to Int16 or widened to
            ''' Int32, so the layout matches FromBinary. VB converts True to a nonzero byte or
            ''' Int16, which FromBinary reads back as True.
            ''' </summary>
            Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
                'serialize the above variables into the writer stream
                oWriter.Write(nVersion)
                oWriter.Write(CInt(nSignal))
                oWriter.Write(dX1.ToOADate)
                oWriter.Write(fY1)
                oWriter.Write(fWidth)
                oWriter.Write(CShort(nPeriodicity))
                oWriter.Write(CShort(nCompression))
                oWriter.Write(sTPExchange)
                oWriter.Write(CByte(bNoClip))
                oWriter.Write(CInt(nTag))
                oWriter.Write(CShort(nChartZone))
                oWriter.Write(CShort(bShowAcrossTimeframes))
            End Sub
        End Structure

        ''' <summary>
        ''' Live state for one enabled stop, created by InitStop. It holds the stop object, the
        ''' per-parameter arrays that InitStopParameters sizes to the stop's NumParameters, and the
        ''' entry and exit signals that RunStops produces for DrawStop to plot.
        ''' </summary>
        Private Class CStopsInfo
            ''' <summary>
            ''' Fixed at construction. The same stop object is reused for every RunStops and
            ''' DrawStop call until InitStops rebuilds the list.
            ''' </summary>
            Public ReadOnly oStop As CStopBase
            ''' <summary>
            ''' Replaced with a new CSignals on each RunStops. DrawStop skips the stop while this is
            ''' Nothing or holds no signals.
            ''' </summary>
            Public oSignals As CSignalsExBase
            Public bEnabled As Boolean
            Public bOptimize As Boolean
            Public abOptimize() As Boolean
            Public afMinParam() As Single
            Public afMaxParam() As Single
            Public afIncParam() As Single
            Public afOptParam() As Single
            ''' <summary>
            ''' Values that RunStops hands to the stop through SetStopParams, read from the
            ''' DefaultValue column of the parameter rows.
            ''' </summary>
            Public afDefParam() As Single

            Public Sub New(oStop As CStopBase)
                Me.oStop = oStop
            End Sub
        End Class

        ''' <summary>
        ''' Chart surface passed to Initialize. Every drawing call and every coordinate conversion
        ''' goes through it, which is why the public entry points return early while it or moDP is
        ''' Nothing.
        ''' </summary>
        Private moPicture As IOTPicture
        ''' <summary>
        ''' Manager passed to Initialize, used to create and delete the system plot that receives
        ''' the stop drawings.
        ''' </summary>
        Private moGraphManager As IOTGraphManager

        ''' <summary>
        ''' While True, Draw uses a NotXOR pen and skips CalcDeviceCoords, because MouseMove has
        ''' already updated the device corners; it also reruns the stops so their exits follow the
        ''' shape.
        ''' </summary>
        Private mbMouseIn As Boolean 'Indicates a change is being made with the mouse
        ''' <summary>
        ''' Part of the triangle chosen at MouseDown. MouseMove branches on it until MouseUp resets
        ''' it to enuSelectNone.
        ''' </summary>
        Private mnSelect As enuSelect
        Private mbSelected As Boolean
        ''' <summary>
        ''' Set by the first left press in MouseDown, by SetSettings, or through SetProperties.
        ''' DoSelection treats an unplaced signal as fully selected, and Initialize clears the flag
        ''' again when no date is stored.
        ''' </summary>
        Private mbRealSignal As Boolean 'true(real) or false(this signal is not real)

        ''' <summary>
        ''' Reference point in user coordinates: X is the value ConvertDateToTBO gives for the
        ''' signal date in the current timeframe, and Y is a price. A zero in either makes
        ''' CalcDeviceCoords keep the previous device corners.
        ''' </summary>
        Private mfX1 As Single, mfY1 As Single
        ''' <summary>
        ''' Pane the triangle is drawn in. -1 means not yet known, and Draw then uses the top pane.
        ''' </summary>
        Private mPlotArea As enuPCDChartZone
        ''' <summary>
        ''' Device position of the reference point, which is drawn as point 1 of the triangle.
        ''' </summary>
        Private mfDevX1 As Single, mfDevY1 As Single
        Private mfDevX2 As Single, mfDevY2 As Single  'triangle first base corner
        ''' <summary>
        ''' CalcDeviceCoords always sets mfDevY3 equal to mfDevY2, so the base it builds is level.
        ''' </summary>
        Private mfDevX3 As Single, mfDevY3 As Single  'triangle second base corner
        ''' <summary>
        ''' Snapshot taken at a left-button MouseDown. MouseUp compares against it to decide whether
        ''' to report GraphChange.
        ''' </summary>
        Private mfX1Orig As Single, mfY1Orig As Single, mfWidthOrig As Single
        ''' <summary>
        ''' Last mouse position in user units. enuSelectAll moves the reference point by the
        ''' difference between the new position and this one.
        ''' </summary>
        Private mfX As Single, mfY As Single
        ''' <summary>
        ''' Viewport origin and size from the most recent Draw or MouseDown call.
        ''' </summary>
        Private mfOri_X As Single, mfOri_Y As Single, mfWidth As Single, mfHeight As Single

        ''' <summary>
        ''' Persisted settings. fWidth is the base width of the triangle in user X units and is
        ''' rounded to a whole number at MouseUp.
        ''' </summary>
        Private mtSettings As TypeSignalSettings

        ''' <summary>
        ''' Keyed by stop name and holding one CStopsInfo per enabled stop. InitStops replaces the
        ''' whole list and TerminateStops empties it.
        ''' </summary>
        Private mcolStops As SortedList

        ''' <summary>
        ''' Plot that receives every stop's drawing. DrawStops creates it on first use, and
        ''' TerminateStops deletes it and clears this reference.
        ''' </summary>
        Private moPlot As CSystemPlotExBase

        ''' <summary>
        ''' Child graphs keyed by the integer tag that AddGraph assigns, so the key always equals
        ''' the child's GetTag value.
        ''' </summary>
        Private mcolGraphs As New SortedList(32)
        ''' <summary>
        ''' Next tag for AddGraph. It only grows, so keys stay unique until DeleteGraph(Nothing) or
        ''' Terminate resets it to 0.
        ''' </summary>
        Private mnGraphKey As Integer

        ''' <summary>
        ''' Identifier the script notifier assigns through VBAScriptNotifyUniqueID; this class only
        ''' stores and returns it.
        ''' </summary>
        Private mnVBAScriptUniqueID As Integer

        Private Shared mbUpdateFlag As Boolean

        ''' <summary>
        ''' One row per stop, keyed by the Stop name, with enable, optimise, unit, close-price and
        ''' entry-option columns.
        ''' </summary>
        Private mdtStops As DataTable
        ''' <summary>
        ''' One row per stop parameter, keyed by the pair (Stop, Parameter index), with the range,
        ''' increment and default values.
        ''' </summary>
        Private mdtParameters As DataTable
        ''' <summary>
        ''' Holds mdtStops and mdtParameters related under the name Parameters on their Stop
        ''' columns. InitStop needs this relation for GetChildRows.
        ''' </summary>
        Private mdsData As DataSet

        ''' <summary>
        ''' Builds an unplaced signal with width 1, tag -1, clipping on, no pane chosen yet, and
        ''' version 2, which equals CURRENT_VERSION. The stop tables are created later, either in
        ''' Initialize or by loading settings.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            mbRealSignal = False
            mbMouseIn = False
            mPlotArea = -1
            mnSelect = enuSelect.enuSelectNone

            mbSelected = False
            mtSettings.nTag = -1
            mtSettings.nVersion = 2
            mtSettings.fWidth = 1
            mtSettings.bNoClip = False

            mcolStops = New SortedList(16)
        End Sub

        ''' <summary>
        ''' Tags the child with the next key before adding it, so the SortedList key equals the
        ''' child's tag and DeleteGraph can remove it by GetTag. The child is initialised afterwards
        ''' with this object as its manager, together with the shared picture and data provider.
        ''' </summary>
        Public Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
            oGraph.SetTag(mnGraphKey)
            mnGraphKey += 1
            mcolGraphs.Add(oGraph.GetTag, oGraph)
            oGraph.GraphScale = nChartZone
            oGraph.Initialize(moPicture, Me, moDP)
        End Sub

        ''' <summary>
        ''' Passing Nothing removes every child: each is terminated, the list is replaced, and the
        ''' key counter restarts at 0. Otherwise only the given graph is terminated and removed by
        ''' its tag. A graph whose tag is not a key leaves the list unchanged, because
        ''' SortedList.Remove ignores missing keys.
        ''' </summary>
        Public Sub DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
            Dim oItem As IOTGraph

            If oGraph Is Nothing Then
                For Each oItem In mcolGraphs.Values
                    oItem.Terminate()
                Next
                mcolGraphs = New SortedList
                mnGraphKey = 0
            Else
                oItem = CType(oGraph, IOTGraph)
                oItem.Terminate()
                mcolGraphs.Remove(oItem.GetTag)
            End If
        End Sub

        Public ReadOnly Property OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
            Get
                Return moPicture
            End Get
        End Property

        Public Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
            Throw New NotImplementedException("IOTGraphManager_CreateSystemPlot: not implemented.")
        End Function

        Public Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
            Throw New NotImplementedException("IOTGraphManager_DeleteSystemPlot: not implemented.")
        End Sub

        Public Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
            Get
                Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
            End Get
            Set(value As enuPCDGraphMode)
                Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
            End Set
        End Property

        Public ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
            Get
                Throw New NotImplementedException("IOTGraphManager_SelectedGraph: not implemented.")
            End Get
        End Property

        Private Function IOTGraphManager_DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
            Throw New NotImplementedException("IOTGraphManager_DoubleClick: not implemented.")
        End Function

        Private Function IOTGraphManager_KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
            Throw New NotImplementedException("IOTGraphManager_KeyDown: not implemented.")
        End Function

        Private Function IOTGraphManager_MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
            Throw New NotImplementedException("IOTGraphManager_MouseDown: not implemented.")
        End Function

        Private Function IOTGraphManager_MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
            Throw New NotImplementedException("IOTGraphManager_MouseMove: not implemented.")
        End Function

        Private Function IOTGraphManager_MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
            Throw New NotImplementedException("IOTGraphManager_MouseUp: not implemented.")
        End Function

        ''' <summary>
        ''' Binds the picture, manager and data provider; without a data provider nothing else is
        ''' prepared. An unplaced signal first gets its stop tables, either from the picture's
        ''' stored defaults for this graph type or as newly built empty tables. It then reconciles
        ''' them with the global stop list, builds the stop objects, and adopts the provider's
        ''' periodicity, compression and exchange. A placed signal recomputes its X from the stored
        ''' date in the current timeframe and then runs its stops.
        ''' </summary>
        Public Overrides Sub Initialize(ByVal oPicture As CallaRo.IOTPicture, ByVal oGraphManager As CallaRo.IOTGraphManager, ByVal oDP As COTDPBase)
            Dim bNewlyCreating As Boolean
            Dim lSize As Object

            moPicture = oPicture
            moGraphManager = oGraphManager
            moDP = oDP

            'if the signal is a bar and its DataProvider doesn't exist, then no need to set it up
            If moDP Is Nothing Then Exit Sub

            If Not mbRealSignal Then
                'initialize common variables of the base class
                If moPicture.GetDefaultSettings(enuGraphType.enuGraphSignalWithStops, lSize) Then
                    'default settings actually contains the stop information saved in binary
                    SetDefaultSettings(CType(lSize, Byte()))
                Else
                    ' True only when the stops table had to be given its columns. This makes
                    ' UpdateStops add every eligible stop from the global list instead of
                    ' reconciling existing rows.
                    bNewlyCreating = CreateAllTables()
                End If
                ' Reconciliation must come before InitStops, which reads the rows and looks each
                ' enabled name up in gcolAllStops.
                UpdateStops(bNewlyCreating)
                ' True so that mdsData is rebuilt with the Parameters relation for the tables just
                ' loaded or created; InitStop depends on that relation.
                InitStops(True)

                mtSettings.nPeriodicity = moDP.Periodicity
                mtSettings.nCompression = moDP.Compression
                mtSettings.sTPExchange = moDP.TradePeriodPC.Exchange
                mtSettings.bShowAcrossTimeframes = False
            Else
                ' A date equal to OADate 0 counts as never set. The X cannot be recovered from it,
                ' so the signal reverts to unplaced and RunStops is skipped.
                If mtSettings.dX1 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(mtSettings.dX1)
                    mfY1 = mtSettings.fY1
                Else
                    'cannot calculate the point.. Need to figure out from dialogbox down the road.
                    mbRealSignal = False
                End If
            End If

            ' Only a placed signal has a bar from which the exit calculations can start.
            If mbRealSignal Then RunStops()
        End Sub

        ''' <summary>
        ''' Deletes the stop plot through the manager before clearing the stop list, then terminates
        ''' every child graph and restarts the child key counter.
        ''' </summary>
        Public Overrides Sub Terminate()
            Dim oGraph As CGraphBase

            DeleteStopsPlots()

            mcolStops.Clear()

            For Each oGraph In mcolGraphs.Values
                oGraph.Terminate()
            Next
            mnGraphKey = 0
        End Sub

        ''' <summary>
        ''' The symbol is appended only when a data provider is attached; before Initialize the name
        ''' is the fixed prefix alone.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                Name = "CSignalWithStops: "
                If moDP IsNot Nothing Then Name &= moDP.Symbol
            End Get
        End Property

        ''' <summary>
        ''' Signal-specific IDs are matched first. Any other ID is reinterpreted as an enuGraphProp
        ''' value for the chart-zone, timeframe, exchange and cross-timeframe fields. An ID that
        ''' matches neither throws ApplicationException naming the value.
        ''' </summary>
        Public Overrides Function GetProperties(ByVal nPropID As Short) As Object
            Select Case nPropID
                Case enuSignalProp.enuSignal
                    Return mtSettings.nSignal
                Case enuSignalProp.enuDate1
                    Return mtSettings.dX1
                Case enuSignalProp.enuPrice1
                    Return mtSettings.fY1
                Case enuSignalProp.enuWidth
                    Return mtSettings.fWidth
                Case enuSignalProp.enuNoClip
                    Return mtSettings.bNoClip
                Case enuSignalProp.enuReal
                    Return mbRealSignal
                Case enuSignalProp.enuTag
                    Return mtSettings.nTag
                Case Else
                    Select Case CType(nPropID, enuGraphProp)
                        Case enuGraphProp.enuChartZone
                            Return mtSettings.nChartZone
                        Case enuGraphProp.enuPeriodicity
                            Return mtSettings.nPeriodicity
                        Case enuGraphProp.enuCompression
                            Return mtSettings.nCompression
                        Case enuGraphProp.enuTradingPeriodExchange
                            Return mtSettings.sTPExchange
                        Case enuGraphProp.enuShowAcrossTimeframes
                            Return mtSettings.bShowAcrossTimeframes
                        Case Else
                            Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
                    End Select
            End Select
        End Function

        ''' <summary>
        ''' Uses the same two-level routing as GetProperties. Values are converted late-bound under
        ''' Option Strict Off, so a Value that cannot convert throws at the assignment. Setting
        ''' enuReal or enuDate1 does not recompute coordinates; Initialize or SetSettings does that.
        ''' </summary>
        Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
            Select Case CType(nPropID, enuSignalProp)
                Case enuSignalProp.enuSignal
                    mtSettings.nSignal = CType(Value, enuSignals)
                Case enuSignalProp.enuDate1
                    mtSettings.dX1 = Value
                Case enuSignalProp.enuPrice1
                    mtSettings.fY1 = Value
                Case enuSignalProp.enuWidth
                    mtSettings.fWidth = Value
                Case enuSignalProp.enuTag
                    mtSettings.nTag = Value
                Case enuSignalProp.enuNoClip
                    mtSettings.bNoClip = Value
                Case enuSignalProp.enuReal
                    mbRealSignal = Value

                Case Else
                    Select Case CType(nPropID, enuGraphProp)
                        Case enuGraphProp.enuChartZone
                            mtSettings.nChartZone = CType(Value, enuPCDChartZone)
                        Case enuGraphProp.enuPeriodicity
                            mtSettings.nPeriodicity = CType(Value, enuPeriodicity)
                        Case enuGraphProp.enuCompression
                            mtSettings.nCompression = Convert.ToInt16(Value)
                        Case enuGraphProp.enuTradingPeriodExchange
                            mtSettings.sTPExchange = CStr(Value)
                        Case enuGraphProp.enuShowAcrossTimeframes
                            mtSettings.bShowAcrossTimeframes = CBool(Value)
                        Case Else
                            Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' The tag lives in mtSettings, so it is saved and restored with the rest of the settings.
        ''' </summary>
        Public Overrides Function GetTag() As Object
            GetTag = mtSettings.nTag
        End Function

        Public Overrides Sub SetTag(ByVal Value As Object)
            mtSettings.nTag = Value
        End Sub

        Public Overrides ReadOnly Property Type() As enuGraphType
            Get
                Type = enuGraphType.enuGraphSignalWithStops
            End Get
        End Property

        ''' <summary>
        ''' Redraws the handles only when the selection state actually flips, so assigning the same
        ''' value again draws nothing.
        ''' </summary>
        Public Overrides Property Selected() As Boolean
            Get
                Selected = mbSelected
            End Get
            Set(ByVal Value As Boolean)
                Dim bSelChanged As Boolean

                bSelChanged = (mbSelected <> Value)

                mbSelected = Value
                If bSelChanged Then DrawSelection()
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for an empty signal. Otherwise it writes the current X, as a date in the
        ''' provider's present timeframe, and the current price into mtSettings before serialising
        ''' them with the stop tables.
        ''' </summary>
        Public Overrides Function GetSettings() As Byte()
            If IsEmpty() Then Exit Function
            'assign the following two lines in case terminate event happened after it got drawn
            If moDP IsNot Nothing Then
                mtSettings.dX1 = ConvertTBOToDate(mfX1)
                mtSettings.fY1 = mfY1
            End If

            Return SaveSettings(mtSettings, mdtStops, mdtParameters)
        End Function

        ''' <summary>
        ''' LoadSettings writes the stop tables straight into mdtStops and mdtParameters and the
        ''' signal fields into a local copy; nothing changes if the blob is for another graph type.
        ''' Afterwards the signal is marked placed and reconciled with the global stop list, with
        ''' GraphChange reported when that altered the tables. Its stop objects are then rebuilt
        ''' with a fresh table relation and the exits recomputed.
        ''' </summary>
        Public Overrides Sub SetSettings(ByVal oSettings() As Byte)
            Dim nType As enuGraphType
            Dim tSettings As TypeSignalSettings

            If LoadSettings(oSettings, nType, tSettings, mdtStops, mdtParameters) Then
                ConvertSettings(tSettings, mtSettings)
                ' mbRealSignal is tested before it is forced to True below, so coordinates are
                ' recomputed here only for a signal that was already placed. And evaluates both
                ' operands.
                If moDP IsNot Nothing And mbRealSignal Then
                    mfX1 = ConvertDateToTBO(mtSettings.dX1)
                    mfY1 = mtSettings.fY1
                    CalcDeviceCoords()
                End If

                mbRealSignal = True
                ' And evaluates both operands, so UpdateStops always runs, even when there is no
                ' picture to notify.
                If UpdateStops(False) And moPicture IsNot Nothing Then moPicture.GraphChange(Me)

                InitStops(True)
                RunStops()
            End If
        End Sub


        ''' <summary>
        ''' True only when a data provider is attached, the signal is not selected, and either X1 or
        ''' the width equals 0. With no data provider the signal never reports empty.
        ''' </summary>
        Public Overrides ReadOnly Property IsEmpty() As Boolean
            Get
                IsEmpty = (moDP IsNot Nothing And Not mbSelected And (mfX1 = 0 Or mtSettings.fWidth = 0))
            End Get
        End Property

        ''' <summary>
        ''' Hit-tests without handles (bBoxes False), so for a placed signal only a press within 4
        ''' device units of an edge or inside the triangle counts; an unplaced signal always counts
        ''' as hit. A hit deletes the stop plot and refreshes the picture, and the result tells the
        ''' caller whether the press landed on this signal.
        ''' </summary>
        Public Overrides Function Delete(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
            'if the picture doesn't exist or the dp is nothing, then abort it becuase it can't be selected
            If moPicture Is Nothing Or moDP Is Nothing Then Return False

            Dim nSelect As enuSelect
            Dim bSelect As Boolean

            nSelect = DoSelection(x, y, fOri_X, fOri_Y, fWidth, fHeight, False)

            bSelect = (nSelect <> enuSelect.enuSelectNone)

            If bSelect Then
                DeleteStopsPlots()
                moPicture.Refresh()
            End If

            Delete = bSelect
        End Function

        ''' <summary>
        ''' Tests the top pane, then the bottom pane, then indicator panes 1 to 16 by stepping the
        ''' enum value, and returns the first pane that contains the point. This relies on those
        ''' sixteen pane values being consecutive. Returns -1 when no pane matches.
        ''' </summary>
        Private Function GetChartArea(X As Single, Y As Single, bIncludeBorder As Boolean) As enuPCDChartZone
            Dim nChartArea As enuPCDChartZone

            nChartArea = enuPCDChartZone.enuPCDChartTopPane
            If moPicture.WithinArea(nChartArea, X, Y, bIncludeBorder) Then Return nChartArea
            nChartArea = enuPCDChartZone.enuPCDChartBottomPane
            If moPicture.WithinArea(nChartArea, X, Y, bIncludeBorder) Then Return nChartArea
            nChartArea = enuPCDChartZone.enuPCDChartIndicatorGroup1Pane1
            Do
                If moPicture.WithinArea(nChartArea, X, Y, bIncludeBorder) Then Return nChartArea
                nChartArea += 1
            Loop While nChartArea <= enuPCDChartZone.enuPCDChartIndicatorGroup1Pane16

            ' Tell the user that the coordinates are outside the chart area
            Return -1
        End Function
        ''' <summary>
        ''' True when segments p1-p2 and p3-p4 cross, with the crossing left in pIX, pIY.
        ''' IntersectLines already requires both line parameters to lie in [0,1]. The point is then
        ''' accepted at once if it lies exactly on either segment; otherwise its projected fraction
        ''' along each segment, dot(pI - p1, p2 - p1) over the squared length, must also lie in
        ''' [0,1]. For example, p1 (0,0), p2 (10,0) and pI (5,0) give 50 / 100 = 0.5. Parallel
        ''' segments return False with bParallel set.
        ''' </summary>
        Private Function IntersectSegments(ByRef p1X As Single, ByRef p1Y As Single, ByRef p2X As Single, ByRef p2Y As Single, _
            ByRef p3X As Single, ByRef p3Y As Single, ByRef p4X As Single, ByRef p4Y As Single, _
            ByRef pIX As Single, ByRef pIY As Single, ByRef bParallel As Boolean) As Boolean

            Dim d As Single

            If Not IntersectLines(p1X, p1Y, p2X, p2Y, p3X, p3Y, p4X, p4Y, pIX, pIY, bParallel) Then
                'segments do not intersect or parallel
                Return False
            Else
                'segments intersect
                'if point pIXpIY on reference line, then
                '  point P is a vertex of MASK segment
                If PointOnSegment(pIX, pIY, p1X, p1Y, p2X, p2Y, 0.0!) Then Return True
                If PointOnSegment(pIX, pIY, p3X, p3Y, p4X, p4Y, 0.0!) Then Return True
                'dist p1-p2
                d = GetDistBetweenPoints(p1X, p1Y, p2X, p2Y)
                'percent distance from pIX,pIY to p1
                d = ((pIX - p1X) * (p2X - p1X) + (pIY - p1Y) * (p2Y - p1Y)) / (d ^ 2)

                'masked segment intersects one point only
                If d < 0 Or d > 1 Then Return False
                'dist p3-p4
                d = GetDistBetweenPoints(p3X, p3Y, p4X, p4Y)
                'between p3
                d = ((pIX - p3X) * (p4X - p3X) + (pIY - p3Y) * (p4Y - p3Y)) / (d ^ 2)

                'masked segment intersects one point only
                If d < 0 Or d > 1 Then Return False
                Return True
            End If
        End Function
        ''' <summary>
        ''' Parametric intersection: denom is the cross product of the two directions, and ua and ub
        ''' are the positions along p1-p2 and p3-p4. For p1 (0,0), p2 (10,10), p3 (0,10) and p4
        ''' (10,0), denom is -200 and ua and ub are both 0.5, giving (5,5). Returns False without
        ''' touching pIX, pIY when either parameter lies outside [0,1].
        ''' </summary>
        Private Function IntersectLines(ByRef p1X As Single, ByRef p1Y As Single, ByRef p2X As Single, ByRef p2Y As Single, _
                ByRef p3X As Single, ByRef p3Y As Single, ByRef p4X As Single, ByRef p4Y As Single, _
                ByRef pIX As Single, ByRef pIY As Single, ByRef bParallel As Boolean) As Boolean

            Dim ua, ub, denom As Single

            denom = (p4Y - p3Y) * (p2X - p1X) - (p4X - p3X) * (p2Y - p1Y)
            ' A zero denominator means the lines are parallel or collinear. The function then
            ' returns its default False, with bParallel True and the output point untouched.
            If denom = 0 Then
                bParallel = True
                Exit Function
            End If

            bParallel = False
            ua = ((p4X - p3X) * (p1Y - p3Y) - (p4Y - p3Y) * (p1X - p3X)) / denom
            ub = ((p2X - p1X) * (p1Y - p3Y) - (p2Y - p1Y) * (p1X - p3X)) / denom
            If Not (ua >= 0 And ua <= 1 And (ub >= 0 And ub <= 1)) Then Return False

            ' The crossing is computed from ua on the first segment only.
            pIX = p1X + ua * (p2X - p1X)
            pIY = p1Y + ua * (p2Y - p1Y)

            Return True
        End Function

        ''' <summary>
        ''' Euclidean distance between the two points.
        ''' </summary>
        Private Function GetDistBetweenPoints(fX1 As Single, fY1 As Single, fX2 As Single, fY2 As Single) As Single
            Return Math.Abs(Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2))
        End Function
        ''' <summary>
        ''' Inclusive box test. The Y check is fY_BR &lt;= fY &lt;= fY_TL, so the caller must pass
        ''' the corner with the larger Y as fY_TL.
        ''' </summary>
        Private Function IsInArea(fX As Single, fY As Single, fX_TL As Single, fY_TL As Single, _
            fX_BR As Single, fY_BR As Single) As Boolean

            If (fX_TL <= fX And fX <= fX_BR) And (fY_BR <= fY And fY <= fY_TL) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Each Intersect...Border...Line helper tests one pane border against one triangle edge
        ''' and writes any crossing into slot n of afIX, afIY without advancing n. Callers increment
        ''' n only on success, so a failed test leaves the slot free. Pane corners are indexed 0 for
        ''' the origin, 1 for origin plus width, 2 for plus width and height, and 3 for plus height.
        ''' Top runs from corner 3 to 2, Bottom from 1 to 0, Left from 0 to 3, and Right from 2 to
        ''' 1. Line01, Line12 and Line20 are the triangle edges from point 0 to 1, 1 to 2, and 2 to
        ''' 0.
        ''' </summary>
        Private Function IntersectTopBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(3), afAreaY(3), afAreaX(2), afAreaY(2), _
                afX(0), afY(0), afX(1), afY(1), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 1 to corner 0 against the edge from point 0 to point 1.
        ''' </summary>
        Private Function IntersectBottomBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(1), afAreaY(1), afAreaX(0), afAreaY(0), _
                afX(0), afY(0), afX(1), afY(1), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 3 to corner 2 against the edge from point 2 back to point 0.
        ''' </summary>
        Private Function IntersectTopBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(3), afAreaY(3), afAreaX(2), afAreaY(2), _
                afX(2), afY(2), afX(0), afY(0), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 1 to corner 0 against the edge from point 2 back to point 0.
        ''' </summary>
        Private Function IntersectBottomBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(1), afAreaY(1), afAreaX(0), afAreaY(0), _
                afX(2), afY(2), afX(0), afY(0), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 0 to corner 3 against the edge from point 0 to point 1.
        ''' </summary>
        Private Function IntersectLeftBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(0), afAreaY(0), afAreaX(3), afAreaY(3), _
                afX(0), afY(0), afX(1), afY(1), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 2 to corner 1 against the edge from point 0 to point 1.
        ''' </summary>
        Private Function IntersectRightBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(2), afAreaY(2), afAreaX(1), afAreaY(1), _
                afX(0), afY(0), afX(1), afY(1), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 0 to corner 3 against the base edge from point 1 to point 2.
        ''' </summary>
        Private Function IntersectLeftBorderAndLine12(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(0), afAreaY(0), afAreaX(3), afAreaY(3), _
                afX(1), afY(1), afX(2), afY(2), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 2 to corner 1 against the base edge from point 1 to point 2.
        ''' </summary>
        Private Function IntersectRightBorderAndLine12(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(2), afAreaY(2), afAreaX(1), afAreaY(1), _
                afX(1), afY(1), afX(2), afY(2), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 0 to corner 3 against the edge from point 2 back to point 0.
        ''' </summary>
        Private Function IntersectLeftBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
             ByRef afX() As Single, ByRef afY() As Single, _
             ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(0), afAreaY(0), afAreaX(3), afAreaY(3), _
                afX(2), afY(2), afX(0), afY(0), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Border from corner 2 to corner 1 against the edge from point 2 back to point 0.
        ''' </summary>
        Private Function IntersectRightBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, n As Integer) As Boolean

            Dim bParallel As Boolean

            Return IntersectSegments(afAreaX(2), afAreaY(2), afAreaX(1), afAreaY(1), _
                afX(2), afY(2), afX(0), afY(0), _
                afIX(n), afIY(n), bParallel)
        End Function
        ''' <summary>
        ''' Closes the polygon by copying slot 0 into slot n and advancing n, so each outline built
        ''' through it ends with its first vertex repeated.
        ''' </summary>
        Private Sub AddEndPoint(ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
            afIX(n) = afIX(0)
            afIY(n) = afIY(0)
            n = n + 1
        End Sub
        ''' <summary>
        ''' Appends pane corner 3 (origin X, origin Y plus height) as the next outline vertex and
        ''' advances n. The three helpers below do the same for corners 2, 1 and 0.
        ''' </summary>
        Private Sub AddUpperLeftAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
            afIX(n) = afAreaX(3)
            afIY(n) = afAreaY(3)
            n = n + 1
        End Sub
        ''' <summary>
        ''' Appends pane corner 2, the origin offset by both width and height.
        ''' </summary>
        Private Sub AddUpperRightAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
            afIX(n) = afAreaX(2)
            afIY(n) = afAreaY(2)
            n = n + 1
        End Sub
        ''' <summary>
        ''' Appends pane corner 1, the origin offset by the width.
        ''' </summary>
        Private Sub AddLowerRightAreaPoint(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
           ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
            afIX(n) = afAreaX(1)
            afIY(n) = aFAreaY(1)
            n = n + 1
        End Sub
        ''' <summary>
        ''' Appends pane corner 0, the pane origin itself.
        ''' </summary>
        Private Sub AddLowerLeftAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
            afIX(n) = afAreaX(0)
            afIY(n) = afAreaY(0)
            n = n + 1
        End Sub

        ''' <summary>
        ''' Handles the case where only triangle point 0 is inside the pane. The outline starts at
        ''' point 0 and follows the edges out of and back into the pane, inserting pane corners
        ''' wherever it must run along the border, then closes. Which corners are inserted depends
        ''' on which borders edge 0-1 crosses and on whether point 0 has a smaller Y than point 1. A
        ''' missing expected crossing returns False with n left at a partial count, and
        ''' DrawClipTriangle then draws nothing.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointZeroInsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            n = 0

            'point zero is inside chart area
            'no need to check point zeto point one intersection, called at last
            afIX(n) = afX(0) : afIY(n) = afY(0) : n = n + 1

            ' Nested chain: edge 0-1 leaves through the left border, the base 1-2 crosses left and
            ' then right, and edge 2-0 comes back through the right border.
            If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                Else
                    ' Edge 0-1 did not cross the left border. Comparing point 0's Y with point 1's
                    ' decides whether the outline turns at corner 0 or at corner 3.
                    If afY(0) < afY(1) Then
                        'see point zero upper left
                        AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            'goes thru chart area
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        Else
                            AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                'goes thru chart area
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            Else
                                'SHOULD not BE: No intersection on chart area
                                'means there is no intersection on any line
                                Return False
                            End If
                        End If
                    Else
                        'see point zero lower left
                        AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            'goes thru chart area
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        Else
                            AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                'goes thru chart area
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            Else
                                'SHOULD not BE: No intersection on chart area
                                'means there is no intersection on any line
                                Return False
                            End If
                        End If
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    'intersects bottom border and line 20, then goes thru chart area
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'point 2 and 0 are outside bottom border, see point 0 bottom right corner
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'this line passes thru chart area, so end point
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            ElseIf IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    'gets out top and 20 so this is the second point.
                    'so end with this point
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'point 2 and 0 are outside top border, see point 0
                    'add point 0
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'this line passes thru chart area, so end point
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Handles the case where only point 1 is inside. The outline starts at point 1 and finds
        ''' where edge 0-1 crosses the top, bottom or right border, then closes through the base's
        ''' crossing of the right border. Corner 2 or corner 1 is added when edge 2-0 does not cross
        ''' the same horizontal border. If edge 0-1 crosses none of those three borders, the
        ''' function returns False.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointOneInsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            n = 0
            'point one is inside chart area
            'no need to check point zeto point one intersection, called at last
            afIX(n) = afX(1) : afIY(n) = afY(1) : n = n + 1

            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                'point 2 and 0 are outside chart area
                If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    'only calls this function if intersects at other side
                    'so no need for checking the intersections
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    'only calls this function if intersects at other side
                    'so no need for checking the intersections
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            ElseIf IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Mirror of the point-1 case for point 2. The outline starts at point 2 and tests edge 2-0
        ''' against the top, bottom and left borders, then tests the base against the left border.
        ''' Corner 3 or corner 0 is added when edge 0-1 does not cross the same horizontal border.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointTwoInsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            n = 0
            'point two is inside chart area
            'no need to check point zeto point two intersection, called at last
            afIX(n) = afX(2) : afIY(n) = afY(2) : n = n + 1

            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                'point 0 and 1 are outside chart area
                If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n)
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        'SHOULD not BE: No intersection on chart area
                        'means there is no intersection on any line
                        Return False
                    End If
                End If
            ElseIf IntersectLeftBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Handles the case where point 0 is outside and points 1 and 2 are inside. It records
        ''' where edge 0-1 crosses the top or bottom border, copies two triangle points, records
        ''' where edge 2-0 crosses the top or bottom border, and closes. The copy's source index
        ''' follows n: after a recorded crossing n is 1, so slots 1 and 2 receive triangle points 1
        ''' and 2. Left and right borders are not tested, and the result is True only if the edge
        ''' 2-0 crossing was found.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointZeroOutsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            Dim bIntersects As Boolean

            bIntersects = False
            n = 0

            'if point zero is inside then IntersectTopBorderAndLine01 should have happened
            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If
            '2 points are outside
            afIX(n) = afX(n) : afIY(n) = afY(n) : n = n + 1
            afIX(n) = afX(n) : afIY(n) = afY(n) : n = n + 1

            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            ElseIf IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            End If
            AddEndPoint(afIX, afIY, n)
            Return bIntersects
        End Function

        ''' <summary>
        ''' Handles the case where point 1 is outside. The outline is built from point 0, edge 0-1's
        ''' crossing with the left or right border, edge 1-2's crossing with the left or right
        ''' border, then the triangle point at index n-1, and is closed. The result is True only
        ''' when the edge 1-2 crossing is found.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointOneOutsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            Dim bIntersects As Boolean
            bIntersects = False
            n = 0
            'point one
            afIX(n) = afX(n) : afIY(n) = afY(n) : n = n + 1

            If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            ElseIf IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If

            If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            ElseIf IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            End If

            ' With both crossings recorded, n is 3 here, so slot 3 receives triangle point 2.
            afIX(n) = afX(n - 1) : afIY(n) = afY(n - 1) : n = n + 1

            AddEndPoint(afIX, afIY, n)
            Return bIntersects
        End Function

        ''' <summary>
        ''' Handles the case where point 2 is outside. The outline is built from points 0 and 1,
        ''' then the base's crossing with the left or right border, then edge 2-0's crossing with
        ''' the right or left border, and is closed. Top and bottom are not tested, and the result
        ''' reflects the edge 2-0 crossing.
        ''' </summary>
        Private Function GetIntersectPointsOnlyPointTwoOutsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

            Dim bIntersects As Boolean
            bIntersects = False

            n = 0
            'point 0 and 1
            afIX(n) = afX(n) : afIY(n) = afY(n) : n = n + 1
            afIX(n) = afX(n) : afIY(n) = afY(n) : n = n + 1

            If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            ElseIf IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If

            If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            ElseIf IntersectLeftBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersects = True
            End If
            AddEndPoint(afIX, afIY, n)
            Return bIntersects
        End Function

        'do the process of joining lines that do not INTERSECT the chart area
        Private Function GetIntersectPointsOnlyLine01NotInChartArea(ByRef afAreaX() As Single, _
            ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean

            ' Pattern for no point inside with edge 0-1 missing the pane. Edge 2-0 must cross top
            ' or bottom and then right, and the base must cross right and then left. Corner 3
            ' follows a top crossing and corner 0 a bottom crossing, before the outline closes.
            ' Any missing crossing returns False, and GetIntersectPointsNoPointsInsideChartArea
            ' tries its next pattern, which restarts n at 0.
            n = 0

            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            'goes over the chart area
                            AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            'goes over the chart area
                            AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        'do the process of joining lines that do not INTERSECT the chart area
        Private Function GetIntersectPointsOnlyLine12NotInChartArea(ByRef afAreaX() As Single, _
            ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean

            ' Pattern for no point inside with the base 1-2 missing the pane. Edge 0-1 crosses top
            ' or bottom and then either left or the opposite horizontal border, and edge 2-0 is
            ' traced back across the pane. Pane corners 0, 1, 2 or 3 are inserted where the
            ' outline must follow the border between the two edges. Branch order matters because
            ' each test writes into the current slot.
            n = 0

            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'goes over the chart area
                        n = n + 1
                        If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    Else
                        AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        'either lower right or upper right should intersect
                        If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            'goes over the chart area
                            n = n + 1
                            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'goes over the chart area
                        n = n + 1
                        If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        ElseIf IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    Else
                        'goes around lower right area
                        afIX(n) = afAreaX(1) : afIY(n) = aFAreaY(1) : n = n + 1
                        If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'goes over the chart area
                        n = n + 1
                        If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    Else
                        AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        'either upper right or lower right should intersect
                        If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            'goes over the chart area
                            n = n + 1
                            If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                ElseIf IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        'goes over the chart area
                        n = n + 1
                        If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    Else
                        AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            'goes over the chart area
                            n = n + 1
                            If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        'do the process of joining lines that do not INTERSECT the chart area
        Private Function GetIntersectPointsOnlyLine20NotInChartArea(ByRef afAreaX() As Single, _
            ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean

            ' Pattern for no point inside with edge 2-0 missing the pane. Edge 0-1 crosses top or
            ' bottom and then left, and the base crosses left and then right. Corner 2 after a top
            ' crossing, or corner 1 after a bottom crossing, closes the outline on the matching
            ' side.
            n = 0

            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Pattern for no point inside with only edge 0-1 crossing the pane. After the two
        ''' crossings of that edge, the pane corners beyond it are appended in border order.
        ''' Example: a crossing of top and then left gives the top crossing, the left crossing,
        ''' corners 0, 1 and 2, then the closing copy, six slots in all.
        ''' </summary>
        Private Function GetIntersectPointsOnlyLine01InChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean
            'point 2 is outside
            n = 0

            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            ElseIf IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            ElseIf IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            ElseIf IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Pattern where only the base 1-2 crosses the pane, meeting the left and right borders.
        ''' The two corners added are 2 and 3 when point 0's Y is smaller than point 1's, and 1 and
        ''' 0 otherwise.
        ''' </summary>
        Private Function GetIntersectPointsOnlyLine12InChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
                        ByRef afX() As Single, ByRef afY() As Single, _
                        ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean
            n = 0
            If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If afY(0) < afY(1) Then
                        AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    Else
                        AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    End If

                    AddEndPoint(afIX, afIY, n)
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Pattern where only edge 2-0 crosses the pane. Its two border crossings are recorded,
        ''' then the pane corners beyond it are appended. The Y order of points 0 and 1 chooses
        ''' between cases that would otherwise be mirror images.
        ''' </summary>
        Private Function GetIntersectPointsOnlyLine20InChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean
            'point 1 is outside
            n = 0

            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectLeftBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) And afY(0) >= afY(1) Then
                    n = n + 1
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    'line intersects the chart area
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            ElseIf IntersectLeftBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If afY(0) < afY(1) Then
                    If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        'line intersects the chart area
                        AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    ElseIf IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        'line intersects the chart area
                        AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                Else
                    If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        'line intersects the chart area
                        AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        'complete the chart area
                        afIX(n) = afAreaX(3) : afIY(n) = aFAreaY(3)
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    ElseIf IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        'line intersects the chart area
                        AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            ElseIf IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                ElseIf IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    'line intersects the chart area
                    AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    'SHOULD not BE: No intersection on chart area
                    'means there is no intersection on any line
                    Return False
                End If
            End If
            Return False
        End Function

        'do the process of joining lines that do not intersect the chart area
        Private Function GetIntersectPointsNoLinesInChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean

            ' Last pattern. It first confirms that no triangle edge crosses any pane border,
            ' returning False at the first crossing. If all three points then lie beyond the same
            ' border, with X checked against corners 0 and 1 and Y against corners 3 and 0,
            ' nothing is drawn. Otherwise the whole pane rectangle is returned as the polygon:
            ' corners 0 to 3 plus the closing copy, five slots.
            n = 0

            If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectRightBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False

            If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectLeftBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False

            If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False
            If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then Return False

            'if all points are inside away same directon, do not draw
            If afX(0) <= afAreaX(0) And afX(1) <= afAreaX(0) And afX(2) <= afAreaX(0) Then Return False
            If afX(0) >= afAreaX(1) And afX(1) >= afAreaX(1) And afX(2) >= afAreaX(1) Then Return False
            If afY(0) <= aFAreaY(3) And afY(1) <= aFAreaY(3) And afY(2) <= aFAreaY(3) Then Return False
            If afY(0) >= aFAreaY(0) And afY(1) >= aFAreaY(0) And afY(2) >= aFAreaY(0) Then Return False

            AddLowerLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
            AddLowerRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
            AddUpperRightAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
            AddUpperLeftAreaPoint(afAreaX, aFAreaY, afIX, afIY, n)
            AddEndPoint(afIX, afIY, n)
            Return True
        End Function

        'do the process of joining lines the are intersecting the chart area
        Private Function GetIntersectPointsAllLinesInChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean
            ' Pattern where every edge crosses the pane. Six crossings are collected in order
            ' around the triangle (edge 0-1, the base, then edge 2-0) plus the closing copy, seven
            ' slots. The horizontal border used for edges 0-1 and 2-0 is top when point 0's Y is
            ' smaller than point 1's, and bottom otherwise.
            n = 0
            If afY(0) < afY(1) Then
                If IntersectTopBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                    n = n + 1
                                    If IntersectTopBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                        n = n + 1
                                        AddEndPoint(afIX, afIY, n)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If IntersectBottomBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine01(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectLeftBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectRightBorderAndLine12(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                If IntersectRightBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                    n = n + 1
                                    If IntersectBottomBorderAndLine20(afAreaX, aFAreaY, afX, afY, afIX, afIY, n) Then
                                        n = n + 1
                                        AddEndPoint(afIX, afIY, n)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Tries the patterns for no point inside in a fixed order and keeps the first that finds
        ''' its full chain of crossings. Each pattern restarts n at 0 before writing. Reordering the
        ''' calls can change the polygon for shapes that satisfy more than one pattern.
        ''' </summary>
        Private Function GetIntersectPointsNoPointsInsideChartArea(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef n As Integer) As Boolean

            n = 0
            If GetIntersectPointsAllLinesInChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine01NotInChartArea(afAreaX, aFAreaY, afX, afY, _
                     afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine12NotInChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine20NotInChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine01InChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine12InChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsOnlyLine20InChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            ElseIf GetIntersectPointsNoLinesInChartArea(afAreaX, aFAreaY, afX, afY, _
                afIX, afIY, n) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Classifies each triangle point with IsInArea against pane corners 0 and 2, then
        ''' dispatches on the inside/outside pattern. afIX and afIY receive the outline and nPts its
        ''' length.
        ''' </summary>
        Private Function GetIntersectPointsBetweenTriangleAndChartBorder(ByRef afAreaX() As Single, ByRef aFAreaY() As Single, _
            ByRef afX() As Single, ByRef afY() As Single, _
            ByRef afIX() As Single, ByRef afIY() As Single, _
            ByRef nPts As Integer) As Boolean

            Dim i As Integer
            ' Three flags, indices 0 to 2, one per triangle point.
            Dim abInside(3 - 1) As Boolean
            'Check which point is inside or outside the chart area
            For i = 0 To 3 - 1
                abInside(i) = IsInArea(afX(i), afY(i), afAreaX(0), aFAreaY(0), afAreaX(2), aFAreaY(2))
            Next i
            'Check if whole line is inside
            Dim bEntirelyInside As Boolean = abInside(0)
            ' ANDs the remaining flags into the first one.
            For i = 1 To 3 - 1
                bEntirelyInside = bEntirelyInside And abInside(i)
            Next
            'if 3 points are inside, then do not draw. Need to do rest
            If bEntirelyInside Then
                For i = 0 To 3 - 1
                    afIX(i) = afX(i)
                    afIY(i) = afY(i)
                Next
                ' With all three points inside, the triangle is copied as it is, with nPts 3 and
                ' no closing copy.
                nPts = 3
                Return True
            Else
                If Not abInside(0) And abInside(1) And abInside(2) Then
                    '0 outside, 1 inside, 2 inside
                    Return GetIntersectPointsOnlyPointZeroOutsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf abInside(0) And Not abInside(1) And abInside(2) Then
                    '0 inside, 1 outside, 2 inside
                    Return GetIntersectPointsOnlyPointOneOutsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf abInside(0) And abInside(1) And Not abInside(2) Then
                    '0 inside, 1 inside, 2 outside
                    Return GetIntersectPointsOnlyPointTwoOutsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf Not abInside(0) And Not abInside(1) And abInside(2) Then
                    '0 outside, 1 outside, 2 inside
                    Return GetIntersectPointsOnlyPointTwoInsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf Not abInside(0) And abInside(1) And Not abInside(2) Then
                    '0 outside, 1 inside, 2 outside
                    Return GetIntersectPointsOnlyPointOneInsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf abInside(0) And Not abInside(1) And Not abInside(2) Then
                    '0 inside, 1 outside, 2 outside
                    Return GetIntersectPointsOnlyPointZeroInsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                ElseIf Not abInside(0) And Not abInside(1) And Not abInside(2) Then
                    '0 outside, 1 outside, 2 outside
                    Return GetIntersectPointsNoPointsInsideChartArea(afAreaX, aFAreaY, afX, afY, _
                        afIX, afIY, nPts)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Clipped drawing path used by Draw. It builds the pane rectangle from GetScaleInfo:
        ''' corner 0 at the origin, corner 1 offset by the width, corner 2 by width and height,
        ''' corner 3 by the height. It then computes the clipped outline of the triangle, whose
        ''' point 0 is the reference point and whose points 1 and 2 are the base corners, and fills
        ''' it with the signal's colours. Nothing is drawn when no outline is found. The outline
        ''' buffers hold ten points.
        ''' </summary>
        Private Sub DrawClipTriangle(ByVal nArea As enuPCDChartZone, ByVal afX() As Single, ByVal afY() As Single, ByVal fLinecolor As Long, ByVal fFillColor As Long)
            Dim fGridWidth As Single, fGridHeight As Single
            Dim afPointsX(10 - 1) As Single, afPointsY(10 - 1) As Single, nPoints As Integer
            Dim fX(4 - 1) As Single, fY(4 - 1) As Single
            'Get area dimensions
            moPicture.GetScaleInfo(nArea, False, fX(0), fY(0), fGridWidth, fGridHeight)

            fX(1) = fX(0) + fGridWidth
            fY(1) = fY(0)
            fX(2) = fX(0) + fGridWidth
            fY(2) = fY(0) + fGridHeight
            fX(3) = fX(0)
            fY(3) = fY(0) + fGridHeight

            If GetIntersectPointsBetweenTriangleAndChartBorder(fX, fY, afX, afY, _
                afPointsX, afPointsY, nPoints) Then

                ' The count passed tells Polygon how many of the ten slots hold the outline.
                moPicture.Polygon(afPointsX, afPointsY, nPoints, _
                    GetLineColor(mtSettings.nSignal), GetFillColor(mtSettings.nSignal))
            End If

        End Sub

        ''' <summary>
        ''' Perpendicular distance from (x, y) to the infinite line through (x0, y0) and (x1, y1),
        ''' or to that point when both ends coincide. For (0,5) and the line through (0,0) and
        ''' (10,0), the result is 50 / 10 = 5.
        ''' </summary>
        Private Function DistPointToLine(x As Single, y As Single, _
                x0 As Single, y0 As Single, x1 As Single, y1 As Single) As Single
            If x1 = x0 And y1 = y0 Then
                DistPointToLine = Math.Abs(Math.Sqrt((x1 - x) * (x1 - x) + (y1 - y) * (y1 - y)))
            Else
                DistPointToLine = Math.Abs((((y0 - y1) * x) + ((x1 - x0) * y) + (x0 * y1 - x1 * y0)) / _
                    Math.Sqrt(((x1 - x0) * (x1 - x0)) + ((y1 - y0) * (y1 - y0))))
            End If
        End Function

        '---------------------------------------------------------------------------
        '   Draw the signal on bitmap
        '---------------------------------------------------------------------------
        Public Overrides Sub Draw(fOri_X As Single, fOri_Y As Single, fWidth As Single, _
            fHeight As Single, nStartRec As Integer, nEndRec As Integer)
            ' Order of work: cache the viewport, refresh the device corners unless dragging, and
            ' draw the stops first. Then save the picture's draw mode, clip flag and line style,
            ' draw the vertical line and the triangle, draw the handles if selected, and restore.
            ' A True result from moPicture.Clip sends the triangle through DrawClipTriangle; False
            ' draws the full triangle directly.
            Dim DrawOld As enuPCDDrawMode, DrawOldMode As enuPCDDrawMode
            Dim DrawOldLineStyle As enuLineStyle
            Dim nColor As Integer
            Dim bclip As Boolean

            Dim afPointsX(4 - 1) As Single, afPointsY(4 - 1) As Single

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            'Calculate the position coordinates
            If Not mbMouseIn Then CalcDeviceCoords()

            'draw the stops for this signal
            If mcolStops.Count > 0 Then
                'determine if this stop information needs to be updated or not.
                If mbMouseIn Then RunStops()

                DrawStops(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
            End If

            DrawOld = moPicture.DrawMode
            bclip = moPicture.UseClip
            DrawOldLineStyle = moPicture.LineStyle

            moPicture.DrawScale = 0 'Draw on the DP scale
            moPicture.LineStyle = enuLineStyle.enuSolidLine

            ' Drawing the same shape twice with a NotXOR pen restores the pixels, which lets a
            ' drag erase the previous frame. A copy pen is used otherwise.
            DrawOldMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuNotXORPen, enuPCDDrawMode.enuCopyPen), enuPCDDrawMode)

            moPicture.DrawMode = DrawOldMode

            ' Clipping is on unless the persisted bNoClip flag is set.
            moPicture.UseClip = Not mtSettings.bNoClip

            moPicture.LineWidth = 1

            'draw the vertical line through the triangle's up point
            If mcolStops.Count > 0 Then moPicture.Line(0, mfDevX1, fOri_Y, mfDevX1, fOri_Y + fHeight, 0, _
                GetVerticalLineColor(mtSettings.nSignal))

            ' Box size handed to Clip: the base width comes from the two base corners, and the
            ' height from the reference point to the base.
            Dim fViewWidth As Single = mfDevX3 - mfDevX2
            Dim fViewHeight As Single = Math.Abs(mfDevY2 - mfDevY1)

            ' -1 means no press has chosen a pane yet.
            If mPlotArea = -1 Then mPlotArea = enuPCDChartZone.enuPCDChartTopPane

            Dim bClippedArea As Boolean
            With mPlotArea
                Dim fAreaX As Single, fAreaY As Single, fAreaWidth As Single, fAreaHeight As Single
                moPicture.GetScaleInfo(mPlotArea, False, fAreaX, fAreaY, fAreaWidth, fAreaHeight)

                ' The offsets place the box relative to the reference point. Horizontally the
                ' offset is half the width to the left; vertically it is 0 when SigSign is
                ' positive and minus the height otherwise.
                If SigSign(mtSettings.nSignal) > 0 Then
                    bClippedArea = moPicture.Clip(mPlotArea, mfX1, mfY1, fViewWidth, fViewHeight, -fViewWidth / 2, 0)
                Else
                    bClippedArea = moPicture.Clip(mPlotArea, mfX1, mfY1, fViewWidth, fViewHeight, -fViewWidth / 2, -fViewHeight)
                End If
            End With
            ' Unclipped path: an outline enlarged by one unit is drawn first, then the filled
            ' triangle on top of it.
            If Not bClippedArea Then
                'Enlarge the triangle a little so that the lines do not cover when drawing
                'with the logic notXorPen.
                afPointsX(0) = mfDevX1
                afPointsX(1) = mfDevX2 - 1
                afPointsX(2) = mfDevX3 + 1
                afPointsX(3) = afPointsX(0)

                ' The Y offsets flip with SigSign because CalcDeviceCoords places the base on
                ' opposite sides of the reference point for the two orientations.
                If SigSign(mtSettings.nSignal) > 0 Then
                    afPointsY(0) = mfDevY1 - 1
                    afPointsY(1) = mfDevY2 + 1
                    afPointsY(2) = mfDevY3 + 1
                    afPointsY(3) = afPointsY(0)
                Else
                    afPointsY(0) = mfDevY1 + 1
                    afPointsY(1) = mfDevY2 - 1
                    afPointsY(2) = mfDevY3 - 1
                    afPointsY(3) = afPointsY(0)
                End If
                ' Buy and sell triangles get a white outer outline; liquidation signals reuse
                ' their line colour.
                If mtSettings.nSignal = enuSignals.enuBuySignal Or mtSettings.nSignal = enuSignals.enuSellSignal Then
                    nColor = &HFFFFFF
                Else
                    nColor = GetLineColor(mtSettings.nSignal)
                End If

                ' Four points, the last repeating the first, so the outline is closed.
                moPicture.PolyLine(afPointsX, afPointsY, 4, nColor)

                afPointsX(0) = mfDevX1
                afPointsX(1) = mfDevX2
                afPointsX(2) = mfDevX3
                afPointsX(3) = afPointsX(0)

                afPointsY(0) = mfDevY1
                afPointsY(1) = mfDevY2
                afPointsY(2) = mfDevY3
                afPointsY(3) = afPointsY(0)

                moPicture.Polygon(afPointsX, afPointsY, 4, GetLineColor(mtSettings.nSignal), GetFillColor(mtSettings.nSignal))
            Else
                afPointsX(0) = mfDevX1
                afPointsX(1) = mfDevX2
                afPointsX(2) = mfDevX3
                afPointsX(3) = afPointsX(0)

                afPointsY(0) = mfDevY1
                afPointsY(1) = mfDevY2
                afPointsY(2) = mfDevY3
                afPointsY(3) = afPointsY(0)

                DrawClipTriangle(mPlotArea, afPointsX, afPointsY, GetLineColor(mtSettings.nSignal), GetFillColor(mtSettings.nSignal))
            End If
            ' Handles are drawn last so they sit above the triangle.
            If mbSelected Then DrawSelection()

            moPicture.DrawScale = 0
            moPicture.DrawMode = DrawOld
            moPicture.UseClip = bclip

            moPicture.LineStyle = DrawOldLineStyle
        End Sub

        ''' <summary>
        ''' Caches the viewport, then acts only for presses in the top pane; elsewhere it resets
        ''' mPlotArea to the top pane and returns False. A press during an unfinished drag completes
        ''' that drag through MouseUp first. The press is hit-tested with handles, and when nothing
        ''' is hit it is offered to each child graph; the first child that accepts it counts as
        ''' select-all. A left press starts a drag, and on an unplaced signal it also places the
        ''' signal. Selection is then updated, and the result reports whether anything was hit.
        ''' </summary>
        Public Overrides Function MouseDown(ByVal nButton As CallaRo.enuMouseButtons, ByVal Shift As CallaRo.enuKeyMasks, ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
            Dim bRetVal As Boolean
            Dim nSelect As enuSelect
            Dim oGraph As IOTGraph
            mfOri_X = fOri_X : mfOri_Y = fOri_Y
            mfWidth = fWidth : mfHeight = fHeight

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function

            mPlotArea = GetChartArea(x, y, False)
            ' Presses outside the top pane are not handled here; mPlotArea is reset so Draw keeps
            ' using the top pane.
            If Not mPlotArea = enuPCDChartZone.enuPCDChartTopPane Then
                mPlotArea = enuPCDChartZone.enuPCDChartTopPane
                Exit Function
            End If

            If mbMouseIn Then
                ' Finishing the open drag first applies its rounding and its change report before
                ' the new press is processed.
                MouseUp(nButton, Shift, x, y, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            nSelect = DoSelection(x, y, fOri_X, fOri_Y, fWidth, fHeight, True)
            If nSelect = enuSelect.enuSelectNone Then
                For Each oGraph In mcolGraphs.Values
                    If oGraph.MouseDown(nButton, Shift, x, y, fOri_X, fOri_Y, fWidth, fHeight) Then
                        nSelect = enuSelect.enuSelectAll
                        Exit For
                    End If
                Next
            End If

            ' Only the left button starts a drag or places the signal; other buttons just update
            ' the selection.
            If (nButton And enuMouseButtons.enuLeftButton) <> 0 Then
                mfX1Orig = mfX1
                mfY1Orig = mfY1
                mfWidthOrig = mtSettings.fWidth

                mnSelect = nSelect
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)
                mfX = moPicture.XDevToUser(x, mlScale) 'stores the coordinates of the point that is being dragged
                mfY = moPicture.YDevToUser(y, mlScale) 'with the mouse cursor

                'if the signal is selected for the first time then the reference
                'point has to be inside the first area, otherwise it is not drawn
                If Not mbRealSignal Then
                    ' A first press on an unplaced signal puts the reference point at the press
                    ' position. It sets the default width to six device units expressed in user X
                    ' units, with a floor of 1; if six units span 0.4 in X, the width becomes 1.
                    mbRealSignal = True

                    mfX1 = mfX
                    mfY1 = mfY

                    'Default size of the triangle (when inserted)
                    mtSettings.fWidth = _
                        moPicture.XDevToUser(6, mlScale) - moPicture.XDevToUser(0, mlScale)
                    'Range is analog to range of delta in drawing of signals
                    If mtSettings.fWidth < 1 Then mtSettings.fWidth = 1
                End If

                ' Rebuilds the device corners from the user coordinates, which may be new, before
                ' the drag starts.
                CalcDeviceCoords()
            End If

            bRetVal = (nSelect <> enuSelect.enuSelectNone)
            ' Assigning Selected redraws the handles when the state flips.
            Selected = (nSelect <> enuSelect.enuSelectNone)

            MouseDown = bRetVal
        End Function

        ''' <summary>
        ''' Acts only while a drag is in progress, and returns True then. The mouse position is
        ''' converted to user coordinates through the picture's price magnet, then the selected part
        ''' is updated. Point 1 changes the height, a base corner changes the width, and All
        ''' translates the shape. For reshaping, the device corners are edited directly and mirrored
        ''' back with CalcUserCoords. For a translation, the user coordinates are edited and the
        ''' corners rebuilt with CalcDeviceCoords.
        ''' </summary>
        Public Overrides Function MouseMove(ByVal Button As CallaRo.enuMouseButtons, ByVal Shift As CallaRo.enuKeyMasks, ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
            Dim bRetVal As Boolean
            Dim fPriceX, fPriceY As Single
            Dim fLen, fNewLen As Single

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function

            If mbMouseIn Then

                bRetVal = True

                'convert screen coords to price graph coords.
                moPicture.PointDevToUser(x, y, _
                    fPriceX, fPriceY, _
                    moPicture.PriceMagnet, mlScale)

                Select Case mnSelect
                    Case enuSelect.enuSelectPoint1
                        'modifies only the height of the triangle
                        'does not change the point of the triangle on the axis x
                        If SigSign(mtSettings.nSignal) < 0 Then
                            'if this coordinate is within six pixels of the point 2, it is forced
                            'to be six pixels away from it to ensure that it is not overlapped
                            If y < mfDevY2 + BOX_DIM * 2 Then y = mfDevY2 + BOX_DIM * 2
                        Else
                            'if this coordinate is within six pixels of the point 2, it is forced
                            'to be six pixels away from it to ensure that it is not overlapped,
                            'it is also converted to the coordinate price units
                            If y > mfDevY2 - BOX_DIM * 2 Then
                                y = mfDevY2 - BOX_DIM * 2
                                moPicture.PointDevToUser(x, y, _
                                fPriceX, fPriceY, moPicture.PriceMagnet, mlScale)
                            End If
                        End If

                        ' Height in device units measured from the base. The base width follows as
                        ' height / SIG_RATIO, with a minimum of 2*BOX_DIM. Example: a height of 24
                        ' gives a base of 20, with the corners 10 on either side of the reference
                        ' X.
                        fLen = Math.Abs(mfDevY2 - y)
                        fNewLen = fLen / SIG_RATIO

                        If fNewLen < 2 * BOX_DIM Then fNewLen = 2 * BOX_DIM

                        mfDevY1 = y

                        mfDevX2 = mfDevX1 - fNewLen / 2
                        mfDevX3 = mfDevX1 + fNewLen / 2

                        mfY1 = fPriceY

                        CalcUserCoords()
                    Case enuSelect.enuSelectPoint2
                        ' If the point is dragged until crossing the base line,
                        ' then the signal is initialized and it is set to be vertical down the reference
                        ' point, the user should drag it again to modify its shape
                        If x > mfDevX1 - BOX_DIM Then
                            ' Clamps corner 2 to at least BOX_DIM left of the reference X and
                            ' recomputes the price position for the clamped point.
                            x = mfDevX1 - BOX_DIM
                            moPicture.PointDevToUser(x, y, _
                                fPriceX, fPriceY, moPicture.PriceMagnet, mlScale)
                        End If
                        'modifies the base and the height of the triangle, keeping x1 and the height ratio
                        'the height ratio is the height of either side
                        fLen = Math.Abs(mfDevX3 - x)
                        ' The new base length is the distance to the fixed corner 3, and the
                        ' height is that length times SIG_RATIO. Example: with corner 3 at 110 and
                        ' corner 2 dragged to 90, the length is 20 and the height 24. The
                        ' reference X becomes 100, and the reference Y sits 24 units from the base
                        ' on the side set by SigSign.
                        fNewLen = fLen * SIG_RATIO

                        ' The minimum is applied after the height was derived, so it affects only
                        ' where the reference X is placed.
                        If fLen < 2 * BOX_DIM Then fLen = 2 * BOX_DIM

                        mfDevX2 = x

                        mfDevX1 = mfDevX2 + fLen / 2 'keeps x1

                        ' mfDevY2 is not changed by this drag, so the base stays where it was
                        ' vertically.
                        mfDevY1 = mfDevY2 - SigSign(mtSettings.nSignal) * fNewLen
                        CalcUserCoords()
                    Case enuSelect.enuSelectPoint3
                        ' If the point is dragged until crossing the base line,
                        ' then the signal is initialized and it is set to be vertical down the reference
                        ' point, the user should drag it again to modify its shape
                        If x < mfDevX1 + BOX_DIM Then
                            ' Clamps corner 3 to at least BOX_DIM right of the reference X and
                            ' recomputes the price position for the clamped point.
                            x = mfDevX1 + BOX_DIM
                            moPicture.PointDevToUser(x, y, _
                                fPriceX, fPriceY, moPicture.PriceMagnet, mlScale)
                        End If
                        'modifies the base and the height of the triangle, keeping x1 and the height ratio
                        'the height ratio is the height of either side
                        fLen = Math.Abs(x - mfDevX2)
                        ' Same calculation as for corner 2, measured from the fixed corner 2. With
                        ' corner 2 at 90 and corner 3 dragged to 110, the length is 20, the height
                        ' 24, and the reference X 100.
                        fNewLen = fLen * SIG_RATIO

                        If fLen < 2 * BOX_DIM Then fLen = 2 * BOX_DIM

                        mfDevX3 = x

                        mfDevX1 = mfDevX3 - fLen / 2 'keeps x1
                        mfDevY1 = mfDevY3 - SigSign(mtSettings.nSignal) * fNewLen
                        CalcUserCoords()
                    Case enuSelect.enuSelectAll 'move the signal without changing its shape
                        ' Translates by the change in user position since the last event, then
                        ' rebuilds the shape from the user coordinates.
                        mfX1 += ((fPriceX - mfX))
                        mfY1 += ((fPriceY - mfY))
                        CalcDeviceCoords()
                End Select

                mfX = fPriceX 'stores the new position of the point that was moved
                mfY = fPriceY '

            End If

            'return 'true' if the signal is being modified
            MouseMove = bRetVal
        End Function

        ''' <summary>
        ''' Ends a drag. X1 and the width are rounded to whole user units, the selected part is
        ''' cleared, and GraphChange is reported only if the values differ from the MouseDown
        ''' snapshot. Example: an X1 moved from 100 to 100.4 rounds back to 100, so with the price
        ''' and width unchanged nothing is reported. Math.Round rounds halves to even, so 100.5 also
        ''' becomes 100. Returns False when no drag was in progress.
        ''' </summary>
        Public Overrides Function MouseUp(ByVal Button As CallaRo.enuMouseButtons, ByVal Shift As CallaRo.enuKeyMasks, ByVal x As Single, ByVal _
        y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function

            'if the signal is not in edit mode, then exit
            If Not mbMouseIn Then Exit Function

            'make sure the value is rounded
            mfX1 = Math.Round(mfX1)
            mtSettings.fWidth = Math.Round(mtSettings.fWidth)

            mnSelect = enuSelect.enuSelectNone

            If mfX1Orig <> mfX1 Or mfY1Orig <> mfY1 Or mfWidthOrig <> mtSettings.fWidth Then moPicture.GraphChange(Me)
            mbMouseIn = False

            MouseUp = True
        End Function

        ''' <summary>
        ''' Edits copies of both tables in a modal dialog. On OK, the copies and their DataSet
        ''' replace the current ones, and the stops are rebuilt and rerun only if GetChanges reports
        ''' edits in either table. On cancel, the copies are disposed. The picture is refreshed in
        ''' both cases.
        ''' </summary>
        Public Overrides Function DoSettings(ByVal varParent As Object) As Boolean
            Dim dlg As frmSignalWithStopsSettings
            Dim dtStops As DataTable = mdtStops.Copy
            Dim dtParameters As DataTable = mdtParameters.Copy
            Dim ds As DataSet = CADOConnection.ConnectTables( _
               "Parameters", dtStops, "Stop", dtParameters, "Stop")

            'Run the settings dialog
            dlg = New frmSignalWithStopsSettings
            dlg.Initialize(Me, moPicture, CBlockStops.enumExitExecution.enuStopMarket, enuCalculationType.enuRealTime, dtStops, dtParameters, ds)
            Dim DialogRes As DialogResult = dlg.ShowDialog()
            dlg.Dispose()

            If DialogRes = DialogResult.OK Then
                'Replace old data with new data
                mdtStops = dtStops
                mdtParameters = dtParameters
                mdsData = ds

                'Update the strategies and rerun the strategy
                If dtStops.GetChanges() IsNot Nothing Or _
                   dtParameters.GetChanges() IsNot Nothing Then

                    ' False because the dialog's DataSet already relates the copied tables.
                    InitStops(False)
                    RunStops()

                    moPicture.GraphChange(Me)
                End If
            Else
                dtStops.Dispose()
                dtParameters.Dispose()
                ds.Dispose()
            End If

            moPicture.Refresh()
        End Function

        '---------------------------------------------------------------------------
        '   Check if the signal date is out of range and must be deleted
        '---------------------------------------------------------------------------
        Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, _
            ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, _
            ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
            ' Returns True when the stored date falls outside dMinX to dMaxX, or when the stored
            ' periodicity equals either of the two listed values or the compression is not
            ' positive. It also returns True when the position, converted in the signal's own
            ' stored timeframe, falls outside fX1 to fX2, or the price falls outside fY1 to fY2.
            ' Otherwise it returns the default False.
            Dim fX As Single
            With mtSettings
                'Date is out range, graph must be deleted
                If DateTime.Compare(.dX1, dMinX) < 0 Or DateTime.Compare(.dX1, dMaxX) > 0 Then
                    Return True
                End If

                'Period and Compression changed, the graph must be deleted 
                If .nPeriodicity = -100 Or .nPeriodicity = 255 Or _
                    .nCompression <= 0 Then
                    Return True
                End If

                'make sure the signal is not truncated when switching timeframes
                fX = oDP.ConvertDateToTBO(.dX1, .nPeriodicity, .nCompression)

                'Value is out range, signal must be deleted 
                If fX < fX1 Or fX > fX2 Or .fY1 < fY1 Or .fY1 > fY2 Then
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' Takes the tables and DataSet supplied by a caller, then rebuilds and reruns the stops
        ''' without reconnecting the tables. dsData must therefore already relate the tables under
        ''' the name Parameters, or InitStop finds no parameter rows.
        ''' </summary>
        Friend Sub SetStopsData(ByVal dtStops As DataTable, ByVal dtParameters As DataTable, _
                                ByVal dsData As DataSet)
            'Replace old data with new data
            mdtStops = dtStops
            mdtParameters = dtParameters
            mdsData = dsData

            'Update the strategies and rerun the strategy
            InitStops(False)
            RunStops()
        End Sub

        '===========================================================================
        '   Change default settings
        '===========================================================================
        Private Sub SetDefaultSettings(ByVal abySettings() As Byte)
            ' Only the stop tables are kept from the default blob. The signal fields are read into
            ' a local and dropped, and a blob of another graph type leaves the tables untouched.
            Dim nType As enuGraphType
            Dim tDefSettings As TypeSignalSettings
            'Read type and settings
            LoadSettings(abySettings, nType, tDefSettings, mdtStops, mdtParameters)
        End Sub

        ' Serializers
        Private Function LoadSettings(ByVal abySettings() As Byte, _
                              ByRef nType As enuGraphType, _
                              ByRef tSettings As TypeSignalSettings, _
                              ByRef dtStops As DataTable, _
                              ByRef dtParameters As DataTable) As Boolean

            ' Reads the layout in this order: a 32-bit length header, which is skipped, a
            ' graph-type byte, the TypeSignalSettings fields, then the stops and parameters
            ' tables. Version 1 data gets the EntryCalcOption column added. Closing the reader in
            ' Finally also closes the memory stream, and an exception from a malformed blob
            ' reaches the caller after that.
            Dim oStream As New IO.MemoryStream(abySettings)
            Dim oReader As New IO.BinaryReader(oStream)
            Dim oStopsRow As DataRow

            Try
                ' Length header written by SaveSettings; the stream already spans the whole array,
                ' so the value is not needed here.
                oReader.ReadInt32()

                ' The type byte is checked before anything else is read, so a blob for a different
                ' graph leaves tSettings and the tables untouched.
                nType = CType(oReader.ReadByte, enuGraphType)

                If nType <> enuGraphType.enuGraphSignalWithStops Then Return False

                'Load the signal settings
                tSettings.FromBinary(oReader)

                LoadStops(oReader, dtStops, dtParameters)

                'if loading settings from version one, add the new "EntryCalcOption" column to the dtStops
                'and set the value to ATO_NEXT_BAR_OPEN_PRICE (what the original version used)
                If tSettings.nVersion = VERSION_1 Then
                    ' The column is added only when absent, so the upgrade can run on a table that
                    ' already has it.
                    If Not dtStops.Columns.Contains("EntryCalcOption") Then
                        'ADD THE COLUMN
                        dtStops.Columns.Add(New DataColumn("EntryCalcOption", GetType(Int32)))

                        'ASSIGN THE OLD DEFAULT VALUE FOR EACH ROW
                        For Each oStopsRow In dtStops.Rows
                            oStopsRow("EntryCalcOption") = INorriVo.enuEntryCalcOptions.ATO_NEXT_BAR_OPEN_PRICE
                        Next oStopsRow
                    End If
                End If

                Return True
            Finally
                oReader.Close()
            End Try
        End Function

        ''' <summary>
        ''' Writes a zero placeholder, the type byte, the settings with their version set to
        ''' CURRENT_VERSION, and both tables, then returns to offset 0 and overwrites the
        ''' placeholder with the total length. tSettings is a copy of the structure, so setting its
        ''' version does not change mtSettings. Returns Nothing for an empty signal.
        ''' </summary>
        Private Function SaveSettings(ByVal tSettings As TypeSignalSettings, ByVal dtStops As DataTable, ByVal dtParameters As DataTable) As Byte()
            If IsEmpty() Then Exit Function

            Dim oStream As New IO.MemoryStream()
            Dim oWriter As New IO.BinaryWriter(oStream)

            Try
                ' Save the type of settings
                oWriter.Write(0) 'Size of the settings
                oWriter.Write(CByte(enuGraphType.enuGraphSignalWithStops))

                tSettings.nVersion = CURRENT_VERSION
                tSettings.ToBinary(oWriter)

                SaveStops(oWriter, dtStops, dtParameters)

                oStream.Position = 0
                ' A UInt32 and the Int32 placeholder are both four bytes, so the overwrite does
                ' not shift the data behind it.
                oWriter.Write(Convert.ToUInt32(oStream.Length))

                ' GetBuffer returns the stream's internal array, which can be longer than Length;
                ' the header at offset 0 records the meaningful size.
                Return oStream.GetBuffer
            Finally
                oWriter.Close()
            End Try
        End Function

        ''' <summary>
        ''' Whole-structure assignment, which copies every field.
        ''' </summary>
        Private Sub ConvertSettings(ByRef tSrcSettings As TypeSignalSettings, ByRef tDstSettings As TypeSignalSettings)
            tDstSettings = tSrcSettings
        End Sub

        ''' <summary>
        ''' Draws square handles of side 2*BOX_DIM centred on the reference point and on both base
        ''' corners, in a colour chosen to contrast with the background. The picture's draw mode,
        ''' line style and width are restored afterwards. During a drag the NotXOR pen lets a second
        ''' call erase the handles.
        ''' </summary>
        Private Sub DrawSelection()
            Dim oldDrawMode As enuPCDDrawMode, oldLineStyle As enuLineStyle
            Dim oldLineWidth As Short
            Dim Color As Integer

            oldDrawMode = moPicture.DrawMode
            oldLineStyle = moPicture.LineStyle
            oldLineWidth = moPicture.LineWidth
            moPicture.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuNotXORPen, enuPCDDrawMode.enuCopyPen), enuPCDDrawMode)
            moPicture.LineStyle = enuLineStyle.enuSolidLine
            moPicture.LineWidth = 1

            ' this color must be noticeable in the interior and edge of the signal
            Color = HighLightColor(moPicture.BackColor)
            moPicture.ForeColor = Color

            moPicture.DrawScale = 0

            'Draw the boxes for the reference point and THE two base corners
            ' The box is 6 x 6 pixels, centered on the points being drawn
            moPicture.Line(22, mfDevX1 - BOX_DIM, mfDevY1 - BOX_DIM, mfDevX1 + BOX_DIM, mfDevY1 + BOX_DIM, 0, Color)
            moPicture.Line(22, mfDevX2 - BOX_DIM, mfDevY2 - BOX_DIM, mfDevX2 + BOX_DIM, mfDevY2 + BOX_DIM, 0, Color)
            moPicture.Line(22, mfDevX3 - BOX_DIM, mfDevY3 - BOX_DIM, mfDevX3 + BOX_DIM, mfDevY3 + BOX_DIM, 0, Color)

            'return old values
            moPicture.LineStyle = oldLineStyle
            moPicture.LineWidth = oldLineWidth
            moPicture.DrawMode = oldDrawMode
        End Sub

        ''' <summary>
        ''' An unplaced signal always reports select-all. Otherwise the device corners are refreshed
        ''' first. When bBoxes is True the handles are tested in the order point 1, 2, 3; then the
        ''' three edges are tested with a tolerance of 4, and then the interior. Example: a press at
        ''' (102, 50) with the reference point at (100, 52) is within BOX_DIM on both axes and
        ''' returns enuSelectPoint1.
        ''' </summary>
        Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal bBoxes As Boolean) As enuSelect
            Dim nSelect As enuSelect

            nSelect = enuSelect.enuSelectNone

            ' Selection of a signal that has not been used before
            If Not mbRealSignal Then
                nSelect = enuSelect.enuSelectAll
                DoSelection = nSelect
                Exit Function
            End If

            ' Calculate the new position device coordinates
            CalcDeviceCoords()
            'Signal itself
            If bBoxes And _
                (System.Math.Abs(x - mfDevX1) <= BOX_DIM) And _
                (System.Math.Abs(y - mfDevY1) <= BOX_DIM) Then

                nSelect = enuSelect.enuSelectPoint1
            ElseIf bBoxes And _
               (System.Math.Abs(x - mfDevX2) <= BOX_DIM) And _
               (System.Math.Abs(y - mfDevY2) <= BOX_DIM) Then

                nSelect = enuSelect.enuSelectPoint2
            ElseIf bBoxes And _
               (System.Math.Abs(x - mfDevX3) <= BOX_DIM) And _
               (System.Math.Abs(y - mfDevY3) <= BOX_DIM) Then

                nSelect = enuSelect.enuSelectPoint3

            ElseIf PointOnSegment(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, 4) Or _
            PointOnSegment(x, y, mfDevX2, mfDevY2, mfDevX3, mfDevY3, 4) Or _
            PointOnSegment(x, y, mfDevX3, mfDevY3, mfDevX1, mfDevY1, 4) Or _
            PointInsideTriangle(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, mfDevX3, mfDevY3) Then
                nSelect = enuSelect.enuSelectAll
            End If

            DoSelection = nSelect
        End Function

        ' Get fill color for the signal.
        Private Function GetFillColor(ByVal nSignal As enuSignals) As Integer
            ' Buy fills are opaque green, sell fills use the palette red forced opaque, and
            ' liquidation fills are white; any other signal value returns 0.
            Dim Color As Integer

            Select Case nSignal
                Case enuSignals.enuBuySignal
                    Color = RGB(0, 192, 0) Or &HFF000000  ' green color

                Case enuSignals.enuSellSignal
                    Color = moPicture.Palette(enuPCDPalette.enuPCDPaletteRed) Or &HFF000000  ' red color

                Case enuSignals.enuFullLongLiquidation, enuSignals.enuFullShortLiquidation
                    Color = Drawing.Color.White.ToArgb
            End Select

            Return Color
        End Function

        ' Get line color for the triangle signal.
        Private Function GetLineColor(ByVal nSignal As enuSignals) As Integer
            ' Buy and sell outlines invert the RGB bits of the palette's light gray while keeping
            ' its alpha, so a palette value of &HFFC0C0C0 becomes &HFF3F3F3F. Liquidation outlines
            ' use the palette green or red, forced opaque. Other signals return 0.
            Dim Color As Integer

            Dim nAlpha, nColor As Integer

            Select Case nSignal
                Case enuSignals.enuBuySignal, enuSignals.enuSellSignal
                    'Complementary color of the light gray palette color, keeping its alpha
                    nAlpha = moPicture.Palette(enuPCDPalette.enuPCDPaletteLightGray) And &HFF000000
                    nColor = moPicture.Palette(enuPCDPalette.enuPCDPaletteLightGray) And &HFFFFFF
                    nColor = (Not nColor And &HFFFFFF) Or nAlpha
                    Color = nColor

                Case enuSignals.enuFullLongLiquidation
                    Color = moPicture.Palette(enuPCDPalette.enuPCDPaletteGreen) Or &HFF000000  ' green color
                Case enuSignals.enuFullShortLiquidation
                    Color = moPicture.Palette(enuPCDPalette.enuPCDPaletteRed) Or &HFF000000  ' red color
            End Select

            Return Color
        End Function

        ''' <summary>
        ''' Long-side signals (buy and full long liquidation) get green, and short-side signals get
        ''' the palette red. No alpha bits are OR-ed in here, unlike in GetFillColor.
        ''' </summary>
        Private Function GetVerticalLineColor(ByVal nSignal As enuSignals) As Integer
            Dim Color As Integer

            Select Case nSignal
                Case enuSignals.enuBuySignal, enuSignals.enuFullLongLiquidation
                    Color = RGB(0, 192, 0) ' green color
                Case enuSignals.enuSellSignal, enuSignals.enuFullShortLiquidation
                    Color = moPicture.Palette(enuPCDPalette.enuPCDPaletteRed) ' red color
            End Select

            Return Color
        End Function

        ''' <summary>
        ''' Needs a nonzero width, X1 and Y1; otherwise the previous corners are kept. The reference
        ''' point is converted directly. The base width is the difference of two conversions, so it
        ''' is a length rather than a position, and the height is that width times SIG_RATIO.
        ''' Example: a width mapping to 10 device units puts the corners 5 on either side of X1 and
        ''' the base 12 units from Y1, on the side given by SigSign.
        ''' </summary>
        Private Sub CalcDeviceCoords()

            ' check requirements
            If mtSettings.fWidth = 0 Then
                Exit Sub
            ElseIf mfX1 = 0 Then
                Exit Sub
            ElseIf mfY1 = 0 Then
                Exit Sub
            End If

            mfDevX1 = moPicture.XUserToDev(mfX1, mlScale)
            mfDevY1 = moPicture.YUserToDev(mfY1, mlScale)

            Dim fLen1, fLen2 As Single
            fLen1 = moPicture.XUserToDev(mtSettings.fWidth, mlScale) - moPicture.XUserToDev(0, mlScale)
            fLen2 = fLen1 * SIG_RATIO

            mfDevX2 = mfDevX1 - fLen1 / 2
            mfDevX3 = mfDevX1 + fLen1 / 2
            mfDevY2 = mfDevY1 + SigSign(mtSettings.nSignal) * fLen2
            mfDevY3 = mfDevY2
        End Sub

        ''' <summary>
        ''' Inverse of CalcDeviceCoords for the reference point and the width; it needs nonzero
        ''' device X1 and Y1. The height is not stored: CalcDeviceCoords rebuilds it from the width.
        ''' A height change made by dragging point 1 therefore survives only through the width it
        ''' implied.
        ''' </summary>
        Private Sub CalcUserCoords()
            ' check requirements
            If mfDevX1 = 0 Then
                Exit Sub
            ElseIf mfDevY1 = 0 Then
                Exit Sub
            End If

            mfX1 = moPicture.XDevToUser(mfDevX1, mlScale)
            mfY1 = moPicture.YDevToUser(mfDevY1, mlScale)

            mtSettings.fWidth = System.Math.Abs(moPicture.XDevToUser(mfDevX3, mlScale) - moPicture.XDevToUser(mfDevX2, mlScale))
        End Sub

        ''' <summary>
        ''' Returns +1 for buy and full long liquidation and -1 for every other signal. It sets the
        ''' side of the reference point on which the base lies and flips the clip offsets.
        ''' </summary>
        Private Function SigSign(ByVal nSignal As enuSignals) As Single
            SigSign = IIf(nSignal = enuSignals.enuBuySignal Or nSignal = enuSignals.enuFullLongLiquidation, 1, -1)
        End Function

        ''' <summary>
        ''' Converts in the data provider's current periodicity and compression, unlike IsOutdated,
        ''' which uses the signal's stored ones.
        ''' </summary>
        Private Function ConvertDateToTBO(dDate As Date) As Single
            Return moDP.ConvertDateToTBO(dDate, moDP.Periodicity, moDP.Compression)
        End Function
        ''' <summary>
        ''' CInt rounds to the nearest integer with halves to even, so 10.5 converts to 10 and 11.5
        ''' to 12.
        ''' </summary>
        Private Function ConvertTBOToDate(fTBO As Single) As Date
            Return moDP.ConvertTBOToDate(CInt(fTBO), moDP.Periodicity, moDP.Compression)
        End Function
        ''' <summary>
        ''' Keeps the low 24 bits and pushes each 8-bit channel to the opposite extreme: below 128
        ''' becomes 255, otherwise 0. A pure black result is avoided by setting lBlue to 255, and
        ''' pure white by lowering lRed to 64. The result packs the channels in reverse byte order
        ''' from the input, placing the byte read from bits 16-23 in bits 0-7, and is forced opaque.
        ''' Example: an input of 0 gives &amp;HFFFFFF40.
        ''' </summary>
        Private Function HighLightColor(ByVal lColor As Integer) As Integer

            ' Colors white and black are used... only shades of red, green and blue.
            lColor = lColor And 16777215

            Dim lRed As Integer, lGreen As Integer, lBlue As Integer

            lRed = (lColor \ 65536) Mod 256
            lGreen = (lColor \ 256) Mod 256
            lBlue = (lColor \ 1) Mod 256

            If lBlue < 128 Then lBlue = 255 Else lBlue = 0
            If lGreen < 128 Then lGreen = 255 Else lGreen = 0
            If lRed < 128 Then lRed = 255 Else lRed = 0

            If (lRed = 0) And (lGreen = 0) And (lBlue = 0) Then
                lBlue = 255
            ElseIf (lRed = 255) And (lGreen = 255) And (lBlue = 255) Then
                lRed = 64
            End If

            Return &HFF000000 + lBlue * 65536 + lGreen * 256 + lRed
        End Function

        ''' <summary>
        ''' A zero-length segment needs an exact match. Otherwise the point must lie inside the
        ''' segment's bounding box widened by fTolerance and within fTolerance of the line through
        ''' the segment. Example: segment (0,0)-(10,0), point (5,3) and tolerance 4 give a distance
        ''' of 3 and True. Outside the box, the default False is returned.
        ''' </summary>
        Private Function PointOnSegment(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean
            Dim Dist As Single

            If (x0 = x1) And (y0 = y1) Then
                PointOnSegment = (x = x0) And (y = y0)
                Exit Function
            End If

            If (x >= System.Math.Min(x0, x1) - fTolerance) And (x <= System.Math.Max(x0, x1) + fTolerance) And _
            (y >= System.Math.Min(y0, y1) - fTolerance) And (y <= System.Math.Max(y0, y1) + fTolerance) Then

                Dist = System.Math.Abs((((y0 - y1) * x) + ((x1 - x0) * y) + (x0 * y1 - x1 * y0)) / _
                    System.Math.Sqrt(((x1 - x0) * (x1 - x0)) + ((y1 - y0) * (y1 - y0))))

                PointOnSegment = (Dist <= fTolerance)

            End If
        End Function

        ''' <summary>
        ''' For each edge, computes the cross product that places the point on one side of it; the
        ''' point counts as inside when all three share a sign. The tests are strict, so a zero
        ''' product, as for a point exactly on an edge line, gives False. DoSelection covers edges
        ''' separately with PointOnSegment.
        ''' </summary>
        Friend Function PointInsideTriangle(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single) As Boolean
            ' Return true if the point p0 is in
            ' the triangle inclusive of the edge
            Dim d1, d2, d3 As Single

            d1 = (fY - fY1) * (fX2 - fX1) - (fX - fX1) * (fY2 - fY1)
            d2 = (fY - fY3) * (fX1 - fX3) - (fX - fX3) * (fY1 - fY3)
            d3 = (fY - fY2) * (fX3 - fX2) - (fX - fX2) * (fY3 - fY2)

            If (d1 * d2 > 0 And d2 * d3 > 0) Then
                PointInsideTriangle = True
            End If
        End Function 'PointInsideTriangle


        ''' <summary>
        ''' Finds the reference point's bar with FindRecordByTBO and does nothing if no bar is
        ''' found; long-side signals count as buys and all others as sells. Each enabled stop gets
        ''' its default parameters and calculates its exit from the next bar, using the signal bar's
        ''' close as the entry. The same tExitInfo is passed to every stop, its exit bar clamped to
        ''' the last record each time. Every enabled stop then gets new signals: an entry at the
        ''' signal bar and an exit at the final exit bar, added only when that bar is not before the
        ''' entry.
        ''' </summary>
        Private Sub RunStops()
            Dim oCurrStop As CStopsInfo
            Dim nSignalCandidate As enuSignals
            Dim nRecord As Integer
            Dim tExitInfo As INorriVo.TypeExitInfo

            If moDP Is Nothing Then Exit Sub

            If mtSettings.nSignal = enuSignals.enuBuySignal Or mtSettings.nSignal = enuSignals.enuFullLongLiquidation Then
                nSignalCandidate = enuSignals.enuBuySignal
            Else
                nSignalCandidate = enuSignals.enuSellSignal
            End If

            'find the record at which the triangle signal actually occurs (at which the base occurs)
            nRecord = moDP.FindRecordByTBO(CInt(mfX1))

            If nRecord < 0 Then Exit Sub

            ' A non-positive exit bar starts at the last record index, NumRec - 1.
            If tExitInfo.nExitBar <= 0 Then tExitInfo.nExitBar = moDP.NumRec - 1

            ' Calculate all exit signals
            For Each oCurrStop In mcolStops.Values
                If oCurrStop.bEnabled Then
                    SetStopParams(oCurrStop.oStop, oCurrStop.afDefParam)

                    'the starting bar of the exit criteria should start with the bar after the actual signal bar
                    oCurrStop.oStop.CalculateExit(nSignalCandidate = enuSignals.enuBuySignal, _
                        moDP, New GartaRa.CIndicatorLib, _
                        nRecord + 1, moDP.Close(nRecord), False, Nothing, Nothing, tExitInfo)

                    If tExitInfo.nExitBar >= moDP.NumRec Then tExitInfo.nExitBar = moDP.NumRec - 1
                End If
            Next

            ' Arrange signals according to exit points
            For Each oCurrStop In mcolStops.Values
                If oCurrStop.bEnabled Then
                    oCurrStop.oSignals = New PelviLix.CSignals
                    If tExitInfo.nExitBar >= nRecord Then
                        oCurrStop.oSignals.AddSignal(nSignalCandidate, moDP.Close(nRecord), nRecord)
                        oCurrStop.oSignals.AddSignal(enuSignals.enuExitTriangle, tExitInfo.nExitBar)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' afParam must hold at least NumParameters values, and InitStopParameters sizes afDefParam
        ''' to exactly that count. Every output line is reset to its default colour and style and
        ''' given a width of 1.
        ''' </summary>
        Private Sub SetStopParams(ByVal oStop As CStopBase, ByVal afParam() As Single)
            Dim i As Integer

            ' Set parameters
            For i = 0 To oStop.NumParameters - 1
                oStop.ParameterValue(CShort(i)) = afParam(i)
            Next

            ' Set line style & color
            For i = 0 To oStop.NumLines - 1
                oStop.LineColor(CType(i, Short)) = oStop.LineColorDefault(CType(i, Short))
                oStop.LineStyle(CType(i, Short)) = oStop.LineStyleDefault(CType(i, Short))
                ' I'll set the width for all lines to 1 px. Leave the width setting in line
                ' SHOULD the need araise, then adjust the line
                oStop.LineWidth(CShort(i)) = 1
            Next
        End Sub

        ''' <summary>
        ''' Static bRunning belongs to this instance, since VB Static locals in instance methods are
        ''' per object, and it blocks re-entry while the stops are being plotted. The Finally clears
        ''' it on every exit, including the early Exit Sub. The system plot is created through the
        ''' manager on first use and terminated with True before each later redraw. Each enabled
        ''' stop then plots into it, followed by every child graph.
        ''' </summary>
        Private Sub DrawStops(fOri_X As Single, fOri_Y As Single, fWidth As Single, _
            fHeight As Single, nStartRec As Integer, nEndRec As Integer)
            Dim aoStops As CStopsInfo
            Static bRunning As Boolean

            If bRunning Then Exit Sub
            Try
                bRunning = True

                If mcolStops.Count = 0 Then Exit Sub

                ' Create a temporary plot for this chart
                If moPlot Is Nothing Then
                    ' The plot is created once and reused, with this object passed as its owner.
                    moPlot = moGraphManager.CreateSystemPlot(moDP, moDP.Periodicity, moDP.Compression, _
                        "", "CSignalWithStops", enuPCDSysPlot.enuPCDSysPlotSignal, "CSignalWithStops", Me)

                    'dont terminate the plot
                    moPlot.Terminate(False)

                    moPlot.ProgID = "CSignalWithStops"

                    moPlot.Initialize(Me, moDP, moDP.Periodicity, moDP.Compression, "", _
                        enuPCDSysPlot.enuPCDSysPlotSignal, enuPCDChartZone.enuPCDChartNone)

                    moPlot.Name = "CSignalWithStops"
                Else
                    moPlot.Terminate(True)
                End If

                For Each aoStops In mcolStops.Values
                    If aoStops.bEnabled Then DrawStop(aoStops)
                Next

                Dim oGraph As IOTGraph
                For Each oGraph In mcolGraphs.Values
                    oGraph.Draw(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                Next

            Finally
                bRunning = False
            End Try
        End Sub
        ''' <summary>
        ''' Skips stops with no signals, either because they never ran or because their exit fell
        ''' before the entry.
        ''' </summary>
        Private Sub DrawStop(ByRef oStopInfo As CStopsInfo)
            If oStopInfo.oSignals Is Nothing Then Exit Sub
            If oStopInfo.oSignals.NumberOfSignals = 0 Then Exit Sub

            oStopInfo.oStop.Plot(moDP, oStopInfo.oSignals, New GartaRa.CIndicatorLib, moPlot, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Asks the manager to delete the stop plot, if one exists.
        ''' </summary>
        Private Sub DeleteStopsPlots()
            If moPlot Is Nothing Then Exit Sub
            moGraphManager.DeleteSystemPlot(moPlot)
        End Sub

        ''' <summary>
        ''' Creates whichever table is missing or has no columns. Returns True only when the stops
        ''' table had to be given its columns, which callers treat as a brand-new signal.
        ''' </summary>
        Private Function CreateAllTables() As Boolean
            If mdtStops Is Nothing Then mdtStops = New DataTable("Stops")
            If mdtStops.Columns.Count = 0 Then
                CreateStopsTable()
                'this call always occurs when the function is newly created
                CreateAllTables = True
            End If

            If mdtParameters Is Nothing Then mdtParameters = New DataTable("Parameters")
            If mdtParameters.Columns.Count = 0 Then CreateParametersTable()
        End Function

        ''' <summary>
        ''' Six non-null columns keyed by Stop. AddStopToTable writes these names, InitStop reads
        ''' them, and LoadSettings adds EntryCalcOption to version 1 data, so the names and types
        ''' here must stay in step with those methods.
        ''' </summary>
        Private Sub CreateStopsTable()
            Dim objColumn(5) As DataColumn
            Dim objPK(0) As DataColumn
            Dim i As Integer

            'NOTE: The following values must be set for the column:
            ' - objColumn(n).DataType
            ' - objColumn(n).ColumnName
            ' Note, once the code below has been run it is best
            ' not to modify the table in regular code.
            objColumn(0) = New DataColumn("Stop", GetType(System.String))
            objColumn(1) = New DataColumn("Enabled", GetType(System.Boolean))
            objColumn(2) = New DataColumn("Optimize", GetType(System.Boolean))
            objColumn(3) = New DataColumn("Unit", GetType(System.Int32))
            objColumn(4) = New DataColumn("ClosePrices", GetType(System.Boolean))
            objColumn(5) = New DataColumn("EntryCalcOption", GetType(System.Int32))

            'Add the columns to the table
            For i = 0 To objColumn.Length - 1
                objColumn(i).AllowDBNull = False
                mdtStops.Columns.Add(objColumn(i))
            Next

            'Define and set the primary key
            objPK(0) = objColumn(0)
            mdtStops.PrimaryKey = objPK
        End Sub


        ''' <summary>
        ''' Eight non-null columns with the composite key (Stop, Parameter), so one stop cannot hold
        ''' two rows for the same parameter index.
        ''' </summary>
        Private Sub CreateParametersTable()
            Dim objColumn(7) As DataColumn
            Dim objPK(1) As DataColumn
            Dim i As Integer

            ' Define the columns
            ' Note, once the code below has been run it is best
            ' not to modify the table in regular code.

            objColumn(0) = New DataColumn("Stop", GetType(System.String))
            objColumn(1) = New DataColumn("Parameter", GetType(System.Int32))
            objColumn(2) = New DataColumn("ParameterName", GetType(System.String))
            objColumn(3) = New DataColumn("Optimize", GetType(System.Boolean))
            objColumn(4) = New DataColumn("MinValue", GetType(System.Single))
            objColumn(5) = New DataColumn("MaxValue", GetType(System.Single))
            objColumn(6) = New DataColumn("Increment", GetType(System.Single))
            objColumn(7) = New DataColumn("DefaultValue", GetType(System.Single))

            'Add the columns to the table
            For i = 0 To objColumn.Length - 1
                objColumn(i).AllowDBNull = False
                mdtParameters.Columns.Add(objColumn(i))
            Next

            ' Set the primary key
            objPK(0) = objColumn(0)
            objPK(1) = objColumn(1)
            mdtParameters.PrimaryKey = objPK
        End Sub

        ''' <summary>
        ''' Reconciles the stop tables with gcolAllStops and returns True when any row was removed
        ''' or added. For existing tables, it deletes stops no longer listed along with their
        ''' parameters, commits the deletions, and re-adds parameter rows for any listed stop whose
        ''' parameter count changed. Each listed stop that is not position-based is then added: all
        ''' of them for new tables, with only two named stops enabled, or just the missing ones,
        ''' disabled, for existing tables. Position-based stops are never added, and their
        ''' parameters are never checked.
        ''' </summary>
        Private Function UpdateStops(ByVal bNewlyCreating As Boolean) As Boolean
            Dim oRow As DataRow
            Dim dvStops As DataView
            Dim drParameters() As DataRow
            Dim dvParameters As DataView
            Dim oStop As CStopBase
            Dim sMsg, sName, sProgID As String
            Dim nRow, i, nFound As Integer
            Dim bNewStop As Boolean

            ' Go through and delete rows for stops that are no longer defined
            If Not bNewlyCreating Then
                For nRow = 0 To mdtStops.Rows.Count - 1
                    oRow = mdtStops.Rows(nRow)
                    sName = CStr(oRow.Item("Stop"))
                    If Not gcolAllStops.ContainsKey(sName) Then
                        Log("Deleting stop: '" & sName & "'")
                        oRow.Delete()

                        'Delete all parameters for that stop
                        drParameters = mdtParameters.Select("Stop='" & PelviLix.modDBUtils.SQLFixup(sName) & "'")
                        For i = 0 To drParameters.Length - 1
                            drParameters(i).Delete()
                        Next

                        UpdateStops = True
                    End If
                Next
                ' Committing removes the deleted rows, so the later loop over Rows does not read a
                ' deleted row, which DataRow would reject with an exception.
                mdtStops.AcceptChanges()
                mdtParameters.AcceptChanges()
            End If

            ' Update the rows of the table or add new ones
            dvStops = New DataView(mdtStops)
            dvStops.Sort = "Stop"
            dvStops.RowStateFilter = DataViewRowState.CurrentRows
            dvParameters = New DataView(mdtParameters)

            ' Make sure that all parameters match
            If Not bNewlyCreating Then
                For nRow = 0 To mdtStops.Rows.Count - 1
                    sName = CStr(mdtStops.Rows(nRow).Item("Stop"))
                    ' After the deletions above, every remaining row names a listed stop, so this
                    ' lookup finds a ProgID.
                    sProgID = CStr(gcolAllStops(sName))

                    oStop = CVotingEngineLib.CreateStopObject(sProgID)

                    If Not oStop.PositionBased Then
                        dvParameters.RowFilter = "Stop='" & PelviLix.modDBUtils.SQLFixup(sName) & "'"
                        ' Any difference in count re-creates all of the stop's parameter rows from
                        ' the stop's own values, replacing the saved ones.
                        If dvParameters.Count <> oStop.NumParameters Then
                            sMsg = TL("Mismatch between number of parameters (%1) in table, and in the stop (%2). Re-adding parameters for: %3", dvParameters.Count, oStop.NumParameters, sName)
                            Log(sMsg)

                            AddStopParametersToTable(oStop, sName)

                            UpdateStops = True
                        End If
                    End If

                    oStop.Dispose()
                Next
            End If

            For nRow = 0 To gcolAllStops.Count - 1
                sName = CStr(gcolAllStops.GetKey(nRow))
                sProgID = CStr(gcolAllStops.GetByIndex(nRow))

                ' Create the object as temporary object
                oStop = CVotingEngineLib.CreateStopObject(sProgID)

                If Not oStop.PositionBased Then
                    If bNewlyCreating Then
                        ' Only these two names, compared without regard to case, start enabled in
                        ' new tables.
                        bNewStop = bNewlyCreating And _
                            (StrComp(oStop.Name, "Fixed Loss Stop", CompareMethod.Text) = 0 Or
                            StrComp(oStop.Name, "Eights Stop", CompareMethod.Text) = 0)

                        AddStopToTable(oStop, bNewStop)
                        AddStopParametersToTable(oStop, oStop.Name)

                        UpdateStops = True
                    Else
                        ' dvStops is sorted on Stop, so Find looks up by name and returns -1 when
                        ' the name is absent.
                        nFound = dvStops.Find(sName)
                        If nFound < 0 Then
                            ' bNewlyCreating is False on this branch, so stops added to existing
                            ' tables start disabled.
                            AddStopToTable(oStop, bNewlyCreating)
                            AddStopParametersToTable(oStop, oStop.Name)

                            UpdateStops = True
                        End If
                    End If
                End If

                oStop.Dispose()
            Next
        End Function
        ''' <summary>
        ''' Makes sure the tables exist and reconciles them with the current stop list after a
        ''' script change. The live stop objects and their signals are not rebuilt here.
        ''' </summary>
        Private Sub UpdateSingleStopsCausedByVBA()
            Dim bNewlyCreating As Boolean = CreateAllTables()
            UpdateStops(bNewlyCreating)
        End Sub
        ''' <summary>
        ''' Deletes any row already held for the stop's name so the primary key stays unique. It
        ''' then adds a row that takes the unit, close-price and entry option from the stop object,
        ''' with Optimize off and Enabled as given. The name is passed through SQLFixup before being
        ''' placed in the Select filter.
        ''' </summary>
        Private Sub AddStopToTable(ByVal oStop As CStopBase, ByVal bEnable As Boolean)
            Dim oRow As DataRow
            Dim drStops() As DataRow
            Dim i As Integer

            ' Remove all records of the old stop from the table
            drStops = mdtStops.Select("Stop='" & PelviLix.modDBUtils.SQLFixup(oStop.Name) & "'")
            For i = 0 To drStops.Length - 1
                drStops(i).Delete()
            Next

            ' Add a new row
            oRow = mdtStops.NewRow
            oRow.Item("Stop") = oStop.Name
            oRow.Item("Enabled") = bEnable
            oRow.Item("Optimize") = False
            oRow.Item("Unit") = oStop.Unit
            oRow.Item("ClosePrices") = oStop.UseClosePrice
            oRow.Item("EntryCalcOption") = oStop.EntryCalcOption
            mdtStops.Rows.Add(oRow)
        End Sub

        ''' <summary>
        ''' Replaces every parameter row of the stop with one row per parameter, in index order,
        ''' holding its name, optimise flag, range and default value; the numbers pass through
        ''' NumericToUS. InitStopParameters later reads the child rows by array position, so it
        ''' relies on this order. Rows are written under oStop.Name.
        ''' </summary>
        Private Sub AddStopParametersToTable(ByVal oStop As CStopBase, ByVal sName As String)
            Dim oRow As DataRow
            Dim drParameters() As DataRow
            Dim i As Integer

            ' Remove all records of the old stop from the table
            drParameters = mdtParameters.Select("Stop='" & PelviLix.modDBUtils.SQLFixup(oStop.Name) & "'")
            For i = 0 To drParameters.Length - 1
                drParameters(i).Delete()
            Next

            ' Add the records corresponding to the parameters
            For i = 0 To oStop.NumParameters - 1
                oRow = mdtParameters.NewRow

                oRow.Item("Stop") = oStop.Name
                ' The index is written as a string into the Int32 Parameter column, and DataRow
                ' converts it on assignment.
                oRow.Item("Parameter") = CStr(i)
                oRow.Item("ParameterName") = PelviLix.modDBUtils.SQLFixup(oStop.ParameterName(i))
                oRow.Item("Optimize") = oStop.ParameterOptimized(i)
                oRow.Item("MinValue") = PelviLix.modDBUtils.NumericToUS(oStop.ParameterMinValue(i))
                oRow.Item("MaxValue") = PelviLix.modDBUtils.NumericToUS(oStop.ParameterMaxValue(i))
                oRow.Item("Increment") = PelviLix.modDBUtils.NumericToUS(oStop.ParameterIncrementValue(i))
                oRow.Item("DefaultValue") = PelviLix.modDBUtils.NumericToUS(oStop.ParameterFixedValue(i))

                mdtParameters.Rows.Add(oRow)
            Next
        End Sub

        ''' <summary>
        ''' Reads two serialized CBinaryDataTable objects back to back from the reader's underlying
        ''' stream, stops first and then parameters, matching the order SaveStops writes.
        ''' </summary>
        Private Sub LoadStops(ByVal oReader As IO.BinaryReader, ByRef dtStops As DataTable, ByRef dtParameters As DataTable)
            Dim oStream As IO.Stream
            Dim oCBinaryDataTable As PelviLix.CBinaryDataTable

            oStream = oReader.BaseStream
            oCBinaryDataTable = PelviLix.CBinaryDataTable.Deserialize(oStream)
            dtStops = oCBinaryDataTable.DataTable

            oStream = oReader.BaseStream
            oCBinaryDataTable = PelviLix.CBinaryDataTable.Deserialize(oStream)
            dtParameters = oCBinaryDataTable.DataTable
        End Sub

        ''' <summary>
        ''' Serializes the stops table and then the parameters table with BinaryFormatter. Each is
        ''' wrapped in CBinaryDataTable and written to the writer's underlying stream after the
        ''' settings fields.
        ''' </summary>
        Private Sub SaveStops(ByVal oWriter As IO.BinaryWriter, ByVal dtStops As DataTable, ByVal dtParameters As DataTable)
            Dim CDT As New PelviLix.CBinaryDataTable(dtStops)
            Dim Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

            Formatter.Serialize(oWriter.BaseStream, CDT)

            CDT = New PelviLix.CBinaryDataTable(dtParameters)
            Formatter.Serialize(oWriter.BaseStream, CDT)
        End Sub

        ''' <summary>
        ''' TerminateStops runs first, so the old plot and stop objects are released. When asked,
        ''' mdsData is rebuilt to relate the tables. Then one CStopsInfo is created for each enabled
        ''' row whose name is still in gcolAllStops, keyed by the stop object's Name; disabled rows
        ''' and names no longer listed get none.
        ''' </summary>
        Private Sub InitStops(ByVal bConnectTables As Boolean)
            Dim oStopsInfo As CStopsInfo
            Dim oStop As CStopBase
            Dim sProgID, sName As String
            Dim i As Integer

            TerminateStops()
            If bConnectTables Then
                mdsData = PelviLix.CADOConnection.ConnectTables( _
                    "Parameters", mdtStops, "Stop", _
                    mdtParameters, "Stop")
            End If

            ' Initial capacity is the row count plus two; SortedList grows beyond it if needed.
            mcolStops = New SortedList(mdtStops.Rows.Count + 2)

            For i = 0 To mdtStops.Rows.Count - 1
                If CBool(mdtStops.Rows(i).Item("Enabled")) Then
                    sName = CStr(mdtStops.Rows(i).Item("Stop"))
                    If gcolAllStops.Contains(sName) Then  'If the key does not exist, the stop is not plotted
                        sProgID = CStr(gcolAllStops.Item(sName))
                        InitStop(mdtStops.Rows(i), sProgID, oStop, oStopsInfo)
                        mcolStops.Add(oStop.Name, oStopsInfo)
                    Else    'The stop does not exist, so it is not plotted
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates a fresh stop object from the ProgID and gives it the row's unit, close-price and
        ''' entry-option settings. Its parameters come from the child rows reached through the
        ''' Parameters relation, which exists only after the tables have been connected.
        ''' </summary>
        Private Sub InitStop(ByVal drStop As DataRow, ByVal sProgID As String, _
                       ByRef oStop As CStopBase, ByRef oStopInfo As CStopsInfo)
            oStop = CVotingEngineLib.CreateStopObject(sProgID)
            oStop.Unit = CType(drStop("Unit"), enuPriceUnit)
            oStop.UseClosePrice = CBool(drStop("ClosePrices"))
            oStop.EntryCalcOption = CType(CInt(drStop("EntryCalcOption")), INorriVo.enuEntryCalcOptions)

            oStopInfo = New CStopsInfo(oStop)
            oStopInfo.bEnabled = CBool(drStop("Enabled"))
            oStopInfo.bOptimize = CBool(drStop("Optimize"))

            InitStopParameters(oStopInfo, drStop.GetChildRows("Parameters"))
        End Sub

        ''' <summary>
        ''' Sizes all six arrays to the stop's NumParameters, so a stop with no parameters gets
        ''' empty arrays, and fills them from oRows by position. Fewer child rows than parameters
        ''' raises IndexOutOfRangeException, while extra rows are ignored. afOptParam is sized but
        ''' keeps its zero values.
        ''' </summary>
        Private Sub InitStopParameters(ByRef oStopInfo As CStopsInfo, ByVal oRows() As DataRow)
            Dim nCount As Integer, i As Integer

            nCount = oStopInfo.oStop.NumParameters

            ReDim oStopInfo.abOptimize(nCount - 1)
            ReDim oStopInfo.afDefParam(nCount - 1)
            ReDim oStopInfo.afOptParam(nCount - 1)
            ReDim oStopInfo.afMinParam(nCount - 1)
            ReDim oStopInfo.afMaxParam(nCount - 1)
            ReDim oStopInfo.afIncParam(nCount - 1)

            For i = 0 To nCount - 1
                oStopInfo.abOptimize(i) = CBool(oRows(i).Item("Optimize"))
                oStopInfo.afDefParam(i) = CSng(oRows(i).Item("DefaultValue"))
                oStopInfo.afMinParam(i) = CSng(oRows(i).Item("MinValue"))
                oStopInfo.afMaxParam(i) = CSng(oRows(i).Item("MaxValue"))
                oStopInfo.afIncParam(i) = CSng(oRows(i).Item("Increment"))
            Next
        End Sub
        ''' <summary>
        ''' Deletes the stop plot and clears the reference so the next DrawStops creates a new plot,
        ''' then empties the stop list.
        ''' </summary>
        Private Sub TerminateStops()
            ' Delete any temporary plot being used
            If moPlot IsNot Nothing Then
                moGraphManager.DeleteSystemPlot(moPlot)
                moPlot = Nothing
            End If

            If mcolStops Is Nothing Then Exit Sub
            mcolStops.Clear()
        End Sub

        ''' <summary>
        ''' Name this object reports to the script notifier.
        ''' </summary>
        Public ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
            Get
                VBAScriptNotifyName = "CSignalWithStops"
            End Get
        End Property
        Public Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
            Get
                VBAScriptNotifyUniqueID = mnVBAScriptUniqueID
            End Get
            Set(ByVal nVBAScriptUniqueID As Integer)
                mnVBAScriptUniqueID = nVBAScriptUniqueID
            End Set
        End Property
        ''' <summary>
        ''' Fixed moderate priority for script notifications.
        ''' </summary>
        Public ReadOnly Property VBAScriptNotifyPriority() As CallaRo.enumNotifyPriority Implements CallaRo.IOTVBAScriptNotify.VBAScriptNotifyPriority
            Get
                VBAScriptNotifyPriority = CallaRo.enumNotifyPriority.enumNotifyPriorityModerate
            End Get
        End Property
        ''' <summary>
        ''' The deletion and change notifications both reconcile the stop tables with the global
        ''' stop list; neither rebuilds the live stop objects.
        ''' </summary>
        Public Sub VBAScriptDeleted(ByVal nType As CallaRo.enumVBAScriptType, ByVal sProgID As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
            UpdateSingleStopsCausedByVBA()
        End Sub
        Public Sub VBAScriptChanged(ByRef anType() As CallaRo.enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
            UpdateSingleStopsCausedByVBA()
        End Sub
        Public Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
        End Sub
        Public Sub DelegatesUpdated(ByVal nType As CallaRo.enuVBACompileProject) Implements CallaRo.IOTVBAScriptNotify.DelegatesUpdated
        End Sub
    End Class

End Namespace
