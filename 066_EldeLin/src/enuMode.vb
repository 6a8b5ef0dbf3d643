' Program modes numbered 0 to 11 by member order.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("EC8C6DA9-91C3-4AC6-A723-96B74E55A556")> Public Enum enuMode
  STARTUP_MODE
  REAL_MODE
  LAB_MODE
  GAME_MODE
  AUTO_MODE
  WELCOME_MODE
  MARKET_MODE
  SIGNALS_MODE
  TRADES_MODE
  ''' <summary>
  ''' Value 9; removing it would renumber the two modes after it.
  ''' </summary>
  REMOTE_MODE_OBSOLETE
  SIMULATION_MODE
  HOT_STRATEGY_FINDER_MODE
End Enum
