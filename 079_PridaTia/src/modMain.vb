Option Strict Off
Option Explicit On

''' <summary>
''' The brokerage engine's globals. goSecurity is the engine's licence check (CSecurity), made by the
''' host before the broker manager (076's SignalsEngine does New PridaTia.CSecurity()); the broker
''' manager re-reads it and clears it on Dispose. The module was in no folder and is written for this
''' project from its callers, with the INI names and the Auto-Trade notice CBrokerManager uses.
''' </summary>
Friend Module modMain
    Friend goSecurity As CSecurity

    ' Where the broker manager keeps the date of the last portfolio update (the brokerage INI)
    Friend Const INI_SECTION_LOG As String = "Log"
    Friend Const INI_ITEM_PORTFOLIO_UPDATED As String = "Portfolio Updated"

    ''' <summary>
    ''' Tells the user of a broker connection change in Auto-Trade mode: an e-mail to the customer
    ''' through the platform's signal watch, and a line in the brokerage log.
    ''' </summary>
    Friend Sub SendAutoTradeEmail(ByVal sMessage As String)
        PelviLix.CLogUtils.LogIt(sMessage)
        If PelviLix.modUtilityMain.goGlobals.OTSignalWatch IsNot Nothing Then
            PelviLix.modUtilityMain.goGlobals.OTSignalWatch.SendEmail(goSecurity.CustomerNumber, "", "", "", "", CallaRo.modLocalize.TL("Auto-Trade"), sMessage, True)
        End If
    End Sub
End Module
