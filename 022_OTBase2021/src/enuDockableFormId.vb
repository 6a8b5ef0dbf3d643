''' <summary>
''' Identifies dockable forms, with enuInvalid as 0 and the forms following implicitly as 1 to 9.
''' </summary>
Public Enum enuDockableFormId
    enuInvalid = 0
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
