' Written for this project from its callers (frmFormulaBuilder raises it; frmCriteriaLibrary, 082,
' 096 and 100 read it): what the formula builder holds when one of its buttons is clicked.
Public Class FormulaBuilderEventArgs
    Inherits EventArgs

    Public ReadOnly FormulaText As String
    Public ReadOnly Description As String
    Public ReadOnly IsDirty As Boolean
    Public ReadOnly Symbol As String
    Public ReadOnly Timeframe As PelviLix.CPeriod
    Public ReadOnly UseCurrentSessionOnly As Boolean
    Public ReadOnly TradingSession As CallaRo.enuTradingSession

    Public Sub New(ByVal sFormulaText As String, ByVal sDescription As String, ByVal bIsDirty As Boolean, ByVal sSymbol As String, ByVal oTimeframe As PelviLix.CPeriod, ByVal bUseCurrentSessionOnly As Boolean, ByVal nTradingSession As CallaRo.enuTradingSession)
        FormulaText = sFormulaText
        Description = sDescription
        IsDirty = bIsDirty
        Symbol = sSymbol
        Timeframe = oTimeframe
        UseCurrentSessionOnly = bUseCurrentSessionOnly
        TradingSession = nTradingSession
    End Sub

End Class
