Option Explicit On

Imports CallaRo

Public Module modMiningUtils

	''' <summary>
	''' Per-variable statistics arrays plus an overall average and standard deviation.
	''' </summary>
	Public Structure tVariableStatistics
		Dim afAvg() As Single
		Dim afMedian() As Single
		Dim afMin() As Single
		Dim afMax() As Single
		Dim afStDev() As Single
		Dim afBinHigh() As Single
		Dim afBinLow() As Single
		Dim afQuartileUp() As Single
		Dim afQuartileDown() As Single
		Dim anSamples() As Integer
		Dim dAverage As Double
		Dim dStandardDeviation As Double
	End Structure

	''' <summary>
	''' Get index for the input (symbol/filter) with the nIndex
	''' </summary>
	''' <param name="atInputs">Genome input array</param>
	''' <param name="nIndex">input index</param>
	''' <param name="bLong">long gene array?</param>
	Public Function GetInputIndex(ByVal atInputs() As TypeInput, ByVal nIndex As Integer, ByVal bLong As Boolean) As Integer
		Dim nRet As Integer
		Dim nIdx As Integer
		Dim nInputIdx As Integer

		' Element 0 is skipped. For a long array every input not marked short counts; for a
		' short array every input not marked long counts.
		For nIdx = 1 To atInputs.Length - 1
			If IIf(bLong, (Not (atInputs(nIdx).nSignal = enuAISignalType.enuShort)), (Not (atInputs(nIdx).nSignal = enuAISignalType.enuLong))) Then
				If atInputs(nIdx).nNumber > nIndex Then
					nRet = nInputIdx
					Exit For
				End If
				nInputIdx += 1
			End If
			If atInputs(nIdx).nNumber >= nIndex Then
				nRet = nInputIdx
				Exit For
			End If
		Next nIdx

		' Returns 0 when no input reaches nIndex.
		Return nRet
	End Function

	''' <summary>
	''' Gets required genes (use this to nix out inputs early in determining the 
	''' outcome of a selected gene)
	''' </summary>
	Public Function GetRequiredGenes(ByVal colInputs As Collection) As Boolean()
		Dim nIdx As Integer
		Dim tInput As TypeInput
		' Sized Count+1 so entries line up with the 1-based Collection; index 0 stays False.
		Dim abRet As Boolean() = New Boolean(colInputs.Count) {}

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			abRet(nIdx) = tInput.bRequired
		Next nIdx
		Return abRet

	End Function

	''' <summary>
	''' Gets frequency domains for a gene
	''' </summary>
	Public Function GetFrequencyDomains(ByVal colInputs As Collection) As Integer()
		Dim nIdx As Integer
		Dim tInput As TypeInput
		' Index 0 is unused and stays 0.
		Dim anRet As Integer() = New Integer(colInputs.Count) {}

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			anRet(nIdx) = tInput.nFrequencyDomain
		Next nIdx
		Return anRet

	End Function


	''' <summary>
	''' Count inputs of type (short/long)
	''' </summary>
	''' <param name="colInputs">collection of inputs</param>
	''' <param name="bLong">inputs of long type?</param>
	''' <returns>number of inputs</returns>
	Public Function CountInputs(ByVal colInputs As Collection, ByVal bLong As Boolean) As Integer
		Dim nIdx As Integer
		Dim tInput As TypeInput

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			' For long, everything except short inputs is counted; for short, everything
			' except long inputs.
			If Not (tInput.nSignal = CInt(IIf(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong))) Then CountInputs += 1
		Next nIdx

	End Function


	''' <summary>
	''' Get long/short signal type array
	''' </summary>
	''' <param name="colInputs">OMI inputs</param>
	''' <returns>long/short signal type array</returns>
	Public Function GetSignalTypes(ByVal colInputs As Collection) As enuAISignalType()
		Dim nIdx As Integer
		Dim tInput As TypeInput
		' Index 0 is unused and holds the enum's default value.
		Dim anRet As enuAISignalType() = New enuAISignalType(colInputs.Count) {}

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			anRet(nIdx) = tInput.nSignal
		Next nIdx
		Return anRet

	End Function

	''' <summary>
	''' Does omi have symbol input?
	''' </summary>
	''' <param name="colInputs">omi input array</param>
	''' <returns>boolean</returns>
	Public Function HasSymbolInput(ByVal colInputs As Collection) As Boolean
		Dim nIdx As Integer
		Dim tInput As TypeInput

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			' Group inputs count as symbol inputs. With no match, the function returns the
			' default False.
			If tInput.nType = enuAIMeasurementType.enuSymbol OrElse tInput.nType = enuAIMeasurementType.enuGroup Then
				Return True
			End If
		Next nIdx

	End Function

	''' <summary>
	''' does omi have filter input?
	''' </summary>
	''' <param name="colInputs">omi input array</param>
	''' <returns>boolean</returns>
	Public Function HasFilterInput(ByVal colInputs As Collection) As Boolean
		Dim nIdx As Integer
		Dim tInput As TypeInput

		For nIdx = 1 To colInputs.Count
			tInput = colInputs(nIdx)
			If tInput.nType = enuAIMeasurementType.enuFilter Then
				Return True
			End If
		Next nIdx

	End Function

	''' <summary>
	''' Log bad input
	''' </summary>
	''' <param name="sInputFormula">input string</param>
	''' <param name="sInputSymbol">input symbol</param>
	''' <param name="oDP">stock symbol DP</param>
	''' <param name="sStrategy">strategy name</param>
	''' <param name="sMethodName">method name</param>
	''' <param name="sMessage">message</param>
	Public Sub LogBadInput(ByVal sInputFormula As String, ByVal sInputSymbol As String, ByVal oDP As CNSDPBase, ByVal sStrategy As String, ByVal sMethodName As String, ByVal sMessage As String)
		If Not goGlobals.LogAIBadInputs Then Exit Sub

		' Static, so it persists across every call. A strategy header is written only when the
		' name differs from the previous one.
		Static sStrategyLast As String = ""
		Dim sMsg As String = ""

		' An empty strategy name writes no header, and the previous name is kept.
		If sStrategy.Length > 0 Then
			If Not sStrategy = sStrategyLast Then
				System.IO.File.AppendAllText(modAppUtils.UserAppPath & _
				  "\Logs\badinput.log", vbCrLf & sStrategy & vbCrLf)
				sStrategyLast = sStrategy
			End If
		End If
		sMsg = oDP.Symbol & ": " & sInputFormula & If(sInputSymbol.Length > 0, " " & sInputSymbol, "") & ": " & sMethodName & ": " & sMessage
		' File.AppendAllText creates the file but not the Logs folder, which must already
		' exist.
		System.IO.File.AppendAllText(modAppUtils.UserAppPath & "\Logs\badinput.log", _
		  (Now.ToString & "; " & sMsg & vbCrLf))

	End Sub


End Module
