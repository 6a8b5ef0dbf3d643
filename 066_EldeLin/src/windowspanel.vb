' Tile directions 0 to 3 and a tile-or-cascade choice, 0 or 1, for window arrangement; neither
' enum has a COM Guid.
Option Explicit On
Option Strict On
'***************************************************************
'  Windows Manager related objects
'***************************************************************
Public Enum enuTileMode
  enuTileModeTop
  enuTileModeBottom
  enuTileModeLeft
  enuTileModeRight
End Enum

Public Enum enuWindowsPanelFunctions
  enuWindowsPanelFunctionTile
  enuWindowsPanelFunctionCascade
End Enum
