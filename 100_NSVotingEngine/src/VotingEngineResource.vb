Option Strict On
Option Explicit On

Namespace Global.NSVotingEngineResource

    ''' <summary>
    ''' The engine's pictures, in no folder of this part: written for this project. The probes and the
    ''' flowchart read them from this class's assembly as NSVotingEngineResource.Long.ico, Short.ico,
    ''' X.ico, Check.ico and drag.cur, the GA Signals and Orders probes as MelleNexResource.Long.ico ... Stop.ico (the
    ''' project file embeds blank placeholders under those names).
    ''' </summary>
    Public Class VotingEngineResource
    End Class

End Namespace
