' Which price fills an order, 0 to 3, with no COM Guid.
Option Explicit On
Option Strict On

Public Enum enuFilledPriceType
    FilledWithClose
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum
