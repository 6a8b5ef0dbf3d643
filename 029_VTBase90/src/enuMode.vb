''' <summary>
''' Application modes numbered implicitly 0 to 11 in declaration order, so reordering members
''' changes their values.
''' </summary>
<System.Runtime.InteropServices.Guid("FF42ACF4-91BB-4033-A825-8131DBDE60B3")> _
Public Enum enuMode
    STARTUP_MODE = 0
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
