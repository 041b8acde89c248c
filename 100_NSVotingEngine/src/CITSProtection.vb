' Holds the settings for protecting positions with option contracts and moves them to and from
' XML. CITSPutProtection owns a list of CITSProtectionOptionContract entries, and both its
' constructor and Load fill that list with the same three defaults when nothing else is given.
' Load reads the settings from attributes of the passed node and the contracts from an
' OptionContracts/OptionContract path below it. Save writes the same attribute names onto the
' writer's open element, followed by an OptionContracts child, so its output can be fed back to
' Load.
Imports CallaRo

Public Class CITSProtectionOptionContract
    Public Use As Boolean
    Public [Call] As Boolean
    ''' <summary>
    ''' Holds an enuTradeActionType value as an Integer, the form Save writes and Load reads.
    ''' </summary>
    Public Action As Integer
    Public ProtectionPerc As Single
    ''' <summary>
    ''' Holds an enuProtectionAboveBellowType value as an Integer; Load uses 1 when the attribute is
    ''' absent.
    ''' </summary>
    Public ProtectionAboveBellow As Integer

    ''' <summary>
    ''' Leaves every field at its type default, and Load then assigns each field from the XML.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal bUse As Boolean, ByVal bCall As Boolean, ByVal nAction As Integer, ByVal fProtectionPerc As Single, ByVal nProtectionAboveBellow As Integer)
        Use = bUse
        [Call] = bCall
        Action = nAction
        ProtectionPerc = fProtectionPerc
        ProtectionAboveBellow = nProtectionAboveBellow
    End Sub
End Class

Public Class CITSPutProtection
    Public Used As Boolean = False
    Public ProtectWholeAccount As Boolean = True
    ''' <summary>
    ''' Load replaces the whole list, so a reference taken before Load keeps pointing at the old
    ''' one.
    ''' </summary>
    Public OptionContracts As List(Of CITSProtectionOptionContract)
    Public Symbol As String = "SPY"
    Public InverseSymbol As Boolean = False
    Public MinimumMove As Single = 2.0F
    Public RecalcLevelAlways As Boolean = False
    Public MinIncreaseInExposure As Single = 5.0F
    Public OnlyAdjustWhenIncreasing As Boolean = True
    Public RollDays As Integer = 3
    Public ClosePositionsWhenViolated As Boolean = False
    Public ResumeTrading As Boolean = False
    Public ResumeTradingLevel As Single = 10.0F
    Public Country As String
    Public Exchange As String
    Public SymbolType As CallaRo.enuSymbolType = CallaRo.enuSymbolType.Future

    Public Sub New()
        OptionContracts = New List(Of CITSProtectionOptionContract)
        ' The defaults are one in-use, non-call buy at 0.1 on the Low side and two call entries
        ' that start switched off. Load repeats these three entries, so a change here needs the
        ' same change there.
        OptionContracts.Add(New CITSProtectionOptionContract(True, False, enuTradeActionType.Buy, 0.1F, enuProtectionAboveBellowType.Low))
        OptionContracts.Add(New CITSProtectionOptionContract(False, True, enuTradeActionType.Buy, 0.2F, enuProtectionAboveBellowType.High))
        OptionContracts.Add(New CITSProtectionOptionContract(False, True, enuTradeActionType.Sell, 0.1F, enuProtectionAboveBellowType.High))
    End Sub

    Public Sub Load(ByVal oNode As Xml.XmlNode, ByVal sRoot As String)
        ' Only an attribute equal to True, ignoring case, turns protection on.
        Used = String.Compare(PelviLix.GetXMLValue(oNode, "@UsePutProtection"), Boolean.TrueString, True) = 0
        ' Authorization is checked after the attribute is read, so an unauthorized setup loads as
        ' unused even when the XML says True.
        If Not goSecurity.AuthorizedITS() Then
            Used = False
        End If
        ' The third argument is the value used when the attribute is absent, so
        ' ProtectWholeAccount stays on unless it is set to something other than True.
        ProtectWholeAccount = String.Compare(PelviLix.GetXMLValue(oNode, "@ProtectWholeAccount", Boolean.TrueString), Boolean.TrueString, True) = 0
        Symbol = PelviLix.GetXMLValue(oNode, "@PutSymbol", "SPY")
        InverseSymbol = String.Compare(PelviLix.GetXMLValue(oNode, "@InverseSymbol", Boolean.FalseString), Boolean.TrueString, True) = 0
        MinimumMove = PelviLix.StringToDecimalUS(PelviLix.GetXMLValue(oNode, "@MinimumMove", "2.00"))
        RecalcLevelAlways = String.Compare(PelviLix.GetXMLValue(oNode, "@RecalcLevelAlways", Boolean.FalseString), Boolean.TrueString, False) = 0
        MinIncreaseInExposure = PelviLix.StringToDecimalUS(PelviLix.GetXMLValue(oNode, "@MinIncreaseInExposure", "5.00"))
        OnlyAdjustWhenIncreasing = String.Compare(PelviLix.GetXMLValue(oNode, "@OnlyAdjustWhenIncreasing", Boolean.TrueString), Boolean.TrueString, True) = 0
        RollDays = PelviLix.StringToIntegerUS((PelviLix.GetXMLValue(oNode, "@PutRollDays", "3")))
        ClosePositionsWhenViolated = String.Compare(PelviLix.GetXMLValue(oNode, "@PutClosePositions"), Boolean.TrueString, True) = 0
        ResumeTrading = String.Compare(PelviLix.GetXMLValue(oNode, "@PutResumePositions"), Boolean.TrueString, True) = 0
        ResumeTradingLevel = PelviLix.StringToDecimalUS(PelviLix.GetXMLValue(oNode, "@PutResumeLevel", "10.00"))

        ' With sRoot empty the path is OptionContracts/OptionContract relative to oNode; with
        ' sRoot "Protection" it becomes Protection/OptionContracts/OptionContract. The settings
        ' above are read from oNode itself.
        Dim oNodes As Xml.XmlNodeList = oNode.SelectNodes(sRoot & (If(sRoot = String.Empty, String.Empty, "/")) & "OptionContracts/OptionContract")
        ' The list is rebuilt, which drops contracts from the constructor or an earlier Load.
        OptionContracts = New List(Of CITSProtectionOptionContract)(oNodes.Count)
        ' When no contract nodes are found, the three default entries are restored instead of
        ' leaving the list empty.
        If oNodes.Count = 0 Then
            OptionContracts.Add(New CITSProtectionOptionContract(True, False, enuTradeActionType.Buy, 0.1F, enuProtectionAboveBellowType.Low))
            OptionContracts.Add(New CITSProtectionOptionContract(False, True, enuTradeActionType.Buy, 0.2F, enuProtectionAboveBellowType.High))
            OptionContracts.Add(New CITSProtectionOptionContract(False, True, enuTradeActionType.Sell, 0.1F, enuProtectionAboveBellowType.High))
        Else
            Dim oNewOptionContract As CITSProtectionOptionContract
            For Each oChildNode As Xml.XmlNode In oNodes
                oNewOptionContract = New CITSProtectionOptionContract()
                ' Missing attributes give Use False, Action 0, Call False, ProtectionPerc 0 and
                ' ProtectionAboveBellow 1.
                oNewOptionContract.Use = String.Compare(PelviLix.GetXMLValue(oChildNode, "@Use", Boolean.FalseString), Boolean.TrueString, True) = 0
                oNewOptionContract.Action = PelviLix.StringToIntegerUS(PelviLix.GetXMLValue(oChildNode, "@Action", "0"))
                oNewOptionContract.Call = String.Compare(PelviLix.GetXMLValue(oChildNode, "@Call", Boolean.FalseString), Boolean.TrueString, True) = 0
                oNewOptionContract.ProtectionPerc = PelviLix.StringToNumericUS(PelviLix.GetXMLValue(oChildNode, "@ProtectionPerc", "0"))
                oNewOptionContract.ProtectionAboveBellow = PelviLix.StringToIntegerUS(PelviLix.GetXMLValue(oChildNode, "@ProtectionAboveBellow", "1"))
                OptionContracts.Add(oNewOptionContract)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes attributes onto whatever element the writer has open, so the caller must start that
    ''' element beforehand and close it afterwards. Only the OptionContracts child is opened and
    ''' closed here.
    ''' </summary>
    Public Sub Save(ByVal xmlWriter As Xml.XmlTextWriter, ByVal nIndent As Integer)
        With xmlWriter
            .WriteAttributeString("UsePutProtection", If(Used, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("ProtectWholeAccount", If(ProtectWholeAccount, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("InverseSymbol", If(InverseSymbol, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("PutSymbol", Symbol)
            ' Numbers are written through NumericToUS to match the ...US parsers that Load applies
            ' to the same attributes.
            .WriteAttributeString("MinimumMove", PelviLix.NumericToUS(MinimumMove))
            .WriteAttributeString("RecalcLevelAlways", If(RecalcLevelAlways, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("MinIncreaseInExposure", PelviLix.NumericToUS(MinIncreaseInExposure))
            .WriteAttributeString("OnlyAdjustWhenIncreasing", If(OnlyAdjustWhenIncreasing, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("PutRollDays", PelviLix.NumericToUS(RollDays))
            .WriteAttributeString("PutClosePositions", If(ClosePositionsWhenViolated, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("PutResumePositions", If(ResumeTrading, Boolean.TrueString, Boolean.FalseString))
            .WriteAttributeString("PutResumeLevel", PelviLix.NumericToUS(ResumeTradingLevel))
            ' Puts each OptionContract on its own line one level deeper than nIndent, and the
            ' closing OptionContracts tag back at nIndent.
            PelviLix.XMLNewLine(xmlWriter, nIndent)
            .WriteStartElement("OptionContracts")
            ' Entries are written in list order and Load reads them back in document order, so the
            ' order of the contracts survives a round trip.
            For Each oPutProtection As CITSProtectionOptionContract In OptionContracts
                PelviLix.XMLNewLine(xmlWriter, nIndent + 1)

                .WriteStartElement("OptionContract")
                .WriteAttributeString("Use", If(oPutProtection.Use, Boolean.TrueString, Boolean.FalseString))
                .WriteAttributeString("Action", PelviLix.NumericToUS(oPutProtection.Action))
                .WriteAttributeString("Call", If(oPutProtection.Call, Boolean.TrueString, Boolean.FalseString))
                .WriteAttributeString("ProtectionPerc", PelviLix.NumericToUS(oPutProtection.ProtectionPerc))
                .WriteAttributeString("ProtectionAboveBellow", PelviLix.NumericToUS(oPutProtection.ProtectionAboveBellow))
                .WriteEndElement() 'OptionContract
            Next
            PelviLix.XMLNewLine(xmlWriter, nIndent)
            .WriteEndElement() 'OptionContracts
        End With
    End Sub
End Class
