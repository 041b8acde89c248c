Imports CallaRo

''' <summary>
''' The pattern settings form that CPatternManager.EditSettings opens for a user without the
''' patterns and CPRM3 licences: frmPatterns without the patterns' visibility (LoadSettings holds it
''' at the right edge for this user) and the bars to analyse, which this form does not hand back.
''' The form was in no folder and is written for this project from EditSettings' calls.
''' </summary>
Friend Class frmPatternsNoPRCM
    Inherits frmPatterns

    Friend Overloads Sub Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings,
            ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility,
            ByVal nRightEdge As Integer, ByVal nPivotTerm As enuTerm, ByVal bDisplayForming As Boolean, ByVal nAssistantTextColor As Integer,
            ByVal bFibonacciST As Boolean, ByVal bFibonacciMT As Boolean, ByVal bFibonacciLT As Boolean)
        MyBase.Initialize(sSettingsPath, atPatterns, nAssistantVisibility, nPatternVisibility, goPatternMgr.MaxBarsToRun, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor,
                          bFibonacciST, bFibonacciMT, bFibonacciLT)
        fraPatterns.Visible = False
        fraAnalyzeSettings.Visible = False
    End Sub

    Friend Overloads Sub GetDisplaySettings(ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByRef nRightEdge As Integer, ByRef nPivotTerm As enuTerm,
            ByRef bDisplayForming As Boolean, ByRef nAssistantTextColor As Integer,
            ByRef bFibonacciST As Boolean, ByRef bFibonacciMT As Boolean, ByRef bFibonacciLT As Boolean)
        MyBase.GetDisplaySettings(nAssistantVisibility, Nothing, 0, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor, bFibonacciST, bFibonacciMT, bFibonacciLT)
    End Sub
End Class
