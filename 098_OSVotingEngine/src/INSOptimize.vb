Option Strict On
Option Explicit On

''' <summary>
''' Marks a strategy block whose parameters COptimizator may optimise.
''' </summary>
Public Interface INSOptimize
End Interface
