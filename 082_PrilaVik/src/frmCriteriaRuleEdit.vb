''' <summary>
''' Form whose read-only property maps whichever of three option buttons is checked to an
''' edit-option enum value.
''' </summary>
Public Class frmCriteriaRuleEdit
    Inherits CallaRo.frmBase

    Public ReadOnly Property SelectedEditOption() As enuCriteriaRuleEditOptions
        Get
            ' The first checked button in the listed order wins; if none is checked, the property
            ' returns the enum's zero default.
            Select Case True
                Case optLocalCopy.Checked
                    SelectedEditOption = enuCriteriaRuleEditOptions.enuEditLocalCopy
                Case optEditGlobal.Checked
                    SelectedEditOption = enuCriteriaRuleEditOptions.enuEditGlobalFormula
                Case optReplace.Checked
                    SelectedEditOption = enuCriteriaRuleEditOptions.enuReplaceFromLibrary
            End Select
        End Get
    End Property
End Class
