Imports ADODB
Imports CallaRo.OTException
Imports System.Collections.Specialized
Imports CallaRo.enuPeriodicity
Imports CallaRo.enuEagerLoad
Imports CallaRo.enuTrendMode
Imports System.Xml
Imports PelviLix.modDBUtils
Imports PelviLix.modStringUtils
Imports PelviLix.modXmlUtils
Imports PelviLix.modUtility
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports PelviLix
Imports CallaRo.CBLogging
Imports DorteZo.modDateUtils
Imports CallaRo.OTFieldOrder
Imports CallaRo.enuTriStateExtended
Imports PelviLix.CDateRange
Imports CallaRo.enuOmniScript
Imports PelviLix.CTimer
Imports System.ComponentModel
Partial Public Class CSymbolListManager
	
	''' <summary>
	''' Returns True even when folders or lists are skipped, because rows that fail to save are left
	''' out rather than reported.
	''' </summary>
	Private Function CreateOmniScanObjectsFromXML(ByVal oOmniScanNode As XmlNode, ByVal bForRestore As Boolean) As Boolean
		'**************************************************************************
		'** Routine : Create OmniScan custom list/folder objects from XML config
		'**
		'** Notes   : XML is assumed to be validated for schema compliance prior to invocation.
		'**************************************************************************
		Dim oFolderNode As XmlNode
		Dim oFolder As CSymbolListFolder
		Dim oSymbolListNode As XmlNode
		Dim oSymbolList As CSymbolList
		Dim lFolderCount As Integer
		
		' Each Folder gets a fresh database ID, even on restore. Only list IDs are carried over
		' from the file.
		For Each oFolderNode In oOmniScanNode.SelectNodes("Folder")
			'Create a new Folder object from the Folder node
			oFolder = CreateFolderFromXML(oFolderNode, bForRestore)
			If Not oFolder Is Nothing Then
				'Get new folder db id
				oFolder.FolderID = CStr(GetNewID_DAO(False, enuSymbolListType.SymbolList))
				'The folder's name is assumed to be unique at this point (vs. the DB or other folders in the tree)
				If AddFolderToDB(oFolder) Then
					'Insert the new folder at the top of the folder list (they appear in backwards order because
					' folders are sorted by folder ID in desc order)
					Folders.Insert(lFolderCount, oFolder)
					lFolderCount = lFolderCount + 1
					'Iterate through all lists in the folder
					For Each oSymbolListNode In oFolderNode.SelectNodes("SymbolList")
						'Create symbol list objects for each symbol list
						oSymbolList = CreateListFromXML(oSymbolListNode, String.Empty, bForRestore)
						If Not oSymbolList Is Nothing Then
							'IMPORTANT: At this point oSymbolList is still only in memory. Child lists (in memory only) are dealt with in AddListToDB
							oSymbolList.FolderID = oFolder.FolderID
							' An ID is drawn here only when the list has none. That happens on
							' import, or on a restore whose backup had an empty listID.
							If oSymbolList.ListID.Length <= 0 Then
								oSymbolList.ListID = CStr(GetNewID(True, enuSymbolListType.SymbolList))
							End If
							oSymbolList.ParentListID = oSymbolList.ListID 'This is a top level list, so ParentListID is always equal to ListID
							oSymbolList.LastCalculated = Nothing 'Flag list for recalc
							oSymbolList.SQLText = "[ScanId]=" & oSymbolList.ListID 'only lists that have been saved can have SQLText yet
							If AddListToDB(oSymbolList) Then 'Do not set Count property because when adding child lists then AdjustListCount recursion will overwrite count on the parent list with the total of this list.
								'Add to folder's list collection. Folder should not sort until all lists are added so we bypass the Add method.
								oFolder.AddList(oSymbolList)
							End If
						End If
					Next oSymbolListNode
				End If
			End If
		Next oFolderNode
		
		' This runs only after the loop, so every list from the file exists before start-list
		' references are converted.
		ConvertStartListsToObjects(Folders, True)
		CreateOmniScanObjectsFromXML = True
	End Function
	
	Private Function CreateFolderFromXML(ByVal oFolderNode As XmlNode, ByVal bForRestore As Boolean) As CSymbolListFolder
		Dim oFolder As CSymbolListFolder
		
		' The name from the file is passed through FindNewFolderName against the current Folders
		' collection before it is used.
		oFolder = New CSymbolListFolder(FindNewFolderName(Folders, GetXMLValue(oFolderNode, "@folderName")))
		' Anything other than "0" reads as True, so a missing or empty attribute makes the folder
		' viewable, editable and deletable. The writer emits "-1" or "0".
		oFolder.IsViewable = (GetXMLValue(oFolderNode, "@isViewable") <> "0")
		oFolder.IsEditable = (GetXMLValue(oFolderNode, "@isEditable") <> "0")
		oFolder.IsDeletable = (GetXMLValue(oFolderNode, "@isDeletable") <> "0")
		
		CreateFolderFromXML = oFolder
	End Function
	
	Private Function CreateListFromXML(ByVal xmlSymbolListNode As XmlNode, ByRef sStartListsNotFound As String, ByVal bForRestore As Boolean) As CSymbolList
		'**************************************************************************
		'** Routine : Create an OmniScan custom list object from XML config node
		'**
		'** Notes   : XML is assumed to be validated for schema compliance prior to invocation.
		'**************************************************************************
		Dim oStartListNode As XmlElement
		Dim sListID As String
		Dim sListName As String
		Dim sProfileName As String
		Dim oStartList As CSymbolList
		
		' The list name is passed through FindNewListName before use, so it can differ from the
		' listName in the file.
		CreateListFromXML = New CSymbolList(FindNewListName(GetXMLValue(xmlSymbolListNode, "@listName"), False))
		
		'ID: force to zero when creating from XML. DB ID will be assigned on initial save.
		'Exception: assign the original list ID when restoring from BU.
		If bForRestore Then
			' On restore the original ID is kept so start lists and SQLText that refer to it still
			' match.
			CreateListFromXML.ListID = GetXMLValue(xmlSymbolListNode, "@listID")
		End If
		CreateListFromXML.ListType = enuSymbolListType.SymbolList
		CreateListFromXML.Description = CreateListFromXML.ListName
		'List count and matches are set during list aggregated analysis
		CreateListFromXML.Count = 0
		
		CreateListFromXML.BasedOn = GetXMLValue(xmlSymbolListNode, "@basedOn")
		Dim sValue As String
		
		sValue = GetXMLValue(xmlSymbolListNode, "@periodicity")
		' A periodicity that is missing or not numeric leaves the constructor's default in place.
		' The same applies to compression below.
		If IsNumeric(sValue) Then
			CreateListFromXML.Periodicity = CInt(sValue)
		End If
		
		sValue = GetXMLValue(xmlSymbolListNode, "@compression")
		If IsNumeric(sValue) Then
			CreateListFromXML.Compression = CInt(sValue)
		End If
		
		CreateListFromXML.IsViewable = (GetXMLValue(xmlSymbolListNode, "@isViewable") <> "0")
		CreateListFromXML.IsEditable = (GetXMLValue(xmlSymbolListNode, "@isEditable") <> "0")
		CreateListFromXML.IsDeletable = (GetXMLValue(xmlSymbolListNode, "@isDeletable") <> "0")
		'isClonable - ignored for now. Every list is clonable. Imported lists are never cloned.
		CreateListFromXML.IsAnalyzed = Not bForRestore 'New lists must be analyzed. Restored lists flagged for analysis in LoadProfileLists.
		CreateListFromXML.IsAlwaysAnalyzed = False
		
		'These are only imported/exported when exporting these XML lines from an OmniScript.
		For Each oStartListNode In xmlSymbolListNode.SelectNodes("OmniScript/StartLists/StartList")
			sListID = GetXMLValue(oStartListNode, "@listID")
			sListName = GetXMLValue(oStartListNode, "@listName")
			sProfileName = GetXMLValue(oStartListNode, "@profile")
			' On restore, start lists are stored by ID, name and profile without any lookup. On
			' import, each one must resolve to a profile list or an existing list, or it is
			' reported as not found.
			If bForRestore Then
				'Restore is unique: no validation other than whether these lists are the DB. And no lazy load/autoanalyze either.
				CreateListFromXML.AddStartList(sListID, sListName, sProfileName)
			Else
				If sProfileName <> String.Empty Then
					oStartList = CreateMySymbolsListFromProfile(sListID, sListName, sProfileName) 'this validates that profile exists
				Else
					' An ID of zero or less, or one that is not numeric, means the start list can
					' no longer be found.
					If IsNumeric(sListID) AndAlso CInt(sListID) > 0 Then
						oStartList = FindListByIDForImport(sListID, sListName) 'this validates that list exists in DB and list name
					Else
						oStartList = Nothing 'startlists present but not valid anymore
					End If
				End If
				
				If Not oStartList Is Nothing Then
					CreateListFromXML.StartLists.AddList(oStartList)
				Else
					' Each missing start list adds one line with a tab in front. For a list named
					' Gap that is vbTab & "Gap" & vbCrLf.
					sStartListsNotFound = sStartListsNotFound & vbTab & sListName & vbCrLf
				End If
			End If
		Next oStartListNode
		
		Dim oCriteriaRuleNode As XmlElement
		For Each oCriteriaRuleNode In xmlSymbolListNode.SelectNodes("OmniScript/CriteriaRules/CriteriaRule") 'was CriteriaRules/CriteriaRule
			'Create criteria objects for each symbol list specific criteria rules
			'add to the list's critRules
			Dim oCriteriaRule As New CCriteriaRule("")
			oCriteriaRule = CreateCriteriaRuleFromXML(oCriteriaRuleNode, True)
			
			' Counts from the source are not trusted. They are rebuilt when the list is analyzed.
			oCriteriaRule.SymbolCount = 0
			CreateListFromXML.CriteriaRules.Add(oCriteriaRule)
		Next 'oCriteriaRuleNode
		
		'Read the OmniScript (for newer lists using the schema)
		If bForRestore Then
			' A restore keeps the stored OmniScript verbatim. An import instead rebuilds it from
			' the list's properties, so its structure matches this version.
			CreateListFromXML.Script = xmlSymbolListNode.SelectSingleNode("OmniScript").OuterXml
		Else
			'Set the list type and the criteria structure given the new field based or skeleton script
			CreateListFromXML.Script = CreateOmniScript(CreateListFromXML, True)
		End If
		
		'Scan and criteria description and sort criteria
		'Remember the XML has already been validated and fortified by modXMLList with a valid schema, so we don't need to validate property values or defaults.
		Dim oOmniScriptNode As XmlNode
		oOmniScriptNode = xmlSymbolListNode.SelectSingleNode("OmniScript")
		sValue = GetXMLValue(oOmniScriptNode, "@updateInterval")
		' Defaults when an attribute is absent: an interval of 300, periodic updates only for
		' lists based on "T" or "M", sort order "ASC", and 50 top members.
		If sValue <> String.Empty Then
			CreateListFromXML.UpdateInterval = StringToIntegerUS(sValue)
		Else
			CreateListFromXML.UpdateInterval = 300
		End If
		sValue = GetXMLValue(oOmniScriptNode, "@updatePeriodically")
		If sValue <> String.Empty Then
			CreateListFromXML.UpdatePeriodically = (StringToIntegerUS(sValue) <> 0)
		Else
			CreateListFromXML.UpdatePeriodically = CBool(TIIf((CreateListFromXML.BasedOn = "T") Or (CreateListFromXML.BasedOn = "M"), True, False))
		End If
		sValue = GetXMLValue(oOmniScriptNode, "@sortOrder")
		If sValue <> String.Empty Then
			CreateListFromXML.SortOrder = sValue
		Else
			CreateListFromXML.SortOrder = "ASC"
		End If
		sValue = GetXMLValue(oOmniScriptNode, "@topMembers")
		If sValue <> String.Empty Then
			CreateListFromXML.TopSymbolsCount = StringToIntegerUS(sValue)
		Else
			CreateListFromXML.TopSymbolsCount = 50
		End If
		
		LoadOmniScriptSortCriteria(xmlSymbolListNode.SelectSingleNode("OmniScript/SortCriterias"), CreateListFromXML, False)
	End Function
	
	Private Function BackupSymbolLists(ByVal oFolderColl As CSymbolListFolderCollection, ByVal bManual As Boolean) As Boolean
		Dim sBackupData As String = ""
		Dim sOTLFilePath As String = ""
		Dim sWriter As StreamWriter
		
		' If the export fails, any earlier backup file is left as it was.
		If Not CreateXMLListDefinition(sBackupData, oFolderColl) Then
			NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")
			BackupSymbolLists = False
			Exit Function
		End If
		
		If DirectoryExists(GetOmniScanApplicationDataPath) Then
			' Manual and automatic backups use separate files, so one never overwrites the other.
			' A new backup of the same kind replaces the old file.
			sOTLFilePath = GetOmniScanApplicationDataPath & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")
			sWriter = New StreamWriter(sOTLFilePath)
			Try
				' backup for first time
				sWriter.Write(sBackupData)
				sWriter.Flush()
			Finally
				sWriter.Close()
			End Try
			BackupSymbolLists = True
		Else
			NSMsgBox("Export path not found. The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")
			BackupSymbolLists = False
		End If
	End Function
	
	Private Function ExportSymbolLists(ByVal oSymbolList As CSymbolList, ByVal bSilent As Boolean) As Boolean
		NSMsgBox("The OmniScan list '" & oSymbolList.ListName & "'" & vbCrLf & "failed to export correctly.", MsgBoxStyle.Exclamation, "OmniScan Export")
	End Function
	
	Private Function ExportSymbolLists(ByVal oSymbolListCol As CSymbolListCollection, ByVal bSilent As Boolean) As Boolean
		'**************************************************************************
		'** Routine : Export custom symbol lists to an XML flat file
		'**
		'** Notes   : No XML validation needed, this info comes direct from the db.
		'**************************************************************************
		Dim sBackupData As String = ""
		Dim sDefaultFileName As String = ""
		
		' "OmniScanListBackup" is the dialog's default only for more than one list. A single list
		' uses its own file name.
		If Not CreateXMLListDefinition(sBackupData, oSymbolListCol) Then
			NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Export")
			ExportSymbolLists = False
			Exit Function
		End If
		
		If oSymbolListCol.Count > 1 Then
			sDefaultFileName = "OmniScanListBackup"
		Else
			sDefaultFileName = oSymbolListCol.Item(0).ListFileName
		End If
		If SaveXMLListDefinition(sBackupData, sDefaultFileName, False) Then
			ExportSymbolLists = True
		Else
			ExportSymbolLists = False
		End If
	End Function
	
	Private Function SaveXMLListDefinition(ByVal sXMLListDefinition As String, ByVal sDefaultFileName As String, ByVal bEncode As Boolean) As Boolean
		Dim sOTLFilePath As String = ""
		
		' A cancelled dialog returns False and writes nothing.
		If GetSaveFileName(sOTLFilePath, GetOmniScanApplicationDataPath, sDefaultFileName) Then
			Dim sWriter As StreamWriter
			sWriter = New StreamWriter(sOTLFilePath)
			Try
				sWriter.Write(sXMLListDefinition)
				sWriter.Flush()
			Finally
				sWriter.Close()
			End Try
			SaveXMLListDefinition = True
		End If
	End Function
	
	Private Function GetOmniScanApplicationDataPathV1() As String
		'**************************************************************************
		'** Routine : Get OmniScan Application Data Path, under Common AppData
		'**
		'**************************************************************************
		Dim sPath As String = ""
		
		sPath = UserAppPath & "\OmniScan\"
		' If the folder cannot be created, UserAppPath is returned instead, so the files land
		' there.
		If Not Directory.Exists(sPath) Then
			Try
				Directory.CreateDirectory(sPath)
			Catch
				sPath = UserAppPath
			End Try
		End If
		
		GetOmniScanApplicationDataPathV1 = sPath
	End Function
	
	Private Function GetOmniScanApplicationDataPath() As String
		'**************************************************************************
		'** Routine : Get OmniScan Application Data Path, under Common AppData
		'**
		'**************************************************************************
		Dim sPath As String = ""
		
		sPath = GetCommonApplicationDirectory & "\OmniScan\"
		If Not Directory.Exists(sPath) Then
			Try
				Directory.CreateDirectory(sPath)
			Catch
				sPath = UserAppPath & "\"
			End Try
		End If
		
		GetOmniScanApplicationDataPath = sPath
	End Function
	
	Private Function GetSaveFileName(ByRef sFileName As String, ByVal sDefaultPath As String, sDefaultFileName As String) As Boolean
		'**************************************************************************
		'** Routine : Get a filename to save OmniScan Config file
		'**
		'** Trace   : Upgraded to VB.NET
		'**************************************************************************
		Dim dlgSave As New SaveFileDialog()
		
		sFileName = ""
		
		'Update dialog box properties
		With dlgSave
			.InitialDirectory = sDefaultPath
			.AddExtension = True
			' Exports use .otl, while backups use .osb.
			.DefaultExt = "otl"
			.Title = "OmniScan List Export"
			.FileName = sDefaultFileName
			.Filter = "OmniTrader Symbol List files (*.otl)|*.otl"
			
			'Show the Save File dialog box and set the file name
			If .ShowDialog = DialogResult.OK Then
				sFileName = .FileName
			End If
			
		End With
		
		' This is False when the user cancels, because sFileName stays empty.
		GetSaveFileName = (sFileName.Length > 0)
	End Function
	
	Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oSymbolLists As CSymbolListCollection) As Boolean
		'**************************************************************************
		'** Routine : Creates an XML list string from collection of symbol lists
		'**
		'** Inum s   : None
		'**
		'**************************************************************************
		Dim oStreamOut As New MemoryStream()
		Dim oStreamReader As StreamReader
		Dim oWriter As New XmlTextWriter(oStreamOut, System.Text.Encoding.UTF8)
		Dim oSymbolList As CSymbolList
		
		With oWriter
			CreateXMLOmniScanNode(oWriter)
			For Each oSymbolList In oSymbolLists
				CreateXMLSymbolListNode(oWriter, oSymbolList, True, True)
			Next
			.WriteEndDocument()
			'End the OmniScan Node
		End With
		' Flush pushes buffered XML into the memory stream. The rewind then starts reading from
		' the XML declaration, because the writer left the position at the end.
		oWriter.Flush()
		
		'Get the content of the file
		oStreamReader = New StreamReader(oStreamOut)
		oStreamOut.Seek(0, SeekOrigin.Begin)
		sXMLListDefinition = oStreamReader.ReadToEnd()
		
		'Close XmlTextWriter
		oWriter.Close()
		
		' The declaration and root element are always written, so this does not catch a list that
		' failed partway.
		CreateXMLListDefinition = (sXMLListDefinition.Length > 0)
	End Function
	
	Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oFolderColl As CSymbolListFolderCollection) As Boolean
		'**************************************************************************
		'** Routine : Creates an XML list string from collection of symbol list folders
		'**
		'** Notes   : Folders include ALL their children lists.
		'**************************************************************************
		Dim oStreamOut As New MemoryStream()
		Dim oStreamReader As StreamReader
		Dim oWriter As New XmlTextWriter(oStreamOut, System.Text.Encoding.UTF8)
		Dim oFolder As CSymbolListFolder
		
		With oWriter
			CreateXMLOmniScanNode(oWriter)
			For Each oFolder In oFolderColl
				If Not CreateXMLFolderNode(oWriter, oFolder, True, True) Then
					oWriter.Close()
					CreateXMLListDefinition = False
					Exit Function
				End If
			Next
			' WriteEndDocument also closes every element still open, including the OmniScan root,
			' which is never closed explicitly.
			.WriteEndDocument()
		End With
		oWriter.Flush()
		
		'Get the content of the file
		oStreamReader = New StreamReader(oStreamOut)
		oStreamOut.Seek(0, SeekOrigin.Begin)
		sXMLListDefinition = oStreamReader.ReadToEnd()
		
		'Close XmlTextWriter
		oWriter.Close()
		
		CreateXMLListDefinition = (sXMLListDefinition.Length > 0)
	End Function
	
	Private Function CreateXMLOmniScanNode(ByRef xmlWriter As XmlTextWriter) As Boolean
		'**************************************************************************
		'** Routine : Creates an OmniScan XML node for export
		'**
		'** Notes   : This one just should not happen and is not recoverable.
		'**************************************************************************
		Dim oStreamOut As New MemoryStream()
		
		Try
			With xmlWriter
				.WriteStartDocument()
				.WriteStartElement("OmniScan")
				' "version" labels the file format, not the application.
				.WriteAttributeString("version", "1.0")
				.WriteAttributeString("lastUpdated", DateFormatToUS(Now))
			End With
			
			CreateXMLOmniScanNode = True
		Catch ex As Exception
			CreateXMLOmniScanNode = False
		End Try
	End Function
	
	Private Function CreateXMLFolderNode(ByRef xmlWriter As XmlTextWriter, ByVal oFolder As CSymbolListFolder, ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean) As Boolean
		'**************************************************************************
		'** Routine : Add an XML folder node to the XML writer
		'**
		'** Notes   : This one just should not happen and is not recoverable.
		'**************************************************************************
		Dim oFolderNode As XmlElement
		
		Try
			With xmlWriter
				.WriteStartElement("Folder")
				.WriteAttributeString("folderName", oFolder.FolderName)
				.WriteAttributeString("folderID", oFolder.FolderID)
				.WriteAttributeString("isViewable", CStr(IIf(oFolder.IsViewable, "-1", "0")))
				.WriteAttributeString("isEditable", CStr(IIf(oFolder.IsEditable, "-1", "0")))
				.WriteAttributeString("isDeletable", CStr(IIf(oFolder.IsDeletable, "-1", "0")))
				.WriteAttributeString("isAnalyzed", CStr(IIf(oFolder.IsAnalyzed, "-1", "0")))
				'Add contained lists
				If bAddChildren Then
					If oFolder.Lists.Count > 0 Then
						Dim oSymbolList As CSymbolList
						For Each oSymbolList In oFolder.Lists
							CreateXMLSymbolListNode(xmlWriter, oSymbolList, True, True)
						Next oSymbolList
					End If
				Else
					'We don't support just turning off entirely the Folder node. No parent folders, no lists.
				End If
				
				' When bCloseNode is False the Folder element stays open, so the caller can append
				' more children before closing it.
				If bCloseNode Then .WriteEndElement()
			End With
			
			CreateXMLFolderNode = True
		Catch ex As Exception
			CreateXMLFolderNode = False
		End Try
	End Function
	
	Private Sub CreateXMLSymbolListNode(ByRef xmlWriter As XmlTextWriter, ByVal oSymbolList As CSymbolList, ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean)
		'**************************************************************************
		'** Routine ...: Creates an XML node containing crucial symbol list data to aid in backup/restore functionality
		'**
		'** Inum s      : None
		'**
		'** Notes      :
		'**************************************************************************
		
		With xmlWriter
			.WriteStartElement("SymbolList")
			.WriteAttributeString("listName", oSymbolList.ListName)
			.WriteAttributeString("listID", oSymbolList.ListID)
			.WriteAttributeString("count", oSymbolList.CountText)
			.WriteAttributeString("basedOn", oSymbolList.BasedOn)
			.WriteAttributeString("compression", oSymbolList.Compression.ToString)
			.WriteAttributeString("periodicity", CInt(oSymbolList.Periodicity).ToString)
			.WriteAttributeString("isViewable", CStr(IIf(oSymbolList.IsViewable, "-1", "0")))
			.WriteAttributeString("isEditable", CStr(IIf(oSymbolList.IsEditable, "-1", "0")))
			.WriteAttributeString("isDeletable", CStr(IIf(oSymbolList.IsDeletable, "-1", "0")))
			.WriteAttributeString("isClonable", CStr(IIf(oSymbolList.IsClonable, "-1", "0")))
			.WriteAttributeString("isAnalyzed", CStr(IIf(oSymbolList.IsAnalyzed, "-1", "0")))
			.WriteAttributeString("isAlwaysAnalyzed", CStr(IIf(oSymbolList.IsAlwaysAnalyzed, "-1", "0")))
			'**** We may want to swap out SQL now that we should already have a valid OmniScript (but before then?)
			.WriteElementString("SQLText", If(oSymbolList.IsQueryBased, oSymbolList.SQLTextBasic, "0=1"))
			
			'Write the list's OmniScript
			.WriteRaw(CreateOmniScript(oSymbolList, False))
			
			'Add contained lists
			If bAddChildren Then
				If oSymbolList.HasChildren Then
					Dim oChildList As CSymbolList
					For Each oChildList In oSymbolList.Lists
						CreateXMLSymbolListNode(xmlWriter, oChildList, True, True)
					Next oChildList
				End If
			End If
			
			If bCloseNode Then .WriteEndElement()
		End With
	End Sub
	
	Public Function BackupOmniScan(ByVal bManual As Boolean) As Boolean
		Return ExportAllCustomLists(bManual)
	End Function
	
	Public Function OmniScanBackupExists(ByVal bManual As Boolean) As Boolean
		'**************************************************************************
		'** Routine : Returns whether an initial OmniScan backup was performed
		'**
		'** Inum s   : OmniScan List type
		'**
		'** Notes   : Assumes that backup process is manual by default
		'**************************************************************************
		
		OmniScanBackupExists = File.Exists(GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb"))
	End Function
	
	Public Function RestoreFromBackup(ByVal bManual As Boolean, ByVal bForce As Boolean, ByVal bSilent As Boolean, ByVal bRecalculate As Boolean, ByVal bCleanupListsFields As Boolean, ByVal bOTBackup As Boolean) As Boolean
		'**************************************************************************
		'** Routine : Restore OmniScan to last backup
		'**
		'** Inum s   : Manual flag
		'**
		'** Notes   : Assumes that backup process is manual by default
		'**************************************************************************
		
		Dim sBUFilePath As String
		Dim oFolder As CSymbolListFolder
		Dim lFolderIndex As Integer
		Dim sCustomFields As StringCollection
		Dim oProgress As frmBatchDownload = Nothing
		
		If bOTBackup Then
			sBUFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")
		Else
			sBUFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")
		End If
		
		If Not File.Exists(sBUFilePath) Then
			If Not bSilent Then
				ShowRestoreFailedMessage("No OmniScan backup file was found.")
			End If
			RestoreFromBackup = False
			Exit Function
		End If
		
		' bForce or bSilent skips the confirmation. Automated test runs answer Yes without showing
		' the dialog.
		If Not bSilent And Not bForce Then
			Dim nCode As MsgBoxResult
			
			If goGlobals.AutoTesting Or CIni.LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False) Then
				nCode = MsgBoxResult.Yes
			Else
				' DefaultButton2 makes No the default answer, so pressing Enter does not start a
				' destructive restore.
				nCode = NSMsgBox("The OmniScan Restore process will revert your custom scans" & vbCrLf & "and folders to the last saved backup definition." & vbCrLf & vbCrLf & "Any changes made since the last backup will be lost." & vbCrLf & vbCrLf & "Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "OmniScan Restore")
			End If
			If nCode <> MsgBoxResult.Yes Then
				RestoreFromBackup = False
				Exit Function
			End If
		End If
		
		'********** RESTORE OMNISCAN BACKUP (CUSTOM SCANS and FOLDERS) **********
		
		goProcess.ProcessMajor = TL("Performing OmniScan restore...")
		goMouse.Busy()
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		If Not bSilent Then
			oProgress = New frmBatchDownload
			oProgress.Initialize(TL("Import OmniScan Lists"), Nothing)
			oProgress.ProgressFileEnabled = False
			oProgress.SetCancelable(False)
			oProgress.SetCancelVisible(False)
			' The progress window is parented to the main window, and the main window is disabled
			' while the restore runs. The Finally block enables it again.
			SetParent(oProgress.Handle, gnAppWindow)
			CenterWindow(oProgress.Handle, gnAppWindow, True)
			oProgress.Show()
			oProgress.Refresh()
			If gnAppWindow <> 0 Then
				EnableWindow(gnAppWindow, False)
			End If
		End If
		
		' An Exit Function inside this Try still runs the Finally block, so the cursor, the
		' progress window and the main window are always restored.
		Try
			SetProgressOverall(oProgress, 0)
			
			'Cleanup references to deleted fields in existing lists
			If bCleanupListsFields Then
				SetStatusMessage(oProgress, TL("Cleaning up the database..."))
				If CleanupListFields(sCustomFields) Then
					RemoveFields(sCustomFields)
				Else
					CompactSymbolsDatabase(GlobalCountry, enuSymbolType.Symbol)
				End If
				' Progress advances by fixed steps of 10, 5, 5 and 5.
				If Not oProgress Is Nothing Then SetProgressOverall(oProgress, oProgress.ProgressOverall + 10)
			End If
			
			'Backup the existing data
			SetStatusMessage(oProgress, TL("Backing up the existing data..."))
			' The tables are copied before anything is deleted. Each failure path below then puts
			' these copies back.
			CreateBackupDBTables()
			If Not oProgress Is Nothing Then SetProgressOverall(oProgress, oProgress.ProgressOverall + 5)
			
			'Delete all custom lists
			SetStatusMessage(oProgress, TL("Removing existing custom lists and folders..."))
			' This walks backwards so the indexes of folders not yet visited stay valid if
			' DeleteFolder removes entries from Folders.
			For lFolderIndex = Folders.Count - 1 To 0 Step -1
				oFolder = Folders(lFolderIndex)
				If IsNumeric(oFolder.FolderID) Then
					' Only folders with a negative numeric ID are deleted. All other folders are
					' left in place.
					If Integer.Parse(oFolder.FolderID) < 0 Then
						If Not DeleteFolder(oFolder, True) Then
							RestoreBackupDBTables()
							If bSilent Then
								Log("Error accessing user database..")
							Else
								ShowRestoreFailedMessage("Error accessing user database..")
							End If
							RestoreFromBackup = False
							Exit Function
						End If
					End If
				End If
			Next lFolderIndex
			If Not oProgress Is Nothing Then SetProgressOverall(oProgress, oProgress.ProgressOverall + 5)
			
			'Restore the custom lists (creating the appropriate folders as well)
			SetStatusMessage(oProgress, TL("Restoring the lists from the backup file..."))
			If Not RestoreBackupFile(sBUFilePath) Then
				RestoreBackupDBTables()
				If bSilent Then
					Log("Invalid OmniScan XML definition")
				Else
					ShowRestoreFailedMessage("Invalid OmniScan XML definition")
				End If
				RestoreFromBackup = False
				Exit Function
			End If
			
			'Delete the backup db data we just retrieved
			SetStatusMessage(oProgress, TL("Deleting the backup data..."))
			' The backup copies are dropped only after the file has been rebuilt successfully.
			DeleteBackupDBTables()
			If Not oProgress Is Nothing Then SetProgressOverall(oProgress, oProgress.ProgressOverall + 5)
			
			'Should we recalculate the lists?
			If bRecalculate Then
				AnalyzeAllLists(True, True, oProgress)
			End If
			
		Finally
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			goMouse.Done()
			If Not bSilent Then
				' oProgress exists only when not silent, which is the same condition this check
				' uses.
				oProgress.Terminate()
				oProgress.Dispose()
				If gnAppWindow <> 0 Then
					EnableWindow(gnAppWindow, True)
				End If
			End If
		End Try
		
		RestoreFromBackup = True
	End Function
	
	Private Function RestoreBackupFile(ByVal sFilePath As String) As Boolean
		'**************************************************************************
		'** Routine : Restore OmniScan from an XML backup list file
		'**
		'** Inum s   : None
		'**
		'** Notes   :
		'**************************************************************************
		Dim oStreamReader As StreamReader
		Dim sXMLListDefinition As String = ""
		Dim xmlOmniScanNode As XmlNode
		
		' A missing file returns False, the default value of the function.
		If File.Exists(sFilePath) Then
			oStreamReader = New StreamReader(sFilePath)
			sXMLListDefinition = oStreamReader.ReadToEnd()
			oStreamReader.Close()
			If Not IsValidOmniScanXML(sXMLListDefinition, xmlOmniScanNode) Then
				RestoreBackupFile = False
			Else
				RestoreBackupFile = CreateOmniScanObjectsFromXML(xmlOmniScanNode, True)
				' Analyzed flags are set from the profile recordset only when a profile is loaded
				' and its lists have been read.
				If Not goProfile Is Nothing Then
					If Not mrsProfileLists Is Nothing Then
						SetListsAnalyzedFlag()
					End If
				End If
			End If
		End If
	End Function
	
	Private Sub CreateBackupDBTables()
		'**************************************************************************
		'** Routine : Create backup database tables
		'**
		'** Inum s   : None
		'**
		'** Notes   : This is to backup the existing data in the custom lists
		'**           in case the import fails partially into the database
		'**************************************************************************
		Dim sSQL As String
		
		' SELECT ... INTO creates its target table, so any leftover backup tables are dropped
		' first.
		DeleteBackupDBTables()
		sSQL = "SELECT * INTO [" & msSQLSymbolListTableBackup & "] FROM [" & msSQLSymbolListTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
		sSQL = "SELECT * INTO [" & msSQLSymbolFolderTableBackup & "] FROM [" & msSQLSymbolFolderTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
	End Sub
	
	Private Sub RestoreBackupDBTables()
		'**************************************************************************
		'** Routine : Restore backup database tables
		'**
		'** Inum s   : None
		'**
		'** Notes   : This is to restore the existing data in the custom lists
		'**           in case the import fails partially into the database
		'**************************************************************************
		Dim sSQL As String
		
		sSQL = "DELETE * FROM [" & msSQLSymbolListTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
		sSQL = "DELETE * FROM [" & msSQLSymbolFolderTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
		sSQL = "INSERT INTO [" & msSQLSymbolListTable & "] SELECT * FROM [" & msSQLSymbolListTableBackup & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
		sSQL = "INSERT INTO [" & msSQLSymbolFolderTable & "] SELECT * FROM [" & msSQLSymbolFolderTableBackup & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)
		' The copies are removed once they have been put back, so the next backup starts clean.
		DeleteBackupDBTables()
	End Sub
	
	Private Sub DeleteBackupDBTables()
		'**************************************************************************
		'** Routine : Delete backup database tables
		'**
		'** Inum s   : None
		'**
		'** Notes   :
		'**************************************************************************
		Dim sSQL As String
		
		' TableExists checks make this safe to call when no backup exists, as happens on the first
		' restore.
		If DBSystemLists.TableExists(msSQLSymbolListTableBackup) Then
			sSQL = "DROP TABLE [" & msSQLSymbolListTableBackup & "]"
			DBSystemLists.ExecuteNonQuery(sSQL)
		End If
		If DBSystemLists.TableExists(msSQLSymbolFolderTableBackup) Then
			sSQL = "DROP TABLE [" & msSQLSymbolFolderTableBackup & "]"
			DBSystemLists.ExecuteNonQuery(sSQL)
		End If
	End Sub
	
	Private Sub ShowRestoreFailedMessage(ByVal sReason As String)
		'**************************************************************************
		'** Routine : Restore failed
		'**
		'** Inum s   : None
		'**
		'** Notes   : The db roll back contains the last change or the list prior to the last
		'**           list deletion
		'**************************************************************************
		
		If sReason.Length > 0 Then
			' A blank line separates the reason from the support text. An empty reason adds
			' nothing.
			sReason = sReason & vbCrLf & vbCrLf
		End If
		NSMsgBox("The OmniScan Restore process failed." & vbCrLf & vbCrLf & sReason & "For help with this feature, please contact Customer Support.", MsgBoxStyle.Critical, "OmniScan Restore")
	End Sub
End Class
