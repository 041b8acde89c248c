' Holds one market filter's settings and saves or loads them as attributes of a MarketFilter root
' element in an XML file. The filter name comes from the file name or the constructor. The script
' function name is "_" plus that name, passed through CIDE.ScriptNameFix, and Rename and Load keep
' the two in step. SaveScript turns Formula into a script for the manager to compile.
' FunctionInstance then loads that script lazily, and DisposeVBA drops it so the next access
' rebuilds it.
Imports NSVotingEngine
Imports System.Runtime.InteropServices.Marshal, VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports System.IO

Namespace Global.NSVotingEngine
Public Class CDSSMarketFilter
    Implements IDisposable

    Private msName As String
    Private mbReadOnly As Boolean
    Private mdLastModified As Date
    Private msFunctionName As String
    ''' <summary>
    ''' Created on first read of FunctionInstance and cleared by DisposeVBA, so a recompiled script
    ''' is picked up on the next read.
    ''' </summary>
    Private moFunctionInstance As CVBAIndicator

    Public Ordinal As Integer
    Public Symbol As String
    Public Formula As String
    Public Timeframe As Integer
    Public MaxLongs As Integer
    Public MaxShorts As Integer

    Public MinLongsPerc As Single
    Public MaxLongsPerc As Single

    Public Sub New()
    End Sub

    Public Sub New(ByVal sName As String)
        msName = sName
        msFunctionName = CIDE.ScriptNameFix("_" & sName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
    End Sub

    Public Sub DisposeVBA()
        If moFunctionInstance IsNot Nothing Then
            moFunctionInstance.Dispose()
            moFunctionInstance = Nothing
        End If
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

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

    Public ReadOnly Property FunctionInstance() As CVBAIndicator
        Get
            If moFunctionInstance Is Nothing Then
                ' The folder is UserAppPath plus "\VBA" plus the script directory CIDE gives for
                ' the DSS market filter script type, and the file name is msFunctionName.
                Dim sPath As String = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.evstDSSMarketFilter, "")
                moFunctionInstance = New CVBAIndicator(sPath & "\" & msFunctionName, False, False)
            End If
            Return moFunctionInstance
        End Get
    End Property

    ''' <summary>
    ''' Clears only the public settings; the name, read-only flag and LastModified keep their
    ''' values.
    ''' </summary>
    Public Sub Reset()
        Ordinal = 0
        Symbol = String.Empty
        Formula = String.Empty
        Timeframe = 0
        MaxLongs = 0
        MaxShorts = 0
        MaxLongsPerc = 0F
        MinLongsPerc = 0F
    End Sub

    Public Sub Rename(ByVal sNewName As String)
        msName = sNewName
        msFunctionName = CIDE.ScriptNameFix("_" & msName)
    End Sub

    Public Sub Load(ByVal sFile As String)
        Dim oDoc As New Xml.XmlDocument
        Dim oMFNode As Xml.XmlNode

        ' These steps run outside the Try, so a file name too short for the Substring below throws
        ' to the caller instead of being logged.
        msName = Path.GetFileNameWithoutExtension(sFile)
        ' Removes the inner ".mf" part: for "Trend.mf.txt" GetFileNameWithoutExtension gives
        ' "Trend.mf", and dropping the last three characters leaves "Trend".
        msName = msName.Substring(0, msName.Length - 3)
        msFunctionName = CIDE.ScriptNameFix("_" & msName)

        Try
            oDoc.Load(sFile)
            ' An empty document returns here with the settings and LastModified left as they were.
            If oDoc.InnerXml.Length = 0 Then Return

            mdLastModified = IO.File.GetLastWriteTime(sFile)

            oMFNode = oDoc.SelectSingleNode("/MarketFilter")
            ' The ReadOnly attribute counts only when it equals "True" in any letter case; a
            ' missing or other value leaves the filter writable.
            mbReadOnly = (String.Compare(GetXMLValue(oMFNode, "@ReadOnly"), Boolean.TrueString, True) = 0)

            Ordinal = StringToIntegerUS(GetXMLValue(oMFNode, "@Ordinal"))
            Symbol = GetXMLValue(oMFNode, "@Symbol")
            Formula = GetXMLValue(oMFNode, "@Formula")
            Timeframe = StringToIntegerUS(GetXMLValue(oMFNode, "@Timeframe"))
            MaxLongs = StringToIntegerUS(GetXMLValue(oMFNode, "@MaxLongs"))
            MaxShorts = StringToIntegerUS(GetXMLValue(oMFNode, "@MaxShorts"))
            MaxLongsPerc = StringToNumericUS(GetXMLValue(oMFNode, "@MaxLongsPerc"))
            MinLongsPerc = StringToNumericUS(GetXMLValue(oMFNode, "@MinLongsPerc"))

        Catch ex As Exception
            ' Fields parsed before the failing attribute keep their new values, and the rest keep
            ' their old ones.
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Public Sub Save(ByVal sFile As String)
        Dim oWriter As Xml.XmlTextWriter
        ' For "Trend.mf.txt" the output is first written to "Trend.mf.txttmp", so a failed write
        ' leaves the existing file untouched.
        Dim sTmp As String = sFile & "tmp"

        ' Read-only filters are never written; the manager relies on this and keeps their files
        ' when it clears the folder.
        If mbReadOnly Then Return

        If File.Exists(sTmp) Then File.Delete(sTmp)
        oWriter = New Xml.XmlTextWriter(sTmp, System.Text.Encoding.UTF8)

        Try
            With oWriter

                .WriteStartDocument()

                XMLNewLine(oWriter, 0)
                .WriteStartElement("MarketFilter")
                .WriteAttributeString("Ordinal", NumericToUS(Ordinal))
                .WriteAttributeString("Timeframe", NumericToUS(Timeframe))
                .WriteAttributeString("Symbol", Symbol)
                .WriteAttributeString("Formula", Formula)
                .WriteAttributeString("MaxLongs", NumericToUS(MaxLongs))
                .WriteAttributeString("MaxShorts", NumericToUS(MaxShorts))
                .WriteAttributeString("MaxLongsPerc", NumericToUS(MaxLongsPerc))
                .WriteAttributeString("MinLongsPerc", NumericToUS(MinLongsPerc))
                XMLNewLine(oWriter, 0)
                .WriteEndElement()

                .WriteEndDocument()
            End With

            '
            'Replace original file with temp file
            '
            If File.Exists(sFile) Then File.Delete(sFile)
            ' The writer must be closed before the rename, because it still holds the temporary
            ' file open.
            oWriter.Close()
            oWriter = Nothing
            FileSystem.Rename(sTmp, sFile)

            ' LastModified is refreshed from the new file, so the manager's Compile sees the
            ' latest save time.
            mdLastModified = IO.File.GetLastWriteTime(sFile)

        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            ' Closes the writer only when an exception happened before it was closed and set to
            ' Nothing above.
            If oWriter IsNot Nothing Then oWriter.Close()
        End Try
    End Sub

    Public Sub SaveScript(ByVal colExceptFiles As HashSet(Of String))
        Dim sFormula As String = Formula

        ' Line breaks become spaces so the formula is a single expression, and "Return " is added
        ' unless the text already starts with "Return" in any case; for example, "Close > Open"
        ' becomes "Return Close > Open".
        sFormula = sFormula.Replace(vbCrLf, " ").Trim
        If InStr(sFormula, "Return", CompareMethod.Text) <> 1 Then
            sFormula = "Return " & sFormula
        End If

        sFormula = CIDE.GetScriptDirective(enumVBAScriptType.evstDSSMarketFilter) & vbCrLf & sFormula

        ' The value CIDE.SaveScript returns goes into colExceptFiles, which the manager's Compile
        ' passes to CIDE.DeleteProjectScripts so that this script is kept.
        colExceptFiles.Add(CIDE.SaveScript(enumVBAScriptType.evstDSSMarketFilter, "", msFunctionName, sFormula, True))
    End Sub
End Class
End Namespace
