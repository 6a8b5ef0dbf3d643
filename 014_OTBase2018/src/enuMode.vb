<System.Runtime.InteropServices.GuidAttribute("EE744A4B-6BD7-45B4-9E08-F8E3C6742D76")> _
Public Enum enuMode

    ' Defined usage types.
    ' These values correspond to the focus list mode radio buttons
    STARTUP_MODE = 0
    ''' <summary>
    ''' Values 0 to 11 are explicit, so reordering the lines does not change any value.
    ''' </summary>
    REAL_MODE = 1
    LAB_MODE = 2
    GAME_MODE = 3
    AUTO_MODE = 4
    WELCOME_MODE = 5
    MARKET_MODE = 6
    SIGNALS_MODE = 7
    TRADES_MODE = 8

    REMOTE_MODE = 9
    SIMULATION_MODE = 10
    HOT_STRATEGY_FINDER_MODE = 11
End Enum
