Imports System.Runtime.InteropServices

<Guid("6CADDCAF-BE14-4D9D-ABB5-71870E26AD5E")> _
Public Enum enuMode
    ''' <summary>
    ''' Values are implicit, starting at 0 for STARTUP_MODE. Reordering the members changes their
    ''' numbers.
    ''' </summary>
    STARTUP_MODE
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
End Enum
