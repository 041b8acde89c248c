' Written for this project from its callers (CFormulaBuildingBlocksMgr, ctlFormulaBuildingBlocks,
' CFormulaBuildingBlockOmniLanguage, 082's CCriteriaRuleLibrary): one block of the formula builder,
' a price field, operator, language function or saved formula, and the text it inserts.
Public Class CFormulaBuildingBlock

    Public ReadOnly Category As String
    Public ReadOnly LongName As String
    Public ReadOnly ShortName As String
    Public ReadOnly LongFormula As String
    Public ReadOnly ShortFormula As String
    Public ReadOnly enuLongOrShort As Editor.CProperty.enuLongsShorts
    Public ReadOnly DefaultParams As String
    Public ReadOnly DataParams As String
    Public ReadOnly UseShortNameOnly As Boolean
    Public ReadOnly CodeBehind As String
    Public ReadOnly MemberType As Reflection.MemberTypes
    ''' <summary>The user types (Editor.Enums.UserType flags) that do not see this block</summary>
    Public enuExcludedUserTypes As Editor.Enums.UserType

    Public Sub New(ByVal sCategory As String, ByVal sLongName As String, ByVal sShortName As String, ByVal sLongFormula As String, ByVal sShortFormula As String, ByVal enuLongOrShort As Editor.CProperty.enuLongsShorts, ByVal sDefaultParams As String, ByVal sDataParams As String, ByVal bUseShortNameOnly As Boolean, ByVal sCodeBehind As String, Optional ByVal enuMemberType As Reflection.MemberTypes = Reflection.MemberTypes.Field)
        Category = sCategory
        LongName = sLongName
        ShortName = sShortName
        LongFormula = sLongFormula
        ShortFormula = sShortFormula
        Me.enuLongOrShort = enuLongOrShort
        DefaultParams = sDefaultParams
        DataParams = sDataParams
        UseShortNameOnly = bUseShortNameOnly
        CodeBehind = sCodeBehind
        MemberType = enuMemberType
    End Sub

    ''' <summary>
    ''' The text inserted into the formula: a saved formula's own code where only code is asked for,
    ''' else the long or short name (the short one where the block takes no other), and for a
    ''' function its data series and then its default parameters in brackets, e.g. "ADX(H,L,C,14)".
    ''' </summary>
    Public Overridable Function GetBlockText(ByVal bUseLongName As Boolean, ByVal bAddDefaultParams As Boolean, ByVal bCodeOnly As Boolean, ByVal bAddDataParam As Boolean) As String
        If bCodeOnly AndAlso CodeBehind.Length > 0 Then Return CodeBehind
        Dim sText As String = If(bUseLongName AndAlso Not UseShortNameOnly, LongFormula, ShortFormula)
        Dim colParams As New List(Of String)
        If bAddDataParam AndAlso DataParams.Length > 0 Then colParams.Add(DataParams)
        If bAddDefaultParams AndAlso DefaultParams.Length > 0 Then colParams.Add(DefaultParams)
        If MemberType = Reflection.MemberTypes.Method AndAlso colParams.Count > 0 Then sText &= "(" & String.Join(",", colParams) & ")"
        Return sText
    End Function

End Class
