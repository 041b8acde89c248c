''' <summary>
''' Names of the plan windows that are in no folder (ctlTrade imports LanbeRa.modPlanUtil):
''' abs_enuPeriodicities, the periodicity of an options chart as the quick trade window names it.
''' No profile of this program has that periodicity. Written for this project from the one caller.
''' </summary>
Friend Module modPlanUtil

    Friend Enum abs_enuPeriodicities
        eOptions = -99
    End Enum

End Module
