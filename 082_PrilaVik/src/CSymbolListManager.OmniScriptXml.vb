Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.SqlClient
Imports System.Math
Imports System.Linq

Imports CallaRo
Imports NSEditor
Imports CALMEVIA
Imports VeltaDor
Imports ICSharpCode.SharpZipLib
Imports System.Xml
Imports NSIndicators
Imports PelviLix

Partial Public Class CSymbolListManager


	Private Function GetProfileListAnalyzed(ByVal sListId As String) As Boolean
		If Me.msUserDatabase.Length = 0 Then
			Return False
		End If

		Me.mrsProfileLists.Seek("=", sListId)
		If Me.mrsProfileLists.NoMatch Then
			Return False
		End If

		Return CBool(Me.mrsProfileLists.Fields("IsAnalyzed").Value)

	End Function

	Public Function UpdateOmniScript(ByVal oSymbolList As CSymbolList, ByVal bKeepLastEdited As Boolean) As Boolean
		Dim sSQLText As String

		If oSymbolList.IsOmniVest Then
			Return False
		End If

		oSymbolList.Script = CSymbolListManager.CreateOmniScript(oSymbolList, True)

		If bKeepLastEdited Then
			sSQLText = String.Format("UPDATE [{0}] SET [Script] = '{1}' WHERE [ListID]={2}", Me.msSQLSymbolListTable, SQLFixup(oSymbolList.Script), oSymbolList.ListID)

		Else
			oSymbolList.LastEdited = VB.Now
			sSQLText = String.Format("UPDATE [{0}] SET [Script] = '{1}', [LastEdited] = #{2}# WHERE [ListID]={3}", Me.msSQLSymbolListTable, SQLFixup(oSymbolList.Script), DateFormatToUS(oSymbolList.LastEdited), oSymbolList.ListID)
		End If

		Return UpdateDBWithListInfo(sSQLText, oSymbolList.ListType)

	End Function

	Public Function LoadOmniScript(ByVal sOmniScript As String, ByVal oSymbolList As CSymbolList, ByVal bIsInitializing As Boolean) As Boolean
		Dim docOmniScript As New XmlDocument
		Dim oXmlElement As XmlElement
		Dim sValue As String

		If ((sOmniScript.Length > 0) And ((sOmniScript.StartsWith("<?xml")) Or (sOmniScript.StartsWith("<OmniScript")))) Then
			Try
				docOmniScript.LoadXml(sOmniScript)
			Catch ex As Exception
				modOTError.Log("{0}: OmniScan script could not be parsed.", ex.Message)
				Return False
			End Try
			If (docOmniScript.InnerXml.Length > 0) Then
				oSymbolList.StartLists.Clear()
				oSymbolList.StartListsInfo.Clear()
				oSymbolList.CriteriaRules.Clear()
				Dim nodOmniScript As XmlNode = docOmniScript.SelectSingleNode("/OmniScript")
				sValue = modXmlUtils.GetXMLValue(nodOmniScript, "@updateInterval")
				If sValue <> String.Empty Then
					oSymbolList.UpdateInterval = StringToIntegerUS(sValue)
				Else : oSymbolList.UpdateInterval = 300        'Default to 300 seconds (5 minutes)
				End If
				sValue = modXmlUtils.GetXMLValue(nodOmniScript, "@updatePeriodically")
				If sValue <> String.Empty Then
					oSymbolList.UpdatePeriodically = StringToIntegerUS(sValue)
				Else : oSymbolList.UpdatePeriodically = TIIf((oSymbolList.BasedOn = "T") Or (oSymbolList.BasedOn = "M"), True, False)
				End If
				sValue = modXmlUtils.GetXMLValue(nodOmniScript, "@sortOrder")
				If sValue <> String.Empty Then
					oSymbolList.SortOrder = sValue
				Else : oSymbolList.SortOrder = "ASC"
				End If
				sValue = modXmlUtils.GetXMLValue(nodOmniScript, "@topMembers")
				If sValue <> String.Empty Then
					oSymbolList.TopSymbolsCount = StringToIntegerUS(sValue)
				Else : oSymbolList.TopSymbolsCount = 50
				End If
				For Each oXmlElement In docOmniScript.SelectNodes("OmniScript/StartLists/StartList[@listID]")
					Dim sListID As String = GetXMLValue(oXmlElement, "@listID")
					Dim sListName As String = GetXMLValue(oXmlElement, "@listName")
					Dim sProfile As String = GetXMLValue(oXmlElement, "@profile")
					If bIsInitializing Then
						Call oSymbolList.AddStartList(sListID, sListName, sProfile)
					Else
						Dim oNewList As CSymbolList = Nothing
						If sProfile <> String.Empty Then
							oNewList = CreateMySymbolsListFromProfile(sListID, sListName, sProfile)
						Else : oNewList = FindListByID(Folders, sListID)
						End If
						If Not oNewList Is Nothing Then
							Call oSymbolList.StartLists.AddList(oNewList)
						End If
					End If
				Next oXmlElement
				Call LoadOmniScriptCriteriaRules(docOmniScript.SelectSingleNode("OmniScript/CriteriaRules"), oSymbolList, False)
				Call LoadOmniScriptSortCriteria(docOmniScript.SelectSingleNode("OmniScript/SortCriterias"), oSymbolList, False)
				Return True
			End If
		End If

		docOmniScript = Nothing
	End Function

	Public Function LoadOmniScriptCriteriaRules(ByVal xmlCriteriaRulesNode As XmlNode, ByRef oSymbolList As CSymbolList, ByVal bImportingList As Boolean) As Boolean
		Dim oXmlElement As XmlElement

		For Each oXmlElement In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
			Dim oCriteriaRule As CCriteriaRule = CreateCriteriaRuleFromXML(oXmlElement, bImportingList)
			If Not oCriteriaRule Is Nothing Then
				Call oSymbolList.CriteriaRules.Add(oCriteriaRule)
			Else
				Return False
			End If
		Next oXmlElement
		Return True

	End Function

	Public Function LoadOmniScriptSortCriteria(ByVal xmlCriteriaRulesNode As XmlNode, ByRef oSymbolList As CSymbolList, ByVal bImportingList As Boolean) As Boolean
		Dim oXmlElement As XmlElement

		If xmlCriteriaRulesNode Is Nothing Then
			Return False
		End If

		For Each oXmlElement In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
			Dim oCriteriaRule As CCriteriaRule = CreateCriteriaRuleFromXML(oXmlElement, bImportingList)
			If Not oCriteriaRule Is Nothing Then
				oSymbolList.SortCriteria = oCriteriaRule
				Return True
			Else
				Return False
			End If
		Next oXmlElement
		Return True

	End Function

	Public Function CreateCriteriaRuleFromXML(ByVal oXmlElement As XmlNode, ByVal bValidateNamedRules As Boolean) As CCriteriaRule

		Dim oNewCriteriaRule As CCriteriaRule = Nothing
		Dim dUpper As Decimal
		Dim dLower As Decimal

		Select Case CInt(GetXMLValue(oXmlElement, "@type"))
			Case enuCriteriaRuleType.enuFundamentalFormula
				oNewCriteriaRule = New CCriteriaRule("")
				oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalFormula
				oNewCriteriaRule.SQLText = oXmlElement.InnerText
				oNewCriteriaRule.RuleText = oXmlElement.InnerText
				oNewCriteriaRule.SymbolCount = VB.IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
				oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
				oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
				oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
			Case enuCriteriaRuleType.enuTechnicalFormula
				oNewCriteriaRule = New CCriteriaRule("")

				Dim sValue As String
				oNewCriteriaRule.SQLText = oXmlElement.InnerText
				oNewCriteriaRule.RuleText = oXmlElement.InnerText
				oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
				oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
				oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
				sValue = GetXMLValue(oXmlElement, "@periodicity")
				If sValue <> String.Empty Then
					oNewCriteriaRule.Timeframe = New CPeriod(Integer.Parse(sValue), Short.Parse(GetXMLValue(oXmlElement, "@compression")))
				Else : oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
				End If
				sValue = GetXMLValue(oXmlElement, "@currentSessionOnly")
				If sValue <> String.Empty Then
					oNewCriteriaRule.UseCurrentSessionOnly = TIIf(Integer.Parse(sValue) = 0, False, True)
				Else : oNewCriteriaRule.UseCurrentSessionOnly = False
				End If
				sValue = GetXMLValue(oXmlElement, "@tradingSession")
				If sValue <> String.Empty Then
					oNewCriteriaRule.TradingSession = Integer.Parse(sValue)
				Else : oNewCriteriaRule.TradingSession = enuTradingSession.RegularTradingSession
				End If
				oNewCriteriaRule.SymbolCount = VB.IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
			Case enuCriteriaRuleType.enuFundamentalRangeBoth

				dUpper = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
				dLower = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
				Dim bPct As Boolean = System.Convert.ToBoolean(VB.IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
				Dim sField As String = GetXMLValue(oXmlElement, "@field")
				Dim sFieldDisplay As String = GetXMLValue(oXmlElement, "@fieldDisplay")
				If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
				oNewCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dUpper, dLower, bPct)
				oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth
				oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
				oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
				oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
				oNewCriteriaRule.SymbolCount = VB.IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
			Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
				dLower = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
				Dim sField As String = GetXMLValue(oXmlElement, "@field")
				Dim sFieldDisplay As String = GetXMLValue(oXmlElement, "@fieldDisplay")
				Dim bPct As Boolean = System.Convert.ToBoolean(VB.IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
				If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
				oNewCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dLower, False, bPct)
				oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
				oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
				oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
				oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
				oNewCriteriaRule.SymbolCount = VB.IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
			Case enuCriteriaRuleType.enuFundamentalField
                Dim sField As String = GetXMLValue(oXmlElement, "@field")
                Dim sFieldDisplay As String = GetXMLValue(oXmlElement, "@fieldDisplay")
                If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                oNewCriteriaRule = New CCriteriaRule(sField, sFieldDisplay)
                oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField
                oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                dUpper = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
                Dim sField As String = GetXMLValue(oXmlElement, "@field")
                Dim sFieldDisplay As String = GetXMLValue(oXmlElement, "@fieldDisplay")
                Dim bPct As Boolean = System.Convert.ToBoolean(VB.IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
                If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                oNewCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dUpper, True, bPct)
                oNewCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                oNewCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                oNewCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                oNewCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuDailyPeriodicity)
                oNewCriteriaRule.SymbolCount = VB.IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
            Case enuCriteriaRuleType.enuBlank
                'do nothing
        End Select

        If (Not oNewCriteriaRule Is Nothing) Then
            oNewCriteriaRule.Name = GetXMLValue(oXmlElement, "@name")
            If (bValidateNamedRules) Then
                Call ValidateCriteriaName(oNewCriteriaRule)
            End If
        End If

        Return oNewCriteriaRule

    End Function

    Private Function GetXMLValue(ByVal nodXmlNode As XmlNode, ByVal sXPath As String) As String
        Dim oXmlNode As XmlNode

        For Each oXmlNode In nodXmlNode.SelectNodes(sXPath)
            Return oXmlNode.Value
        Next oXmlNode
        Return ""

    End Function

    Private Sub ValidateCriteriaName(ByVal oCriteriaRule As CCriteriaRule)
        Dim oSavedRule As CCriteriaRule
        Dim sName As String

        sName = oCriteriaRule.Name
        oSavedRule = CCriteriaRuleLibrary.GetInstance.GetRuleByName(sName)
        If (sName.Length <> 0) Then
            If (oSavedRule Is Nothing) Then
                'add the rule
                Call CCriteriaRuleLibrary.GetInstance().AddSavedRule(sName, oCriteriaRule)
            Else
                If (String.Compare(oCriteriaRule.RuleText, oSavedRule.RuleText, True) <> 0) Then
                    'clear the rule name
                    oCriteriaRule.Name = ""
                End If
            End If
        End If
    End Sub

    Public Shared Function CreateOmniScript(ByVal oSymbolList As CSymbolList, ByVal bIncludeStartDoc As Boolean) As String
        Dim ms As New System.IO.MemoryStream
        'Create an XML document in a string buffer
        Dim xmlOmniScript As New XmlTextWriter(ms, System.Text.Encoding.UTF8)
        Dim x As XmlTextWriter = xmlOmniScript

        If bIncludeStartDoc Then
            x.WriteStartDocument()
        End If
        x.WriteStartElement("OmniScript")
        x.WriteAttributeString("name", oSymbolList.ListName)
        x.WriteAttributeString("id", oSymbolList.ListID)
        x.WriteAttributeString("updateInterval", NumericToUS(oSymbolList.UpdateInterval))
        x.WriteAttributeString("updatePeriodically", TIIf(oSymbolList.UpdatePeriodically, "1", "0"))
        x.WriteAttributeString("sortOrder", oSymbolList.SortOrder)
        x.WriteAttributeString("topMembers", NumericToUS(oSymbolList.TopSymbolsCount))
        Call CSymbolListManager.AddStartListXML(oSymbolList.StartLists, xmlOmniScript)
        Call CSymbolListManager.AddCriteriaRuleXML(oSymbolList.CriteriaRules, xmlOmniScript)
        If (Not oSymbolList.SortCriteria Is Nothing) Then
            Call CSymbolListManager.AddSortCriteriaXML(oSymbolList.SortCriteria, xmlOmniScript)
        End If
        x.WriteEndElement()
        If bIncludeStartDoc Then
            x.WriteEndDocument()
        End If
        x = Nothing
        xmlOmniScript.Flush()

        Dim sw As System.IO.StreamReader = New System.IO.StreamReader(ms)
        'Seek to the beginning of the string (at the memory stream)
        ms.Seek(0, SeekOrigin.Begin)
        'Write the contents of the XML document to the string
        Dim sXmlText As String = sw.ReadToEnd
        'close the writer 
        xmlOmniScript.Close()

        Return sXmlText

    End Function

    Private Shared Sub AddStartListXML(ByVal oStartLists As CSymbolListCollection, ByRef xmlOmniScript As XmlTextWriter)
        Dim oSymbolList As CSymbolList

        Dim x As XmlTextWriter = xmlOmniScript
        x.WriteStartElement("StartLists")
        For Each oSymbolList In oStartLists
            x.WriteStartElement("StartList")
            x.WriteAttributeString("listID", oSymbolList.ListID)
            x.WriteAttributeString("listName", oSymbolList.ListName)
            'only write the profile attribute for static lists to avoid changing the Symbols Validation Result for dyanmic lists
            If oSymbolList.IsStatic Then
                oSymbolList.Profile = If(oSymbolList.Profile <> String.Empty, oSymbolList.Profile, If(goProfile Is Nothing, String.Empty, goProfile.Name))
                x.WriteAttributeString("profile", oSymbolList.Profile)
            End If
            x.WriteEndElement()
        Next oSymbolList
        x.WriteEndElement()
        x = Nothing

    End Sub

    Private Shared Sub AddCriteriaRuleXML(ByVal oCriteriaRules As CCriteriaRuleCollection, ByRef xmlOmniScript As XmlTextWriter)
        Dim oCriteriaRule As CCriteriaRule

        Dim x As XmlTextWriter = xmlOmniScript
        x.WriteStartElement("CriteriaRules")
        For Each oCriteriaRule In oCriteriaRules
            If Not oCriteriaRule.IsBlankRule Then x.WriteRaw(oCriteriaRule.Script)
        Next oCriteriaRule
        x.WriteEndElement()
        x = Nothing

    End Sub

    Private Shared Sub AddSortCriteriaXML(ByVal oSortCriteria As CCriteriaRule, ByRef xmlOmniScript As XmlTextWriter)
        Dim x As XmlTextWriter = xmlOmniScript
        x.WriteStartElement("SortCriterias")
        x.WriteRaw(oSortCriteria.Script)
        x.WriteEndElement()

    End Sub


    Public Function ImportSymbolList(ByRef oFolder As CSymbolListFolder) As CSymbolList
        Dim sFileName As String = ""
        Dim sXMLText As String = ""
        Dim sListsNotLoaded As String = ""
        Dim omniScanNode As XmlNode

        If GetOpenFileName(sFileName, GetOmniScanApplicationDataPath()) Then
            Dim xmlReader As New StreamReader(sFileName)
            sXMLText = xmlReader.ReadToEnd
            xmlReader.Close()

            If Not IsValidOmniScanXML(sXMLText, omniScanNode) Then
                NSMsgBox(TL("Error importing OmniScan List: Invalid OmniScan XML definition"), MsgBoxStyle.Critical, "OmniScan Import")
                Return Nothing
            Else
                If omniScanNode.SelectNodes("SymbolList").Count > 0 Then
                    Dim xmlList As XmlNode = omniScanNode.SelectSingleNode("SymbolList")
                    'the only persistent info we import from a
                    'file is the actual list definition.
                    'we will not asscociate the symbol list
                    'with any Momentum model or include its
                    'start list(s)
                    Dim oNewList As CSymbolList = Me.CreateListFromXML(xmlList, sListsNotLoaded, False)
                    If Not oNewList Is Nothing Then
                        oNewList.FolderID = oFolder.FolderID
                        oNewList.ListID = System.Convert.ToString(GetNewID(True, IOmniScansList.enuListType.eStaticOnlyList))
                        oNewList.ParentListID = oNewList.ListID
                        oNewList.SQLText = "[ScanId]=" + oNewList.ListID
                        oNewList.IsAnalyzed = True
                        If Me.AddListToDB(oNewList) Then
                            oFolder.Lists.AddList(oNewList)
                            If (sListsNotLoaded.Length > 0) Then
                                Call NSMsgBox(TL("Unable to load all of the Starting Population lists.  The following lists were" & vbNewLine & _
                                                 "not loaded from the imported file definition:" & vbNewLine & _
                                                 sListsNotLoaded & vbNewLine & vbNewLine & _
                                                 "These Starting Population lists can be added manually, if available."), _
                                                 MsgBoxStyle.Information, "OmniScan Import")
                            End If
                            Return oNewList
                        Else
                            NSMsgBox(TL("The imported List could not be added to the database."), MsgBoxStyle.Critical, "OmniScan Import")
                            Return Nothing
                        End If
                    Else
                        NSMsgBox(TL("The file '" + sFileName + "'" + vbNewLine + _
                                    "could not be imported correctly."), _
                                    MsgBoxStyle.Exclamation, "OmniScan Import")
                        Return Nothing
                    End If
                Else
                    NSMsgBox(TL("The file '" + sFileName + "'" + vbNewLine + _
                                "does not contain a valid List to import."), _
                                MsgBoxStyle.Exclamation, "OmniScan Import")
                    Return Nothing
                End If

            End If
        End If

        Return Nothing
    End Function

    Public Function ImportScanFromFile(ByVal oFolder As CSymbolListFolder, ByVal sFileName As String, ByVal bSelectInProfile As Boolean) As CSymbolList
        Dim sXMLText As String = ""
        Dim sListsNotLoaded As String = ""
        Dim omniScanNode As XmlNode

        Dim xmlReader As New StreamReader(sFileName)
        sXMLText = xmlReader.ReadToEnd
        xmlReader.Close()

        If Not IsValidOmniScanXML(sXMLText, omniScanNode) Then
            NSMsgBox(TL("Error importing OmniScan List: Invalid OmniScan XML definition"), MsgBoxStyle.Critical, "OmniScan Import")
            Return Nothing
        End If

        If omniScanNode.SelectNodes("SymbolList").Count = 0 Then
            NSMsgBox(TL("The file '" + sFileName + "'" + vbNewLine +
                        "does not contain a valid List to import."),
                        MsgBoxStyle.Exclamation, "OmniScan Import")
            Return Nothing
        End If
        Dim xmlList As XmlNode = omniScanNode.SelectSingleNode("SymbolList")

        Dim sListName As String = GetXMLValue(xmlList, "@listName")
        If Me.FindListByName(sListName) IsNot Nothing Then
            'the user should not be able to import a scan with the same name as an existing scan
            modOTError.Log("{0}: OmniScan scan not imported, a scan with the same name already exists.", sListName)
            Return Nothing
        End If

        'the only persistent info we import from a
        'file is the actual list definition.
        'we will not asscociate the symbol list
        'with any Momentum model or include its
        'start list(s)
        Dim oNewList As CSymbolList = Me.CreateListFromXML(xmlList, sListsNotLoaded, False)
        If oNewList Is Nothing Then
            NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "could not be imported correctly."), MsgBoxStyle.Exclamation, "OmniScan Import")
            Return Nothing
        End If

        oNewList.FolderID = oFolder.FolderID
        oNewList.ListID = System.Convert.ToString(GetNewID(True, IOmniScansList.enuListType.eStaticOnlyList))
        oNewList.ParentListID = oNewList.ListID
        oNewList.SQLText = "[ScanId]=" + oNewList.ListID
        oNewList.IsAnalyzed = bSelectInProfile
        oNewList.LastCalculated = #1/1/1900#
        oNewList.LastEdited = System.DateTime.Now
        If Not Me.AddListToDB(oNewList) Then
            NSMsgBox(TL("The imported List could not be added to the database."), MsgBoxStyle.Critical, "OmniScan Import")
            Return Nothing
        End If
        oFolder.Lists.AddList(oNewList)
        If (sListsNotLoaded.Length > 0) Then
            Call NSMsgBox(TL("Unable to load all of the Starting Population lists.  The following lists were" & vbNewLine & _
                             "not loaded from the imported file definition:" & vbNewLine & _
                             sListsNotLoaded & vbNewLine & vbNewLine & _
                             "These Starting Population lists can be added manually, if available."), _
                             MsgBoxStyle.Information, "OmniScan Import")
        End If
        Return oNewList

    End Function

	Private Function GetOpenFileName(ByRef sFileName As String, ByVal sDefaultPath As String) As Boolean


		Dim dlgFilePicker As New System.Windows.Forms.OpenFileDialog

		dlgFilePicker.InitialDirectory = sDefaultPath
		dlgFilePicker.AddExtension = True
		dlgFilePicker.DefaultExt = "otl"
		dlgFilePicker.Title = "OmniScan List Export"
		dlgFilePicker.Filter = "OmniTrader Symbol List files (*.otl)|*.otl"

		If dlgFilePicker.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			sFileName = dlgFilePicker.FileName
		End If

		dlgFilePicker = Nothing
		Return sFileName.Length > 0

	End Function

    Private Function IsValidOmniScanXML(ByVal sXMLText As String, ByRef oOmniScanNode As XmlNode) As Boolean

        Dim xmlDom As New XmlDocument

        If (sXMLText.Length > 0) And ((sXMLText.StartsWith("<?xml")) Or (sXMLText.StartsWith("<OmniScan"))) Then
            Try
                xmlDom.LoadXml(sXMLText)
                oOmniScanNode = xmlDom.SelectSingleNode("/OmniScan")
            Catch
                oOmniScanNode = Nothing
                Return False
            End Try
        End If

        xmlDom = Nothing
        Return (Not oOmniScanNode Is Nothing)

    End Function

End Class
