''' <summary>
''' When signals are filled the filled price can be either be the current close or open.
''' </summary>
Public Enum enuFilledPriceType
    ''' <summary>
    ''' Implicit values run from 0 to 3, and FilledWithClose is also the zero default.
    ''' </summary>
    FilledWithClose     '<---- current close vs. DataBar.Fields.Close
    FilledWithOpen      '<---- current close vs. current PeerBarInfo.intraDay.Open
    FilledWithStop
    FilledWithLimit
End Enum
