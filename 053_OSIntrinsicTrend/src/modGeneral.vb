' Names the trace text file for this library as a public constant.
Option Strict On
Option Explicit On
Module modGeneral

  Public Const VBTRACETXTFILE As String = "IntrinsicTrend.txt"


End Module
