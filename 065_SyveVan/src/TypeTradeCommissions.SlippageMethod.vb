' Lists the slippage calculation methods: zero is unknown and one is percent.
Option Strict Off
Option Explicit On

Public Enum enumSlippageMethod
    enuSlippageCalculationUnknown = 0
    enuSlippageCalculationPercent = 1
End Enum
