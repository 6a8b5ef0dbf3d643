' Holds the project name constant and an enumeration of the successive parts of a forex symbol,
' from the first currency through the forward rate to the end.
Option Strict Off
Option Explicit On

Imports OSUtility.modUtilityMain

Module modGeneral
    Friend Const PROJECT_NAME As String = "Dalriza Symbols Translation Utility"
    
    Enum enuForexSymbolState
        enuNone
        enuFirstCurrency
        enuCurrencySeparator
        enuSecondCurrency
        enuContributorSeparator
        enuContributor
        enuForwardRateSeparator
        enuForwardRate
        enuEndOfSymbol
    End Enum
End Module
