''' <summary>
''' Abstract plottable base for functions that fill a Single array from a data provider and
''' indicator library, optionally with explicit parameters, and report success as a Boolean.
''' </summary>
Public MustInherit Class CFloatFunctionBase
    Inherits CPlottableBase

    ' Public Methods
    Public MustOverride Function GetFloatData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean
    Public MustOverride Function GetFloatDataWithParameters(ByVal oDP As CNSDPBase, ByVal afParams() As Single, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean

    ' Protected Constructors
    Protected Sub New()
        MyBase.New()
    End Sub

End Class
