''' <summary>
''' Plottable base whose subclasses fill a Single array from a data object and an indicator library.
''' </summary>
Public MustInherit Class CFloatFunctionBase
    Inherits CPlottableBase

    Public MustOverride Function GetFloatData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByRef afData() As Single) As Boolean

End Class
