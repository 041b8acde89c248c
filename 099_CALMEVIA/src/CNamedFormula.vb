' Holds one named formula and turns its text into two forms: a single line for display, and a file
' layout that uses VB line continuations. CreateFileText builds the file body from the script
' directive, description and symbol comment lines, then a Return of the file-form text.
' NamedFormulaEventArgs carries a formula, plus its former name when the event needs one.
Imports CallaRo
Public Class CNamedFormula
    Public FilePath As String = ""
    Public FormulaName As String = ""
    Public FormulaText As String = ""
    Public Description As String = ""
    Public Symbol As String = ""
    Public IsEditable As Boolean = True
    Public IsDeletable As Boolean = True
    Public IsClonable As Boolean = True
    Public IsTechnical As Boolean = True
    ''' <summary>
    ''' Only the name is set. The text fields stay empty and all four flags stay True.
    ''' </summary>
    Public Sub New(ByVal sFormulaName As String)
        FormulaName = sFormulaName
    End Sub
    Public Sub New(ByVal sFilePath As String, ByVal sFormulaName As String, ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String)
        FilePath = sFilePath
        FormulaName = sFormulaName
        FormulaText = sFormulaText
        Description = sDescription
        Symbol = sSymbol
    End Sub
    ''' <summary>
    ''' This overload leaves FilePath and Symbol empty.
    ''' </summary>
    Public Sub New(ByVal sFormulaName As String, ByVal sFormulaText As String, ByVal sDescription As String, ByVal bIsEditable As Boolean, ByVal bIsDeletable As Boolean, ByVal bIsClonable As Boolean, ByVal bIsTechnical As Boolean)
        FormulaName = sFormulaName
        FormulaText = sFormulaText
        Description = sDescription
        IsEditable = bIsEditable
        IsDeletable = bIsDeletable
        IsClonable = bIsClonable
        IsTechnical = bIsTechnical
    End Sub
    Public ReadOnly Property FormulaDisplayText As String
        Get
            Dim sText As String = FormulaText
            ' Continuations are replaced before bare line breaks. Otherwise their " _" would be
            ' left in the single-line text.
            sText = Replace(sText, " _" & vbCrLf, " ")
            sText = Replace(sText, vbCrLf, " ")
            sText = Replace(sText, vbCr, " ")
            sText = Replace(sText, vbLf, " ")
            sText = Replace(sText, vbTab, " ")
            Return sText
        End Get
    End Property
    Public ReadOnly Property FormulaFileText As String
        Get
            Dim sText As String = FormulaText
            ' Existing continuations are first stripped back to plain breaks so they are not
            ' doubled. For example, "a _" + CrLf + "b" becomes "a" + CrLf + "b", then "a _" + CrLf
            ' + "b" again, not "a _ _" + CrLf + "b". Only CrLf breaks get a continuation marker.
            sText = Replace(sText, " _" & vbCrLf, vbCrLf)
            sText = Replace(sText, vbCrLf, " _" & vbCrLf)
            Return sText
        End Get
    End Property
    Public Function CreateFileText() As String
        Dim sText As String
        sText = CIDE.GetScriptDirective(enumVBAScriptType.vsNamedFormula)
        sText &= vbCrLf
        sText &= "'#Description: " & Description
        sText &= vbCrLf
        sText &= "'#Symbol: " & Symbol
        sText &= vbCrLf
        ' No line break follows the Return line.
        sText &= "Return " & FormulaFileText
        Return sText
    End Function
    ''' <summary>
    ''' FilePath and FormulaName are not copied, so the target keeps its own identity.
    ''' </summary>
    Public Sub CopyTo(ByRef oNamedFormula As CNamedFormula)
        With oNamedFormula
            .FormulaText = FormulaText
            .Symbol = Symbol
            .Description = Description
            .IsEditable = IsEditable
            .IsDeletable = IsDeletable
            .IsClonable = IsClonable
            .IsTechnical = IsTechnical
        End With
    End Sub
End Class
Public Class NamedFormulaEventArgs
    Inherits EventArgs
    Public NamedFormula As CNamedFormula
    Public OldName As String
    Public Sub New(ByVal oNamedFormula As CNamedFormula)
        NamedFormula = oNamedFormula
    End Sub
    Public Sub New(ByVal oNamedFormula As CNamedFormula, ByVal sOldName As String)
        NamedFormula = oNamedFormula
        OldName = sOldName
    End Sub
End Class
