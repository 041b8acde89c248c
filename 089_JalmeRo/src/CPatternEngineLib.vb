''' <summary>
''' The pattern engine's entry point for the programs that host it (076's SignalsEngine creates it
''' beside 100's CVotingEngineLib and 079's CBrokerEngineLib): it opens the engine's error log. The
''' class was in no folder (its IDs are in modGUIDs) and is written for this project from its caller.
''' </summary>
<ComClass(CPatternEngineLibClassId, CPatternEngineLibInterfaceId)>
Public Class CPatternEngineLib

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        CallaRo.modOTError.InitError(sPath, sLogFileName)
    End Sub

End Class
