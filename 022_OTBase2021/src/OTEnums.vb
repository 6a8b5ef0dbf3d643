' Declares COM-visible enums for line drawing flag sets, leverage mode and time zones. The time
' zone enum has first and last aliases that bound its range, so its members can be iterated.
Imports System.Runtime.InteropServices

<GuidAttribute("24F31E10-AD46-48E0-9317-C1D2FD9F251E")>
Public Enum enuLineFlags As Short
    ' Flags used to draw corner or center
    B = 1 << 1 Or 1 << 2 Or 1 << 4  ' Corner Box Draw AND use for center lines 
    ''' <summary>
    ''' Worked out, B = 2 Or 4 Or 16 = 22 and BF = 2 Or 4 Or 32 = 38. Both share bits 1 and 2 and
    ''' differ only in bit 4 versus bit 5.
    ''' </summary>
    BF = (1 << 1 Or 1 << 2 Or 1 << 5)
End Enum



<GuidAttribute("B2D5FB22-8959-41B3-A723-FD5A66E1AA61")>
Public Enum enuLeverageMode
    '' Used to mark that leveraging is disabled
    enuInvalid = -1
    '' Used to mark that leveraging is not yet defined
    enuNotSet = 0
    ''' <summary>
    ''' The enabled modes take positive values, apart from the -1 and 0 states above.
    ''' </summary>
    enuIncreaseNumberOfTrades = 1
    enuIncreaseTradeSize = 2
End Enum

<GuidAttribute("ACC8C8C4-5711-4187-A7A7-A4BED2FC0850")>
Public Enum enuNSTimeZone As Integer
    ''' <summary>
    ''' At -1, enuTZInvalid stays outside the enuTZFirst to enuTZLast range.
    ''' </summary>
    enuTZInvalid = -1
    enuTZFirst = 0
    ''' <summary>
    ''' enuTZSystem is an alias of enuTZFirst at 0, so the implicit count starts with enuTZDateline
    ''' = 1.
    ''' </summary>
    enuTZSystem = enuTZFirst
    enuTZDateline
    enuTZSamoa
    enuTZHawaiian
    enuTZAlaskan
    enuTZPacific
    enuTZMountain
    enuTZUSArizona
    enuTZCanadaCentral
    enuTZCentral
    enuTZMexico
    enuTZCentralAmerica
    enuTZEastern
    enuTZSAPacific
    enuTZUSIndiana
    enuTZAtlantic
    enuTZSAWestern
    enuTZPacificSA
    enuTZNewfoundland
    enuTZESouthAmerica
    enuTZSAEastern
    enuTZGreenland
    enuTZMidAtlantic
    enuTZAzores
    enuTZCapeVerde
    enuTZGMT
    enuTZGreenwich
    enuTZCentralEurope
    enuTZRomance
    enuTZCentralEuropean
    enuTZWEurope
    enuTZWCentralAfrica
    enuTZSouthAfrica
    enuTZEEurope
    enuTZGTB
    enuTZIsrael
    enuTZEgypt
    enuTZFLE
    enuTZEAfrica
    enuTZRussian
    enuTZIran
    enuTZCaucasus
    enuTZArab
    enuTZArabian
    enuTZArabic
    enuTZAfghanistan
    enuTZWestAsia
    enuTZEkaterinburg
    enuTZIndia
    enuTZNepal
    enuTZSriLanka
    enuTZCentralAsia
    enuTZNCentralAsia
    enuTZMyanmar
    enuTZSEAsia
    enuTZNorthAsia
    enuTZNorthAsiaEast
    enuTZTaipei
    enuTZWAustralia
    enuTZChina
    enuTZSingapore
    enuTZTokyo
    enuTZYakutsk
    enuTZKorea
    enuTZCenAustralia
    enuTZAUSCentral
    enuTZAUSEastern
    enuTZWestPacific
    enuTZVladivostok
    enuTZTasmania
    enuTZEAustralia
    enuTZCentralPacific
    enuTZFiji
    enuTZNewZealand
    enuTZTonga
    ''' <summary>
    ''' This is an alias of enuTZTonga at 74, so a loop from enuTZFirst to enuTZLast covers every
    ''' zone; a zone added after Tonga falls outside it unless enuTZLast is moved.
    ''' </summary>
    enuTZLast = enuTZTonga
End Enum
