' Holds the current trade-plan version as a public string constant.
Option Strict Off
Option Explicit On

Public Module modDBVersions
   Public Const CURRENT_TRADEPLAN_VERSION As String = "2018 PR2S2"
End Module
