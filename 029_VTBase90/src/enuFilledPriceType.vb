''' <summary>
''' The price a fill is taken at, numbered 0 to 3; a default 0 means the close.
''' </summary>
Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum
