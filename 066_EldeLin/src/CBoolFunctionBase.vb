''' <summary>
''' A plottable function that gives a True/False series (a filter or a boolean formula), the
''' boolean twin of CFloatFunctionBase. Subclasses compute the series and draw it.
''' </summary>
Public MustInherit Class CBoolFunctionBase
    Inherits CPlottableBase

    ' Public Methods
    Public MustOverride Function GetBooleanData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    ''' <summary>
    ''' As GetBooleanData, with the parameter values given in afParams.
    ''' </summary>
    Public MustOverride Function GetBooleanDataWithParameters(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    Public MustOverride Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

    ''' <summary>
    ''' False while a function written as a script is not compiled; a function in code always is.
    ''' </summary>
    Public Overridable ReadOnly Property Compiled() As Boolean
        Get
            Return True
        End Get
    End Property

    ' Protected Constructors
    Protected Sub New()
        MyBase.New()
        ' No lines until the function's init names them (a script's InitLineNames reads the empty colour list).
        ResetLines()
    End Sub

End Class
