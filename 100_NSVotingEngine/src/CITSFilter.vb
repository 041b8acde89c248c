' Turns a named filter's longs and shorts formulas into boolean VBA scripts and opens the compiled
' functions. Load reads the Enabled and Optimize flags, the two formulas and the parameters from
' XML. SaveScript writes one script file per non-empty formula. ScriptFilesOutdated checks those
' files against a method timestamp. The function names are set by SaveScript, ScriptFilesOutdated
' or BindVBA and read by the two lazy properties, so one of those calls must run before a property
' is first read.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports CallaRo
Imports PrilaVikStoreAPI.CAPIClient
Imports NSEditor
Imports NorriVo
Imports BraveLor
Imports CALMEVIA
Imports PelviLix

Public Class CITSFilter
    Inherits CITSVBACondition
    Implements IDisposable

    'VBA Function
    Private moLongsVBAFunc As CBoolFunctionBase
    Private moShortsVBAFunc As CBoolFunctionBase

    ''' <summary>
    ''' Used only to pick the script directory when opening functions; SaveScript and
    ''' ScriptFilesOutdated use their sMethod argument instead.
    ''' </summary>
    Private msMethodName As String

    Public Enabled As Boolean

    Public Sub New(ByVal sName As String, ByVal sMethodName As String)
        MyBase.New(sName)
        msMethodName = sMethodName
    End Sub

#Region " IDisposable "
    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeVBA()
    End Sub
#End Region

''' <summary>
''' Releases any open functions first, then builds the same names SaveScript writes. For example,
''' sMethod "M", sMarketState "Bull" and Name "F" give "_M_Bull_Filter_Longs_F" before
''' ScriptNameFix.
''' </summary>
Public Sub BindVBA(ByVal sMethod As String, ByVal sMarketState As String)
    DisposeVBA()
    Dim sScriptPath As String = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.eBooleanFunctionScript, msMethodName)
    msLongsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Longs_" & Name)
    moLongsVBAFunc = New CVBAFuncBool(sScriptPath & "\" & msLongsFunctionName)

    sScriptPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.eBooleanFunctionScript, msMethodName)
    msShortsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Shorts_" & Name)
    moShortsVBAFunc = New CVBAFuncBool(sScriptPath & "\" & msShortsFunctionName)
End Sub

''' <summary>
''' Each field is set to Nothing after disposal, so a second call does nothing.
''' </summary>
Public Sub DisposeVBA()
    If Not moLongsVBAFunc Is Nothing Then moLongsVBAFunc.Dispose() : moLongsVBAFunc = Nothing
    If Not moShortsVBAFunc Is Nothing Then moShortsVBAFunc.Dispose() : moShortsVBAFunc = Nothing
End Sub

Public ReadOnly Property LongsVBAFunction() As CBoolFunctionBase
    Get
        ' Creates the function on first use from whatever msLongsFunctionName holds at that
        ' moment.
        If moLongsVBAFunc Is Nothing Then
            Dim sScriptPath As String = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.eBooleanFunctionScript, msMethodName)
            moLongsVBAFunc = New CVBAFuncBool(sScriptPath & "\" & msLongsFunctionName)
        End If

        Return moLongsVBAFunc
    End Get
End Property

Public ReadOnly Property ShortsVBAFunction() As CBoolFunctionBase
    Get
        ' Same lazy creation as the longs property, using msShortsFunctionName.
        If moShortsVBAFunc Is Nothing Then
            Dim sScriptPath As String = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.eBooleanFunctionScript, msMethodName)
            moShortsVBAFunc = New CVBAFuncBool(sScriptPath & "\" & msShortsFunctionName)
        End If
        Return moShortsVBAFunc
    End Get
End Property

Public Sub Load(ByVal oNode As XmlNode)
    ' The comparison ignores case, so "true" and "TRUE" both enable the filter; any other text
    ' gives False.
    Enabled = (String.Compare(GetXMLValue(oNode, "@Enabled"), Boolean.TrueString, True) = 0)
    Optimize = (String.Compare(GetXMLValue(oNode, "@Optimize"), Boolean.TrueString, True) = 0)
    msLongsFormula = GetXMLValue(oNode, "@LongsFormula")
    msShortsFormula = GetXMLValue(oNode, "@ShortsFormula")

    LoadParameters(oNode.SelectNodes("Parameters/Parameter"))
End Sub

''' <summary>
''' Save current object into xml writer
''' </summary>
''' <param name="xmlWriter">Target xml document to save into</param>
Public Overrides Sub Save(ByVal xmlWriter As XmlTextWriter, ByVal nIndent As Integer)
    With xmlWriter
        .WriteStartElement("Filter")
        .WriteAttributeString("Enabled", Enabled.ToString)
        ' Only Enabled is written here; the base class writes the rest inside the same Filter
        ' element.
        MyBase.Save(xmlWriter, nIndent + 1)
        XMLNewLine(xmlWriter, nIndent)
        .WriteEndElement()
    End With
End Sub

Public Function SaveScript(ByVal sMethod As String, ByVal sMarketState As String) As Boolean
    Dim sScript As String
    Dim sParameterScript As String

    sScript = msLongsFormula
    If sScript <> String.Empty Then
        ' Flattens the formula onto one line, so "a > b" then a line break then "And c" becomes "a
        ' > b And c".
        sScript = sScript.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim()

        ' InStr is 1-based, so the formula counts as already returning only when it starts with
        ' Return, in any case. For example, "x > 1" becomes "Return x > 1".
        If Not InStr(sScript, "Return", CompareMethod.Text) = 1 Then
            sScript = "Return " & sScript
        End If

        'Add in the parameter script
        sParameterScript = BuildParametersScript()
        ' Parameter declarations go ahead of the Return line so the formula can use them.
        sScript = sParameterScript & sScript

        sScript = CIDE.GetScriptDirective(enumVBAScriptType.eBooleanFunctionScript) & vbCrLf & sScript

        msLongsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Longs_" & Name)
        CIDE.SaveScript(enumVBAScriptType.eBooleanFunctionScript, sMethod, msLongsFunctionName, sScript,
                                     True, True)
        ' The result is True if at least one script was written and False when both formulas are
        ' empty.
        SaveScript = True
    End If

    sScript = msShortsFormula
    If sScript <> String.Empty Then
        sScript = sScript.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim()

        If Not InStr(sScript, "Return", CompareMethod.Text) = 1 Then
            sScript = "Return " & sScript
        End If

        ' Reuses the longs parameter script; it is built here only when the longs formula was
        ' empty.
        If sParameterScript Is Nothing Then sParameterScript = BuildParametersScript()
        sScript = sParameterScript & sScript

        sScript = CIDE.GetScriptDirective(enumVBAScriptType.eBooleanFunctionScript) & vbCrLf & sScript

        msShortsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Shorts_" & Name)
        CIDE.SaveScript(enumVBAScriptType.eBooleanFunctionScript, sMethod, msShortsFunctionName, sScript,
                                     True, True)
        SaveScript = True
    End If
End Function

Public Function ScriptFilesOutdated(ByVal sMethod As String, ByVal sMarketState As String, ByVal dMethodLastModified As DateTime) As Boolean
    Dim sScriptFile As String

    ' Also sets the function name as a side effect, which the lazy properties later rely on.
    If msLongsFormula <> String.Empty Then
        msLongsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Longs_" & Name)
        sScriptFile = CIDE.GetScriptFile(enumVBAScriptType.eBooleanFunctionScript, sMethod, msLongsFunctionName)
        ' A missing file, or one older than the method's last change, counts as outdated.
        If Not File.Exists(sScriptFile) Then Return True
        If dMethodLastModified > File.GetLastWriteTime(sScriptFile) Then Return True
    End If

    If msShortsFormula <> String.Empty Then
        msShortsFunctionName = CIDE.ScriptNameFix("_" & sMethod & "_" & sMarketState & "_Filter_Shorts_" & Name)
        sScriptFile = CIDE.GetScriptFile(enumVBAScriptType.eBooleanFunctionScript, sMethod, msShortsFunctionName)
        If Not File.Exists(sScriptFile) Then Return True
        If dMethodLastModified > File.GetLastWriteTime(sScriptFile) Then Return True
    End If

    ' Reached when both existing files are current or both formulas are empty.
    Return False
End Function

End Class
