' Runs an ARM2 key-output record through up to two MicroPred networks and turns their gains into a
' knowledge-base output. LoadNetwork fills slot 0 or 1, creating both network objects on first use
' and caching that slot's input count and input labels. MICROPREDITOR then builds each loaded
' slot's input vector from those labels, reads one gain per slot and passes the pair to
' NetworkAnalysis. The slot arrays are parallel and indexed by slot number, and the loaded flags
' gate processing and unloading.
Imports NSVotingEngine
Imports CallaRo
Imports CallaRo.enuTerm
Imports MicroPred
Imports PelviLix.modTypeLibUtils
Imports MelleNex.CARM2KB

Namespace Global.NSVotingEngine
    Class CARM2R3
        Implements System.IDisposable

        Public Enum enuNetworkType As Short
            enuNetworkTypeNone = 0
            enuNetworkTypeStocks = 1
            enuNetworkTypeFutures = 2
            enuNetworkTypeFunds = 3
        End Enum

        Private Const msMPProgID As String = "MicroPred.clsNetwork"
        Private Const msNETWORKPATH As String = "\ARM2Networks\"
        Private mbInitialized As Boolean
        ''' <summary>
        ''' Slot 0 and slot 1; the loaded flags, input counts and label arrays below use the same
        ''' slot index.
        ''' </summary>
        Private maoMP(0 To 1) As MicroPred.clsNetwork
        Private mabNetworkLoaded(0 To 1) As Boolean
        Private manInputsInNetWork(0 To 1) As Integer
        ''' <summary>
        ''' Output buffer shared by both slots; only element 1 is read as the slot's gain.
        ''' </summary>
        Private madOutputArray(0 To 1) As Double
        ''' <summary>
        ''' Zero-based copy of the network's one-based Input_Labels for slot 0; each label is a
        ''' one-based position in KeyValue.
        ''' </summary>
        Private manInputLabel0() As Integer
        Private manInputLabel1() As Integer
        ''' <summary>
        ''' One value for both slots, so the last successful load sets it.
        ''' </summary>
        Private menuNetworkType As enuNetworkType

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Only an initialized instance holds network objects to unload and release.
            If Not mbInitialized Then Exit Sub
            UnloadNetworks()
            maoMP(0) = Nothing
            maoMP(1) = Nothing
            mbInitialized = False
        End Sub

        Private Sub Initialize()
            If mbInitialized Then Exit Sub
            maoMP(0) = New MicroPred.clsNetwork
            maoMP(1) = New MicroPred.clsNetwork
            mbInitialized = True
        End Sub

        Public Sub Reset()

            Dim anInput() As Double
            Dim nIndex As Integer
            Dim adResult() As Double

            ' Without Initialize the network objects do not exist yet, so there is nothing to
            ' process.
            If Not mbInitialized Then
                Exit Sub
            End If

            For nIndex = 0 To 1
                If mabNetworkLoaded(nIndex) = True Then
                    ' Elements are left at zero, so each loaded network gets the same all-zero
                    ' pass that LoadNetwork runs after loading.
                    ReDim anInput(0 To manInputsInNetWork(nIndex))
                    maoMP(nIndex).Process_Natural_Data(anInput, adResult)
                End If
            Next

        End Sub

        Public Sub LoadNetwork(ByVal sNetworkName As String,
                               ByVal enuNetType As enuNetworkType,
                               ByVal nIndex As Integer)

            ' Static locals in an instance method are per instance, so the missing-component
            ' warning appears at most once per instance, whether it comes from the registration
            ' check or from the Catch block.
            Static sbWarningGivenMP As Boolean
            Dim oGuid As Guid
            Dim sTemp As String
            Dim dblResults() As Double
            Dim nRes As Integer
            Dim i As Integer
            Dim adTemp() As Double

            ' When the ProgID is not registered, the slot is marked unloaded before any object is
            ' created.
            If GetCLSID(msMPProgID, oGuid) = False Then
                mabNetworkLoaded(nIndex) = False
                If Not sbWarningGivenMP Then
                    MsgBox("The MicroPredictor object for ARM2 Release 3 could not be created. " &
                           "Please (re-)install ARM2.",
                         MsgBoxStyle.OkOnly, "ARM2 Failure")
                    sbWarningGivenMP = True
                End If
                Exit Sub
            End If

            Try

                Initialize()

                ' nIndex must be 0 or 1; any other value falls outside the slot arrays.
                nRes = maoMP(nIndex).Load_Network(sNetworkName)
                If (nRes <> 0) Then
                    MsgBox("The network for ARM2 Release 3 could not be loaded ('" & sNetworkName & "'). " &
                           "Please (re-)install ARM2.",
                         MsgBoxStyle.OkOnly, "ARM2 Failure")
                    mabNetworkLoaded(nIndex) = False
                    Exit Sub
                End If
                mabNetworkLoaded(nIndex) = True

                manInputsInNetWork(nIndex) = maoMP(nIndex).Nbr_Inputs

                If nIndex = 0 Then

                    ReDim manInputLabel0(0 To manInputsInNetWork(nIndex) - 1)
                    For i = 0 To manInputsInNetWork(nIndex) - 1
                        ' Labels are one-based, so label i+1 goes to index i. CShort limits this
                        ' to 32767 inputs.
                        manInputLabel0(i) = CInt(maoMP(nIndex).Input_Labels(CShort(i + 1)))
                    Next

                Else

                    ReDim manInputLabel1(0 To manInputsInNetWork(nIndex) - 1)
                    For i = 0 To manInputsInNetWork(nIndex) - 1
                        manInputLabel1(i) = CInt(maoMP(nIndex).Input_Labels(CShort(i + 1)))
                    Next

                End If

                ' The buffer has one more element than there are inputs because inputs are written
                ' from index 1.
                ReDim adTemp(0 To manInputsInNetWork(nIndex))
                maoMP(nIndex).Process_Natural_Data(adTemp, dblResults)


                menuNetworkType = enuNetType

            Catch ex As Exception
                mabNetworkLoaded(nIndex) = False

                ' Only file-not-found, path-not-found and cannot-create-object errors show the
                ' warning. Other exceptions are swallowed silently, and the slot stays unloaded
                ' either way.
                If Err.Number = &H80070003 Or Err.Number = &H80070002 Or Err.Number = 429 Then
                    Err.Clear()
                    If Not sbWarningGivenMP Then
                        MsgBox("The MicroPredictor object for ARM2 Release 3 could not be created. " &
                               "Please (re-)install ARM2.",
                             MsgBoxStyle.OkOnly, "ARM2 Failure")
                        sbWarningGivenMP = True
                    End If
                End If

            End Try

        End Sub

        Public Sub UnloadNetworks()
            ' Creating the objects first keeps the later member calls valid even before any load.
            ' The flags still prevent Unload_Network on empty slots.
            Initialize()
            If mabNetworkLoaded(0) = True Then
                maoMP(0).Unload_Network()
                mabNetworkLoaded(0) = False
            End If
            If mabNetworkLoaded(1) = True Then
                maoMP(1).Unload_Network()
                mabNetworkLoaded(1) = False
            End If
            menuNetworkType = enuNetworkType.enuNetworkTypeNone
        End Sub

        Public Function MICROPREDITOR(ByVal sSystem As String, ByVal Signal As Char, ByVal nModelTerm As enuTerm, ByVal oKeyInfo As ARM2_CalcKeyOutput) As ARM2_KBOutput

            Dim anInput() As Double
            Dim nRes As Integer
            Dim adblGain(0 To 10) As Double
            Dim nIndex As Integer
            Dim i As Integer

            Initialize()
            For nIndex = 0 To 1
                If mabNetworkLoaded(nIndex) = True Then
                    ReDim anInput(0 To manInputsInNetWork(nIndex))
                    If nIndex = 0 Then
                        For i = 0 To manInputsInNetWork(nIndex) - 1
                            ' With three inputs and labels 5, 2 and 9, the loop sets
                            ' anInput(1)=KeyValue(4), anInput(2)=KeyValue(1) and
                            ' anInput(3)=KeyValue(8). anInput(0) stays zero.
                            anInput(i + 1) = oKeyInfo.KeyValue(manInputLabel0(i) - 1)
                        Next
                    Else
                        For i = 0 To manInputsInNetWork(nIndex) - 1
                            anInput(i + 1) = oKeyInfo.KeyValue(manInputLabel1(i) - 1)
                        Next
                    End If
                    ' Clearing element 1 first means a network that writes nothing yields a gain
                    ' of 0. A slot that is not loaded also keeps its gain at 0.
                    madOutputArray.SetValue(0, 1)
                    nRes = maoMP(nIndex).Process_Natural_Data(anInput, madOutputArray)
                    adblGain(nIndex) = madOutputArray.GetValue(1)
                End If
            Next

            MICROPREDITOR = NetworkAnalysis(adblGain, sSystem, Signal, nModelTerm)

        End Function

        ''' <summary>
        ''' A hit needs the two gains to point in opposite directions. For Signal "L" with gains
        ''' 0.42 and -0.10, the line "1 network: Gain=0.42" is appended and nGHits becomes 1. A zero
        ''' gain, for example from an unloaded slot, never matches because both tests are strict.
        ''' Any signal other than "L" or "S" gets no hits.
        ''' </summary>
        Public Function NetworkAnalysis(ByRef adblGain() As Double, ByVal sSystem As String, ByVal Signal As Char, ByVal nModelTerm As enuTerm) As ARM2_KBOutput
            Dim sTemp As String
            Dim oKBOutput As New ARM2_KBOutput
            Dim nTerm As Char

            Select Case nModelTerm
                Case CallaRo.enuTerm.enuST
                    nTerm = "S"c
                Case CallaRo.enuTerm.enuMT
                    nTerm = "M"c
                Case CallaRo.enuTerm.enuLT
                    nTerm = "L"c
                ' Any unrecognized term is reported as medium.
                Case Else
                    nTerm = "M"c
            End Select

            oKBOutput.skbInfo = "System:" & sSystem & ", " & "Signal:" & CStr(Signal) & ", " & "Term:" & nTerm & vbCrLf

            oKBOutput.fGMean = 0.0
            oKBOutput.nGHits = 0
            oKBOutput.fGDevs = 0.0
            oKBOutput.fLMean = 0.0
            oKBOutput.nLHits = 0
            oKBOutput.fLDevs = 0.0

            If Signal = "L"c Then
                If ((adblGain(0) > 0) And (adblGain(1) < 0)) Then
                    sTemp = "1 network: Gain=" & Strings.Format(adblGain(0), "0.00") & vbCrLf
                    oKBOutput.skbInfo = oKBOutput.skbInfo & sTemp
                    oKBOutput.nGHits += 1
                End If
            End If

            If (Signal = "S") Then
                If ((adblGain(0) < 0) And (adblGain(1) > 0)) Then
                    sTemp = "2 network: Gain=" & Strings.Format(adblGain(1), "0.00") & vbCrLf
                    oKBOutput.skbInfo = oKBOutput.skbInfo & sTemp
                    oKBOutput.nGHits += 1
                End If
            End If

            ' The division only happens for a nonzero hit count, which avoids dividing by zero
            ' when nothing matched.
            If (oKBOutput.nGHits <> 0) Then
                oKBOutput.fGMean = oKBOutput.fGMean / oKBOutput.nGHits
            End If
            If (oKBOutput.nLHits <> 0) Then
                oKBOutput.fLMean = oKBOutput.fLMean / oKBOutput.nLHits
            End If

            Return oKBOutput
        End Function

        Public ReadOnly Property NetWorkType() As enuNetworkType
            Get
                NetWorkType = menuNetworkType
            End Get
        End Property

    End Class ' CARM2R3
End Namespace
