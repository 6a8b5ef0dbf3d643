Option Strict On
Option Explicit On

Partial Public MustInherit Class CSignalsExBase

    ''' <summary>
    ''' The most recent signal added to the list; IOTSignalsEx.LastSignal reads it.
    ''' </summary>
    Public MustOverride ReadOnly Property LastSignal() As enuSignals

End Class
