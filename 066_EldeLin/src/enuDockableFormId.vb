' Dockable forms, implicitly 0 to 9, with enuInvalid as the zero default.
Option Explicit On
Option Strict On

Public Enum enuDockableFormId
    enuInvalid
    enuPortfolio
    enuOptionChain
    enuWatchList
    enuFocusList
    enuQuickTrade
    enuMoneyZone
    enuSeasonality
    enuPairTrader
    enuOmniLanguageEditor

End Enum
