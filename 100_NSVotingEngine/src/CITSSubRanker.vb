' Ranks an equity order with one of two user formulas, one for long orders and one for short
' orders, each kept as a script through CALMEVIA.CIDE. Load reads settings and parameters from a
' SubRanker XML node, and Save writes the same attributes back; the name, formula and parameter
' data are shared with CITSVBACondition. SaveScript turns each non-empty formula into a script
' file, and ScriptFilesOutdated tells whether those files need rewriting. BindVBA, or the lazy
' LongsVBAFunction and ShortsVBAFunction properties, loads them as CVBAFuncFloat objects.
' CalculateRankValue runs the matching function over the order's data series and takes the value
' at the signal date.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CALMEVIA
Imports PelviLix.modAppUtils
Imports PelviLix.modDBUtils
Imports PelviLix.modStringUtils
Imports PelviLix.modXmlUtils

Public Class CITSSubRanker
    Inherits CITSVBACondition
    Implements IDisposable

    Public Enabled As Boolean

    ''' <summary>
    ''' Load reads the range bounds and Weight through SafeGetXMLRankValue, so a missing or unusable
    ''' attribute leaves each of them at 0.
    ''' </summary>
    Public RangeMinLong As Single
    Public RangeMaxLong As Single
    Public RangeMinShort As Single
    Public RangeMaxShort As Single

    Public Weight As Single

    Public moLongsVBAFunc As CFloatFunctionBase

    ''' <summary>
    ''' The flags combine bitwise: enuSmart is 1 Or 2, which is 3, and Load picks it for any sort
    ''' text that does not start with A or D.
    ''' </summary>
    Public Enum enuSortOrder
        enuAscending = 1
        enuDescending = 2
        enuSmart = enuAscending Or enuDescending
    End Enum

    Public LongsSortOrder As enuSortOrder

    Private moShortsVBAFunc As CFloatFunctionBase
    Public ShortsSortOrder As enuSortOrder

    Private msMethodName As String

    ''' <summary>
    ''' Starts with ascending longs and descending shorts, which are the same defaults Load applies
    ''' when SortLongs or SortShorts is absent. sMethodName picks the script directory that BindVBA
    ''' and the lazy function properties look in.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sMethodName As String)
        MyBase.New(sName)
        msMethodName = sMethodName
        LongsSortOrder = enuSortOrder.enuAscending
        ShortsSortOrder = enuSortOrder.enuDescending
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
    End Sub

    ''' <summary>
    ''' Releases any loaded functions first. It then rebuilds both function names from method,
    ''' market state and Name in the pattern SaveScript uses, and loads each one from the directory
    ''' chosen by the constructor's method name. Both objects are created even when the matching
    ''' formula is empty.
    ''' </summary>
    Public Sub BindVBA(ByVal sMethod As String, ByVal sMarketState As String)
        DisposeVBA()
        Dim sPath As String = UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuITSSubRankCondition, msMethodName)
        msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Longs_" & Name)
        moLongsVBAFunc = New CVBAFuncFloat(sPath & "\" & msLongsFunctionName)

        sPath = UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuITSSubRankCondition, msMethodName)
        msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Shorts_" & Name)
        moShortsVBAFunc = New CVBAFuncFloat(sPath & "\" & msShortsFunctionName)
    End Sub

    ''' <summary>
    ''' Setting each field to Nothing after Dispose lets the lazy properties load a fresh object on
    ''' the next access instead of returning a disposed one.
    ''' </summary>
    Public Sub DisposeVBA()
        If moLongsVBAFunc IsNot Nothing Then
            moLongsVBAFunc.Dispose()
            moLongsVBAFunc = Nothing
        End If
        If moShortsVBAFunc IsNot Nothing Then
            moShortsVBAFunc.Dispose()
            moShortsVBAFunc = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Loads on first use from the current msLongsFunctionName. That is the constructor's default
    ''' until BindVBA, SaveScript or ScriptFilesOutdated rebuilds it with method and market state.
    ''' </summary>
    Public ReadOnly Property LongsVBAFunction() As CFloatFunctionBase
        Get
            If moLongsVBAFunc Is Nothing Then
                Dim sPath As String = UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuITSSubRankCondition, msMethodName)
                moLongsVBAFunc = New CVBAFuncFloat(sPath & "\" & msLongsFunctionName)
            End If
            Return moLongsVBAFunc
        End Get
    End Property

    Public ReadOnly Property ShortsVBAFunction() As CFloatFunctionBase
        Get
            If moShortsVBAFunc Is Nothing Then
                Dim sPath As String = UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuITSSubRankCondition, msMethodName)
                moShortsVBAFunc = New CVBAFuncFloat(sPath & "\" & msShortsFunctionName)
            End If
            Return moShortsVBAFunc
        End Get
    End Property

    ''' <summary>
    ''' Enabled is True only for text equal to True in any case. Sort text is upper-cased and
    ''' matched by its first letter, so 'desc' gives enuDescending, while 'Smart' or any other text
    ''' gives enuSmart.
    ''' </summary>
    Public Overloads Sub Load(ByVal oNode As Xml.XmlNode)
        Enabled = (String.Compare(GetXMLValue(oNode, "@Enabled"), Boolean.TrueString, True) = 0)
        msLongsFormula = GetXMLValue(oNode, "@LongsFormula")
        msShortsFormula = GetXMLValue(oNode, "@ShortsFormula")
        Dim sSortLongsOrder As String = GetXMLValue(oNode, "@SortLongs", "Asc").ToUpper
        If sSortLongsOrder.StartsWith("A") Then
            LongsSortOrder = enuSortOrder.enuAscending
        ElseIf sSortLongsOrder.StartsWith("D") Then
            LongsSortOrder = enuSortOrder.enuDescending
        Else
            LongsSortOrder = enuSortOrder.enuSmart
        End If

        Dim sSortShortsOrder As String = GetXMLValue(oNode, "@SortShorts", "Desc").ToUpper
        If sSortShortsOrder.StartsWith("A") Then
            ShortsSortOrder = enuSortOrder.enuAscending
        ElseIf sSortShortsOrder.StartsWith("D") Then
            ShortsSortOrder = enuSortOrder.enuDescending
        Else
            ShortsSortOrder = enuSortOrder.enuSmart
        End If

        RangeMaxLong = SafeGetXMLRankValue(oNode, "@RangeMaxLong", "0")
        RangeMinLong = SafeGetXMLRankValue(oNode, "@RangeMinLong", "0")
        RangeMaxShort = SafeGetXMLRankValue(oNode, "@RangeMaxShort", "0")
        RangeMinShort = SafeGetXMLRankValue(oNode, "@RangeMinShort", "0")
        Weight = SafeGetXMLRankValue(oNode, "@Weight", "0")

        ' Parameters come last, from the Parameters/Parameter children that the base Save writes
        ' inside this element.
        LoadParameters(oNode.SelectNodes("Parameters/Parameter"))
    End Sub

    ''' <summary>
    ''' Opens the SubRanker element and writes its own attributes, then lets the base class add
    ''' name, formulas and parameters inside the same element. The base class writes its attributes
    ''' before it opens the Parameters child.
    ''' </summary>
    Public Overrides Sub Save(ByVal xmlWriter As Xml.XmlTextWriter, ByVal nIndent As Integer)
        With xmlWriter
            XMLNewLine(xmlWriter, nIndent)
            .WriteStartElement("SubRanker")
            .WriteAttributeString("Enabled", Enabled.ToString)
            .WriteAttributeString("SortLongs", IIf(LongsSortOrder = enuSortOrder.enuAscending, "Asc", IIf(LongsSortOrder = enuSortOrder.enuDescending, "Desc", "Smart")))
            .WriteAttributeString("SortShorts", IIf(ShortsSortOrder = enuSortOrder.enuAscending, "Asc", IIf(ShortsSortOrder = enuSortOrder.enuDescending, "Desc", "Smart")))
            .WriteAttributeString("RangeMaxLong", NumericToUS(RangeMaxLong))
            .WriteAttributeString("RangeMinLong", NumericToUS(RangeMinLong))
            .WriteAttributeString("RangeMaxShort", NumericToUS(RangeMaxShort))
            .WriteAttributeString("RangeMinShort", NumericToUS(RangeMinShort))
            .WriteAttributeString("Weight", NumericToUS(Weight))
            MyBase.Save(xmlWriter, nIndent + 1)
            XMLNewLine(xmlWriter, nIndent)
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Writes one script per non-empty formula. It returns True if at least one was written, and
    ''' False when both formulas are empty. Each formula is flattened to one line and gets a leading
    ''' Return unless it already starts with that word. It is then prefixed with one #Param line per
    ''' parameter, and the script directive goes above that. For example, 'Close / Open' becomes
    ''' 'Return Close / Open' beneath the parameter lines.
    ''' </summary>
    Public Function SaveScript(ByVal sMethod As String, ByVal sMarketState As String) As Boolean
        'Check Long formula
        Dim sFormula As String = msLongsFormula
        Dim sParams As String
        If sFormula <> String.Empty Then
            sFormula = sFormula.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim
            ' InStr is 1-based, so only a match at the very start counts: 'Return x' is kept as it
            ' is, while 'x + Return' still gets the prefix.
            If InStr(sFormula, "Return", CompareMethod.Text) <> 1 Then
                sFormula = "Return " & sFormula
            End If
            sParams = BuildParametersScript()
            sFormula = sParams & sFormula
            sFormula = CALMEVIA.CIDE.GetScriptDirective(enumVBAScriptType.enuITSSubRankCondition) & vbCrLf & sFormula
            msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Longs_" & Name)
            CALMEVIA.CIDE.SaveScript(enumVBAScriptType.enuITSSubRankCondition, sMethod, msLongsFunctionName, sFormula, True)
            SaveScript = True
        End If
        'Check Short formula
        sFormula = msShortsFormula
        If sFormula <> String.Empty Then
            sFormula = sFormula.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim
            If InStr(sFormula, "Return", CompareMethod.Text) <> 1 Then
                sFormula = "Return " & sFormula
            End If
            sParams = BuildParametersScript()
            sFormula = sParams & sFormula
            sFormula = CALMEVIA.CIDE.GetScriptDirective(enumVBAScriptType.enuITSSubRankCondition) & vbCrLf & sFormula
            msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Shorts_" & Name)
            CALMEVIA.CIDE.SaveScript(enumVBAScriptType.enuITSSubRankCondition, sMethod, msShortsFunctionName, sFormula, True)
            SaveScript = True
        End If
    End Function

    ''' <summary>
    ''' Returns True as soon as one non-empty formula has no script file, or has a file last written
    ''' before dMethodLastModified. It returns False otherwise, including when both formulas are
    ''' empty. Each formula it checks has its function name rebuilt as SaveScript does, so the lazy
    ''' properties use the new names afterwards.
    ''' </summary>
    Public Function ScriptFilesOutdated(ByVal sMethod As String, ByVal sMarketState As String, ByVal dMethodLastModified As Date) As Boolean
        Dim sScriptFile As String
        If msLongsFormula <> String.Empty Then
            msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Longs_" & Name)
            sScriptFile = CALMEVIA.CIDE.GetScriptFile(enumVBAScriptType.enuITSSubRankCondition, sMethod, msLongsFunctionName)
            If Not System.IO.File.Exists(sScriptFile) Then
                Return True
            Else
                If dMethodLastModified > System.IO.File.GetLastWriteTime(sScriptFile) Then
                    Return True
                End If
            End If
        End If
        If msShortsFormula <> String.Empty Then
            msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_SubRanker_Shorts_" & Name)
            sScriptFile = CALMEVIA.CIDE.GetScriptFile(enumVBAScriptType.enuITSSubRankCondition, sMethod, msShortsFunctionName)
            If Not System.IO.File.Exists(sScriptFile) Then
                Return True
            Else
                If dMethodLastModified > System.IO.File.GetLastWriteTime(sScriptFile) Then
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Evaluates with the ParameterValue array, which LoadParameters fills with each parameter's
    ''' optimized or fixed value. The functions come from the lazy properties, so they load on the
    ''' first call if BindVBA was not used.
    ''' </summary>
    Public Overloads Function CalculateRankValue(ByVal oEquityOrder As CEquityOrder, _
                                       ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                       ByVal nCompression As Short, _
                                       ByVal oDPCache As IDPCache) As Single
        Return CalculateRankValue(LongsVBAFunction, ShortsVBAFunction, ParameterValue, oEquityOrder, nPeriodicity, nCompression, oDPCache)
    End Function

    ''' <summary>
    ''' Returns NaN in three cases: the chosen side's function fails, the signal date maps to no bar
    ''' inside the series, or the value at that bar is NaN, infinite or Single.MinValue. Otherwise
    ''' it returns that bar's value.
    ''' </summary>
    Private Overloads Function CalculateRankValue(ByVal oLongsVBAFunction As CFloatFunctionBase, _
                                                  ByVal oShortsVBAFunction As CFloatFunctionBase, _
                                                  ByVal afParams() As Single, _
                                                  ByVal oEquityOrder As CEquityOrder, _
                                                  ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                                  ByVal nCompression As Short, _
                                                  ByVal oDPCache As IDPCache) As Single
        With oEquityOrder
            Dim afData() As Single
            Dim oDP As CNSDPBase = oDPCache.GetDP(.sSymbol, .sCountry, .sExchange, .nSymbolType, .sBaseSymbol, .nBaseSymbolType, .oTradeOnSymbolX, nPeriodicity, nCompression)
            If .bLong Then
                If Not oLongsVBAFunction.GetFloatDataWithParameters(oDP, afParams, goIndiLib, afData) Then
                    Return Single.NaN 'Erreur de calcul
                End If
            Else
                If Not oShortsVBAFunction.GetFloatDataWithParameters(oDP, afParams, goIndiLib, afData) Then
                    Return Single.NaN 'Erreur de calcul
                End If
            End If
            ' The function fills afData across the whole series, and only the entry at the signal
            ' date's bar is used. The range check rejects any index outside the series.
            Dim nBarIndex As Integer = oDP.FindRecordByDate(.dSigDate)
            If nBarIndex >= 0 AndAlso nBarIndex < oDP.NumRec Then
                If Not Single.IsNaN(afData(nBarIndex)) AndAlso Not Single.IsInfinity(afData(nBarIndex)) AndAlso afData(nBarIndex) <> Single.MinValue Then
                    Return afData(nBarIndex)
                End If
            End If
        End With
        Return Single.NaN
    End Function

    ''' <summary>
    ''' Text starting with '-?' or '+?' gives 0 without being parsed, so '-?3' gives 0. Text that
    ''' parses to NaN, infinity or Single.MinValue also gives 0, so a bad attribute never reaches
    ''' the range or weight fields.
    ''' </summary>
    Private Overloads Function SafeGetXMLRankValue(ByVal oNode As System.Xml.XmlNode, ByVal sName As String, ByVal sDefault As String) As Single
        Dim sValue As String = GetXMLValue(oNode, sName, sDefault)
        If sValue.StartsWith("-?") OrElse sValue.StartsWith("+?") Then
            'Tecnique d'extension d'un "?" dans nos indicateurs pour forcer la valeur par défaut
            Return 0
        End If
        Dim fValue As Single = StringToNumericUS(sValue)
        If Not Single.IsNaN(fValue) AndAlso Not Single.IsInfinity(fValue) AndAlso fValue <> Single.MinValue Then
            Return fValue
        End If
        Return 0
    End Function

End Class
