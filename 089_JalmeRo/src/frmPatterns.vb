Imports CallaRo
Imports PelviLix

''' <summary>
''' The pattern settings form that CPatternManager.EditSettings opens for the pattern-recognition
''' edition (the patterns licence without CPRM3): frmPatternsCPRM3 on the settings that this edition
''' has, its statistics filter left out as frmPatternsCPRM3 leaves it out without CPRM4. The form
''' was in no folder and is written for this project from EditSettings' calls.
''' </summary>
Friend Class frmPatterns
    Inherits frmPatternsCPRM3

    Friend Overloads Sub Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings,
            ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility,
            ByVal nBarsToRun As Integer, ByVal nRightEdge As Integer, ByVal nPivotTerm As enuTerm, ByVal bDisplayForming As Boolean, ByVal nAssistantTextColor As Integer,
            ByVal bFibonacciST As Boolean, ByVal bFibonacciMT As Boolean, ByVal bFibonacciLT As Boolean)
        MyBase.Initialize(sSettingsPath, atPatterns, nAssistantVisibility, nPatternVisibility, nBarsToRun, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor,
                          bFibonacciST, bFibonacciMT, bFibonacciLT, 0, 0, 0, 0, 0, False,
                          modUtilityMain.goGlobals.MainPeriodicity, modUtilityMain.goGlobals.MainCompression, Nothing, Nothing, Nothing)
    End Sub

    Friend Overloads Sub GetDisplaySettings(ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByRef nPatternVisibility As CPatternPlotManager.enuPatternVisibility,
            ByRef nBarsToRun As Integer, ByRef nRightEdge As Integer, ByRef nPivotTerm As enuTerm, ByRef bDisplayForming As Boolean, ByRef nAssistantTextColor As Integer,
            ByRef bFibonacciST As Boolean, ByRef bFibonacciMT As Boolean, ByRef bFibonacciLT As Boolean)
        MyBase.GetDisplaySettings(nAssistantVisibility, nPatternVisibility, nBarsToRun, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor,
                                  bFibonacciST, bFibonacciMT, bFibonacciLT, 0, 0, 0, 0, 0, False, Nothing)
    End Sub
End Class
