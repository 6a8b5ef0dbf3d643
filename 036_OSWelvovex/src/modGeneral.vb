' Holds float bounds and a filter-ignore value shared project-wide.
Imports EldeLin.BasicFunctions

Module modGeneral
    Friend Const FLT_FLOOR As Single = -3.4028235E+38F
    Friend Const FLT_CEILING As Single = 3.4028235E+38F
    Friend Const IGNOREFILTERPARAM As Single = 999999

End Module
