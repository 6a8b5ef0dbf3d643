''' <summary>
''' Declares a named measure that computes a value from a data object and an indicator library up to
''' a given end record. Transform reports success as Boolean and passes the value and maximum back
''' ByRef. The Guid fixes its COM identity.
''' </summary>
<System.Runtime.InteropServices.Guid("F184A807-E13A-492D-8B51-D9A2AB48AA2B")> _
Public Interface INSMeasure

    ReadOnly Property Name() As String
    ReadOnly Property DisplayName() As String
    ''' <summary>
    ''' Default indexed property, so callers can write oMeasure(n) to get or set a parameter.
    ''' </summary>
    Default Property Parameter(ByVal nParameter As Short) As Single

    ReadOnly Property PositiveThreshold() As Single
    ReadOnly Property NegativeThreshold() As Single

    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean

    ''' <summary>
    ''' Declared directly rather than through IDisposable, so a Using block cannot call it and
    ''' callers must invoke it themselves.
    ''' </summary>
    Sub Dispose()
End Interface
