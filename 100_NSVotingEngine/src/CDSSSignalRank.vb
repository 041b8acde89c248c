' Holds one named signal rank: a longs formula and a shorts formula, a sort direction for each,
' and a set of named conditions, kept as one XML file per rank. Load takes the rank name from the
' file name, reads the root attributes and builds one condition subclass for each Condition
' element by its Type code. Save writes the same layout through a temporary file. SaveScripts also
' writes both formulas out as scripts. The two FunctionInstance properties build the matching
' script instances lazily, and DisposeVBA drops them. Each condition carries a name and three
' values, and the subclass chosen only decides its Type code.
Imports NSVotingEngine
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml
Imports CallaRo
Imports PelviLix
Imports CALMEVIA

Namespace Global.NSVotingEngine
Public Class CDSSSignalRank : Implements IDisposable
#Region "Class Members"
    Private msName As String = String.Empty
    ''' <summary>
    ''' Only Load sets this, from the ReadOnly attribute. Save never writes that attribute and does
    ''' nothing while this is True.
    ''' </summary>
    Private mbReadOnly As Boolean '.SR went Read-Only on the file storage!
    Private mdLastModified As Date
#Region "Longs & Shorts Function Names, Instances & Formulas"
    ''' <summary>
    ''' Script names are derived from the rank name, e.g. rank "Trend" gives
    ''' ScriptNameFix("_Trend_Longs"). The named constructor, Rename and Load recompute them, so
    ''' they always follow msName.
    ''' </summary>
    Private msLongsFunctionName As String = String.Empty
    Private moLongsFunctionInstance As CALMEVIA.CVBAIndicator
    Public LongsFormula As String = String.Empty
    Private msShortsFunctionName As String = String.Empty
    Private moShortsFunctionInstance As CALMEVIA.CVBAIndicator
    Public ShortsFormula As String = String.Empty
#End Region
    ''' <summary>
    ''' The field defaults and Reset use True, but Load sets False when the attribute is missing or
    ''' is not "True".
    ''' </summary>
    Public SortingOrderLongsAscending As Boolean = True, SortingOrderShortsAscending As Boolean = True  'Sort (Longs or Shorts) by Signal Rank Ascending or Descending?
    ''' <summary>
    ''' Keyed by condition name, so a name occurs at most once. Load swaps in a new dictionary
    ''' rather than clearing this one.
    ''' </summary>
    Private mcolConditions As New Dictionary(Of String, CDSSSignalRankCondition)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves the name and script names empty. The manager uses this constructor before Load, which
    ''' fills them from the file name.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal sName As String)
        msName = sName
        msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Longs")
        msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Shorts")
    End Sub

#End Region

#Region "Public Destructors"
    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
    End Sub

    ''' <summary>
    ''' Each instance is set back to Nothing after it is disposed, so the next read of either
    ''' FunctionInstance property builds a new one. The manager's Compile calls this for every rank
    ''' after writing its scripts.
    ''' </summary>
    Public Sub DisposeVBA()
        If moLongsFunctionInstance IsNot Nothing Then moLongsFunctionInstance.Dispose() : moLongsFunctionInstance = Nothing
        If moShortsFunctionInstance IsNot Nothing Then moShortsFunctionInstance.Dispose() : moShortsFunctionInstance = Nothing
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return mbReadOnly
        End Get
    End Property

    Public ReadOnly Property LastModified() As Date
        Get
            Return mdLastModified
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list on each call, so adding to it does not change the rank. Use AddCondition
    ''' instead.
    ''' </summary>
    Public ReadOnly Property Conditions As List(Of CDSSSignalRankCondition)
        Get
            Return mcolConditions.Values.ToList
        End Get
    End Property

    ''' <summary>
    ''' Built on first read from UserAppPath, "\VBA", the SignalRank script directory and the longs
    ''' script name, then cached until DisposeVBA.
    ''' </summary>
    Public ReadOnly Property LongsFunctionInstance As CALMEVIA.CVBAIndicator
        Get
            If moLongsFunctionInstance Is Nothing Then
                Dim sPath As String = modAppUtils.UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.SignalRank, String.Empty)
                moLongsFunctionInstance = New CVBAIndicator(sPath & "\" & msLongsFunctionName, False, False)
            End If
            Return moLongsFunctionInstance
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lazy build as LongsFunctionInstance, with the shorts script name.
    ''' </summary>
    Public ReadOnly Property ShortsFunctionInstance As CALMEVIA.CVBAIndicator
        Get
            If moShortsFunctionInstance Is Nothing Then
                Dim sPath As String = modAppUtils.UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.SignalRank, String.Empty)
                moShortsFunctionInstance = New CVBAIndicator(sPath & "\" & msShortsFunctionName, False, False)
            End If
            Return moShortsFunctionInstance
        End Get
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Keeps the name, script names, read-only flag and any script instances. Only the content and
    ''' the sort flags return to their defaults.
    ''' </summary>
    Public Sub Reset()
        mcolConditions.Clear()
        LongsFormula = String.Empty
        ShortsFormula = String.Empty
        SortingOrderLongsAscending = True
        SortingOrderShortsAscending = True
    End Sub

    ''' <summary>
    ''' Only the in-memory name and the derived script names change. The manager deletes the old
    ''' file and saves the rank under the new name.
    ''' </summary>
    Public Sub Rename(ByVal sNewName As String)
        'no need to save - but changed in Manager, after Dialog!
        msName = sNewName
        msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Longs")
        msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Shorts")
    End Sub

    Public Sub AddCondition(ByVal oCondition As CDSSSignalRankCondition)
        ' A condition with the same name replaces the stored one instead of making Add throw.
        If mcolConditions.ContainsKey(oCondition.Name) Then mcolConditions.Remove(oCondition.Name)
        mcolConditions.Add(oCondition.Name, oCondition)
    End Sub

#End Region

#Region "Loading & Saving"

    Public Sub Load(ByVal sFile As String)
        Dim xmlDoc As New XmlDocument
        msName = System.IO.Path.GetFileNameWithoutExtension(sFile)
        ' GetFileNameWithoutExtension drops only the last extension, so "Trend.sr.txt" gives
        ' "Trend.sr", and cutting three characters gives "Trend". This runs before the Try, so a
        ' name shorter than three characters throws to the caller.
        msName = msName.Substring(0, msName.Length - 3) '- ".sr"
        msLongsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Longs")
        msShortsFunctionName = CALMEVIA.CIDE.ScriptNameFix("_" & msName & "_Shorts")
        Try
            Dim xmlSignalRank As XmlNode, xmlConditions As XmlNodeList, xmlCondition As XmlNode
            Dim nType As Integer, oCondition As CDSSSignalRankCondition

            xmlDoc.Load(sFile)
            ' An empty document leaves every other field unchanged, LastModified included.
            If xmlDoc.InnerXml.Length = 0 Then Return
            mdLastModified = System.IO.File.GetLastWriteTime(sFile)
            xmlSignalRank = xmlDoc.SelectSingleNode("/SignalRank")
            ' A Boolean attribute counts as True only when it equals "True" ignoring case. A
            ' missing attribute or any other text gives False.
            mbReadOnly = String.Compare(GetXMLValue(xmlSignalRank, "@ReadOnly"), Boolean.TrueString, True) = 0
            LongsFormula = GetXMLValue(xmlSignalRank, "@LongsFormula")
            ShortsFormula = GetXMLValue(xmlSignalRank, "@ShortsFormula")
            SortingOrderLongsAscending = String.Compare(GetXMLValue(xmlSignalRank, "@SortLongsAscending"), Boolean.TrueString, True) = 0
            SortingOrderShortsAscending = String.Compare(GetXMLValue(xmlSignalRank, "@SortShortsAscending"), Boolean.TrueString, True) = 0
            xmlConditions = xmlDoc.SelectNodes("/SignalRank/Conditions/Condition")
            mcolConditions = New Dictionary(Of String, CDSSSignalRankCondition)(xmlConditions.Count)
            For Each xmlCondition In xmlConditions
                nType = StringToIntegerUS(GetXMLValue(xmlCondition, "@Type"))
                ' These codes match the ones Save writes: 1 is APR, 2 is PPT, and any other value
                ' gives HitRate.
                Select Case nType
                    Case 1
                        oCondition = New CDSSSignalRankConditionAPR(xmlCondition)
                    Case 2
                        oCondition = New CDSSSignalRankConditionPPT(xmlCondition)
                    Case Else   '3
                        oCondition = New CDSSSignalRankConditionHitRate(xmlCondition)
                End Select
                ' Unlike AddCondition, this throws on a repeated name. The catch below logs it and
                ' keeps the conditions added before it.
                mcolConditions.Add(oCondition.Name, oCondition)
            Next
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Public Sub Save(ByVal sFile As String)
        ' The temporary name is appended to the full file name, so "Trend.sr.txt" becomes
        ' "Trend.sr.txttmp".
        Dim oWriter As XmlTextWriter, sTEMPFile As String = sFile & "tmp"
        If mbReadOnly Then Return
        If System.IO.File.Exists(sTEMPFile) Then System.IO.File.Delete(sTEMPFile)
        oWriter = New XmlTextWriter(sTEMPFile, Encoding.UTF8)
        Try
            With oWriter
                .WriteStartDocument()
                XMLNewLine(oWriter, 0)
                .WriteStartElement("SignalRank")
                ' The ReadOnly attribute is not written, so a file saved here loads back as
                ' writable.
                .WriteAttributeString("LongsFormula", LongsFormula)
                .WriteAttributeString("ShortsFormula", ShortsFormula)
                .WriteAttributeString("SortLongsAscending", TIIf(SortingOrderLongsAscending, Boolean.TrueString, Boolean.FalseString))
                .WriteAttributeString("SortShortsAscending", TIIf(SortingOrderShortsAscending, Boolean.TrueString, Boolean.FalseString))
                XMLNewLine(oWriter, 1)
                .WriteStartElement("Conditions")
                For Each oCondition As CDSSSignalRankCondition In mcolConditions.Values
                    XMLNewLine(oWriter, 2)
                    .WriteStartElement("Condition")
                    ' The Type code is chosen by subclass. A plain CDSSSignalRankCondition also
                    ' gets 3 and so loads back as HitRate.
                    If TypeOf oCondition Is CDSSSignalRankConditionAPR Then
                        .WriteAttributeString("Type", "1")
                    ElseIf TypeOf oCondition Is CDSSSignalRankConditionPPT Then
                        .WriteAttributeString("Type", "2")
                    Else
                        .WriteAttributeString("Type", "3")
                    End If
                    ' Condition.Save only adds attributes, so it must run while this Condition
                    ' element is open, after Type and before the end element.
                    oCondition.Save(oWriter)
                    .WriteEndElement() 'Condition
                Next
                XMLNewLine(oWriter, 1)
                .WriteEndElement() 'Conditions
                XMLNewLine(oWriter, 0)
                .WriteEndElement() 'SignalRank
                .WriteEndDocument()
            End With
            ' The target is deleted only after the whole document is in the temp file. The writer
            ' is closed before the rename so the temp file is no longer held open.
            If System.IO.File.Exists(sFile) Then System.IO.File.Delete(sFile)
            oWriter.Close()
            oWriter = Nothing
            FileSystem.Rename(sTEMPFile, sFile)
            ' Refreshed from the renamed file. The manager's Compile uses the newest of these
            ' times across all ranks.
            mdLastModified = System.IO.File.GetLastWriteTime(sFile)
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each name returned by SaveScript goes into colExceptFiles, which the manager's Compile then
    ''' passes to CIDE.DeleteProjectScripts.
    ''' </summary>
    Public Sub SaveScripts(ByVal colExceptFiles As HashSet(Of String))
        colExceptFiles.Add(SaveScript(msLongsFunctionName, LongsFormula))
        colExceptFiles.Add(SaveScript(msShortsFunctionName, ShortsFormula))
    End Sub

    Private Function SaveScript(sFunctionName As String, sScript As String) As String
        ' Line breaks become spaces so the formula forms one line. For example, "Close >" then
        ' CRLF then "Open" becomes "Return Close > Open" after the next step.
        sScript = sScript.Replace(vbCrLf, " ").Trim()
        ' InStr is 1-based, so a result of 1 means the text already starts with Return, matched
        ' ignoring case.
        If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then sScript = "Return " & sScript
        '** this is necessary for the CIDE to see the function as a CIDE function:
        sScript = CALMEVIA.CIDE.GetScriptDirective(enumVBAScriptType.SignalRank) & vbCrLf & sScript

        Return CIDE.SaveScript(enumVBAScriptType.SignalRank, String.Empty, sFunctionName, sScript, True)
    End Function

#End Region

End Class

''' <summary>
''' Holds a name and three values, read from and written to the attributes of one Condition element.
''' </summary>
Public Class CDSSSignalRankCondition : Implements IDisposable
#Region " Class Members "
    Private msName As String
    Public SigsBack As Integer
    Public Comparison As Integer
    Public CompareValue As Single
#End Region

#Region "Construction - Destruction "
    Public Sub New(sName As String)
        msName = sName
    End Sub
    ''' <summary>
    ''' Everything, the name included, comes from the node's attributes.
    ''' </summary>
    Public Sub New(xmlNode As XmlNode)
        Load(xmlNode)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub


#End Region

#Region "Properties"
    ''' <summary>
    ''' There is no setter, so the name is fixed by the constructor or by Load.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Name = msName
        End Get
    End Property
#End Region

#Region "Load"
    Public Sub Load(xmlNode As XmlNode)
        msName = GetXMLValue(xmlNode, "@Name")
        SigsBack = StringToIntegerUS(GetXMLValue(xmlNode, "@SigsBack"))
        Comparison = StringToIntegerUS(GetXMLValue(xmlNode, "@Comparison"))
        CompareValue = StringToNumericUS(GetXMLValue(xmlNode, "@CompareValue"))
    End Sub
#End Region

#Region "Save"
    ''' <summary>
    ''' Writes attributes only. The caller opens the Condition element, writes Type first and closes
    ''' the element afterwards.
    ''' </summary>
    Public Sub Save(ByVal xmlWriter As XmlTextWriter)
        With xmlWriter
            .WriteAttributeString("Name", msName)
            .WriteAttributeString("SigsBack", NumericToUS(SigsBack))
            .WriteAttributeString("Comparison", NumericToUS(Comparison))
            .WriteAttributeString("CompareValue", NumericToUS(CompareValue))
        End With
    End Sub
#End Region
End Class

#Region "Derived Classes"
''' <summary>
''' Adds no members. Being this type is what makes the rank file store Type 1.
''' </summary>
Public Class CDSSSignalRankConditionAPR : Inherits CDSSSignalRankCondition
    Public Sub New(sName As String)
        MyBase.New(sName)
    End Sub
    Public Sub New(xmlNode As XmlNode)
        MyBase.New(xmlNode)
    End Sub
End Class

''' <summary>
''' Adds no members. Files store this type, and any other non-APR, non-PPT condition, as Type 3, and
''' Load turns every unknown code into this type.
''' </summary>
Public Class CDSSSignalRankConditionHitRate : Inherits CDSSSignalRankCondition
    Public Sub New(sName As String)
        MyBase.New(sName)
    End Sub
    Public Sub New(xmlNode As XmlNode)
        MyBase.New(xmlNode)
    End Sub
End Class

''' <summary>
''' Adds no members. Being this type is what makes the rank file store Type 2.
''' </summary>
Public Class CDSSSignalRankConditionPPT : Inherits CDSSSignalRankCondition
    Public Sub New(sName As String)
        MyBase.New(sName)
    End Sub
    Public Sub New(xmlNode As XmlNode)
        MyBase.New(xmlNode)
    End Sub
End Class

#End Region

End Namespace
