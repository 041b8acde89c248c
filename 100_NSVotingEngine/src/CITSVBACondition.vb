' Holds a named pair of long and short formulas, together with numeric parameters kept in eight
' parallel arrays that share one index and the count NumParameters. LoadParameters and AddParam
' grow those arrays, DeleteParam shrinks them, and FindParam maps a name to its index. Save writes
' the name, formulas and parameters into an element its caller has opened, in the form
' LoadParameters reads back. BuildParametersScript and the WithCurrentParams properties turn the
' parameters into script header lines, or into a formula whose names are replaced by values.
Option Strict Off
Option Explicit On

Public Class CITSVBACondition

    Public Name As String
    Public Optimize As Boolean  'Only used in case of a trade condition, could be better

    'ParameterName and ParameterValue must remain public to be
    'accessed from the Condition object where the VBA function is implemented.
    'They could be Property() but we need the array.
    Public NumParameters As Integer
    Public ParameterName() As String
    ''' <summary>
    ''' LoadParameters sets this to the optimized value when the parameter is flagged for
    ''' optimization, and to the fixed value otherwise.
    ''' </summary>
    Public ParameterValue() As Single
    Public ParameterOptimizedValue() As Single 'Only used in case of a trade condition, could be better
    Public ParameterOptimize() As Boolean      'Only used in case of a trade condition, could be better
    Public ParameterMinValue() As Single       'Only used in case of a trade condition, could be better
    Public ParameterMaxValue() As Single       'Only used in case of a trade condition, could be better
    Public ParameterIncValue() As Single       'Only used in case of a trade condition, could be better
    Public ParameterFixedValue() As Single     'Only used in case of a subranker or a rotation condition, could be better

    Protected msLongsFormula As String
    Protected msLongsPath As String
    Protected msLongsFunctionName As String

    Protected msShortsFormula As String
    Protected msShortsPath As String
    Protected msShortsFunctionName As String

    ''' <summary>
    ''' Default function names are built from the name alone; a subclass may rebuild them with more
    ''' context. Both formulas start as empty strings, which the subclass treats as no formula for
    ''' that side.
    ''' </summary>
    Public Sub New(ByVal sName As String)
        Me.Name = sName

        msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_Shorts_" & sName)
        msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_Longs_" & sName)

        msLongsFormula = String.Empty
        msShortsFormula = String.Empty
    End Sub

    ''' <summary>
    ''' Writes only attributes and a Parameters child, so the caller must have opened the element
    ''' and written no child content yet. Timeframe is always Daily. ParameterValue is not written,
    ''' because LoadParameters derives it again.
    ''' </summary>
    Public Overridable Sub Save(ByVal xmlWriter As Xml.XmlTextWriter, ByVal nIndent As Integer)
        With xmlWriter
            .WriteAttributeString("Name", Name)
            .WriteAttributeString("Optimize", Optimize.ToString)
            .WriteAttributeString("Timeframe", "Daily")
            .WriteAttributeString("LongsFormula", msLongsFormula)
            .WriteAttributeString("ShortsFormula", msShortsFormula)
            PelviLix.modXmlUtils.XMLNewLine(xmlWriter, nIndent)
            .WriteStartElement("Parameters")
            Dim i As Integer
            For i = 0 To NumParameters - 1
                PelviLix.modXmlUtils.XMLNewLine(xmlWriter, nIndent + 1)
                .WriteStartElement("Parameter")
                .WriteAttributeString("Name", ParameterName(i))
                .WriteAttributeString("Optimize", ParameterOptimize(i).ToString)
                .WriteAttributeString("Min", PelviLix.modDBUtils.NumericToUS(ParameterMinValue(i)))
                .WriteAttributeString("Max", PelviLix.modDBUtils.NumericToUS(ParameterMaxValue(i)))
                .WriteAttributeString("Inc", PelviLix.modDBUtils.NumericToUS(ParameterIncValue(i)))
                .WriteAttributeString("Def", PelviLix.modDBUtils.NumericToUS(ParameterFixedValue(i)))
                .WriteAttributeString("Opt", PelviLix.modDBUtils.NumericToUS(ParameterOptimizedValue(i)))
                .WriteEndElement()
            Next
            PelviLix.modXmlUtils.XMLNewLine(xmlWriter, nIndent)
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Sizes every array to the node count and uses NumParameters as the write index. It therefore
    ''' expects NumParameters to be 0 on entry, and leaves it equal to the node count. An empty list
    ''' gives zero-length arrays.
    ''' </summary>
    Protected Sub LoadParameters(ByVal paramsNodeList As Xml.XmlNodeList)
        ReDim ParameterName(paramsNodeList.Count - 1)
        ReDim ParameterValue(paramsNodeList.Count - 1)
        ReDim ParameterOptimizedValue(paramsNodeList.Count - 1)
        ReDim ParameterOptimize(paramsNodeList.Count - 1)
        ReDim ParameterMinValue(paramsNodeList.Count - 1)
        ReDim ParameterMaxValue(paramsNodeList.Count - 1)
        ReDim ParameterIncValue(paramsNodeList.Count - 1)
        ReDim ParameterFixedValue(paramsNodeList.Count - 1)
        For Each oNode As Xml.XmlNode In paramsNodeList
            ParameterName(NumParameters) = PelviLix.modXmlUtils.GetXMLValue(oNode, "@Name")
            ParameterOptimize(NumParameters) = (String.Compare(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Optimize"), Boolean.TrueString, True) = 0)
            ParameterMinValue(NumParameters) = PelviLix.modDBUtils.StringToNumericUS(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Min"))
            ParameterMaxValue(NumParameters) = PelviLix.modDBUtils.StringToNumericUS(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Max"))
            ParameterIncValue(NumParameters) = PelviLix.modDBUtils.StringToNumericUS(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Inc"))
            ParameterFixedValue(NumParameters) = PelviLix.modDBUtils.StringToNumericUS(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Def"))
            ' A missing Opt attribute defaults to 0. With Optimize True, Opt 9 and Def 12 the
            ' value used is 9; with Optimize False it is 12.
            ParameterOptimizedValue(NumParameters) = PelviLix.modDBUtils.StringToNumericUS(PelviLix.modXmlUtils.GetXMLValue(oNode, "@Opt", "0"))
            If ParameterOptimize(NumParameters) Then
                ParameterValue(NumParameters) = ParameterOptimizedValue(NumParameters)
            Else
                ParameterValue(NumParameters) = ParameterFixedValue(NumParameters)
            End If
            NumParameters += 1
        Next oNode
    End Sub

    ''' <summary>
    ''' Matches names case-insensitively and returns the first matching index, or -1 when none
    ''' matches.
    ''' </summary>
    Public Function FindParam(ByVal sParamName As String) As Integer
        Dim iParam As Integer
        For iParam = 0 To NumParameters - 1
            If StrComp(ParameterName(iParam), sParamName, CompareMethod.Text) = 0 Then
                Return iParam
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Grows every array by one while keeping existing entries. The new parameter has value 12,
    ''' range 3 to 21 in steps of 3, and is not optimized.
    ''' </summary>
    Public Sub AddParam(ByVal sParamName As String)
        NumParameters = NumParameters + 1
        ReDim Preserve ParameterName(NumParameters - 1)
        ReDim Preserve ParameterValue(NumParameters - 1)
        ReDim Preserve ParameterOptimize(NumParameters - 1)
        ReDim Preserve ParameterMinValue(NumParameters - 1)
        ReDim Preserve ParameterMaxValue(NumParameters - 1)
        ReDim Preserve ParameterIncValue(NumParameters - 1)
        ReDim Preserve ParameterOptimizedValue(NumParameters - 1)
        ReDim Preserve ParameterFixedValue(NumParameters - 1)
        ParameterName(NumParameters - 1) = sParamName
        ParameterValue(NumParameters - 1) = 12
        ParameterOptimize(NumParameters - 1) = False
        ParameterMinValue(NumParameters - 1) = 3
        ParameterMaxValue(NumParameters - 1) = 21
        ParameterIncValue(NumParameters - 1) = 3
        ParameterOptimizedValue(NumParameters - 1) = 0
        ParameterFixedValue(NumParameters - 1) = 12
    End Sub

    ''' <summary>
    ''' nParam must lie between 0 and NumParameters - 1. Later entries move down one slot before
    ''' every array shrinks. With three parameters, deleting index 0 copies 1 to 0 and 2 to 1 and
    ''' leaves two. Deleting the only parameter leaves zero-length arrays.
    ''' </summary>
    Public Sub DeleteParam(ByVal nParam As Integer)
        Dim iParam As Integer
        For iParam = nParam + 1 To NumParameters - 1
            ParameterName(iParam - 1) = ParameterName(iParam)
            ParameterValue(iParam - 1) = ParameterValue(iParam)
            ParameterOptimize(iParam - 1) = ParameterOptimize(iParam)
            ParameterMinValue(iParam - 1) = ParameterMinValue(iParam)
            ParameterMaxValue(iParam - 1) = ParameterMaxValue(iParam)
            ParameterIncValue(iParam - 1) = ParameterIncValue(iParam)
            ParameterOptimizedValue(iParam - 1) = ParameterOptimizedValue(iParam)
            ParameterFixedValue(iParam - 1) = ParameterFixedValue(iParam)
        Next
        NumParameters = NumParameters - 1
        ReDim Preserve ParameterName(NumParameters - 1)
        ReDim Preserve ParameterValue(NumParameters - 1)
        ReDim Preserve ParameterOptimize(NumParameters - 1)
        ReDim Preserve ParameterMinValue(NumParameters - 1)
        ReDim Preserve ParameterMaxValue(NumParameters - 1)
        ReDim Preserve ParameterIncValue(NumParameters - 1)
        ReDim Preserve ParameterOptimizedValue(NumParameters - 1)
        ReDim Preserve ParameterFixedValue(NumParameters - 1)
    End Sub

    ''' <summary>
    ''' Emits one line per parameter: #Param, the quoted name, a comma and the fixed value (never
    ''' the optimized one), ended by CR LF. With no parameters it returns an empty string.
    ''' </summary>
    Protected Overridable Function BuildParametersScript() As String
        BuildParametersScript = String.Empty
        ' A doubled quote inside a string literal is one quote character, so sDbl wraps each name
        ' in quotes.
        Dim sDbl As String = """"
        Dim iParam As Integer
        For iParam = 0 To NumParameters - 1
            BuildParametersScript = BuildParametersScript & "#Param " & sDbl & ParameterName(iParam) & sDbl & ", " & PelviLix.modDBUtils.NumericToUS(ParameterFixedValue(iParam)) & vbCrLf
        Next
    End Function

    Public Property LongsFormula() As String
        Get
            Return msLongsFormula
        End Get
        Set(ByVal Value As String)
            msLongsFormula = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces every occurrence of each parameter name with its optimized value when flagged, and
    ''' with ParameterValue otherwise, in index order. The match is a case-sensitive substring
    ''' match, so with Len at 12, 'Avg(Len)*2' becomes 'Avg(12)*2'.
    ''' </summary>
    Public ReadOnly Property LongsFormulaWithCurrentParams() As String
        Get
            LongsFormulaWithCurrentParams = LongsFormula
            Dim iParam As Integer
            For iParam = 0 To NumParameters - 1
                If ParameterOptimize(iParam) Then
                    LongsFormulaWithCurrentParams = LongsFormulaWithCurrentParams.Replace(ParameterName(iParam), PelviLix.modDBUtils.NumericToUS(ParameterOptimizedValue(iParam)))
                Else
                    LongsFormulaWithCurrentParams = LongsFormulaWithCurrentParams.Replace(ParameterName(iParam), PelviLix.modDBUtils.NumericToUS(ParameterValue(iParam)))
                End If
            Next
        End Get
    End Property

    ''' <summary>
    ''' Applies the same substitution to the short formula.
    ''' </summary>
    Public ReadOnly Property ShortsFormulaWithCurrentParams() As String
        Get
            ShortsFormulaWithCurrentParams = ShortsFormula
            Dim iParam As Integer
            For iParam = 0 To NumParameters - 1
                If ParameterOptimize(iParam) Then
                    ShortsFormulaWithCurrentParams = ShortsFormulaWithCurrentParams.Replace(ParameterName(iParam), PelviLix.modDBUtils.NumericToUS(ParameterOptimizedValue(iParam)))
                Else
                    ShortsFormulaWithCurrentParams = ShortsFormulaWithCurrentParams.Replace(ParameterName(iParam), PelviLix.modDBUtils.NumericToUS(ParameterValue(iParam)))
                End If
            Next
        End Get
    End Property

    Public Property ShortsFormula() As String
        Get
            Return msShortsFormula
        End Get
        Set(ByVal Value As String)
            msShortsFormula = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the name last stored: the constructor's default, or one a subclass rebuilt before
    ''' saving or loading scripts.
    ''' </summary>
    Public ReadOnly Property LongsFunctionName() As String
        Get
            Return msLongsFunctionName
        End Get
    End Property

    Public ReadOnly Property ShortsFunctionName() As String
        Get
            Return msShortsFunctionName
        End Get
    End Property

End Class
