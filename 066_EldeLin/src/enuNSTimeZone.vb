' Time zones numbered by member order, with enuTZFirst and enuTZLast framing the valid range and
' enuTZInvalid below it at -1.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("E664565F-1EA8-4A13-8E8E-CF49BF7A451E")> Public Enum enuNSTimeZone

    enuTZInvalid = -1
    enuTZFirst = 0
    ''' <summary>
    ''' Value 0, shared with enuTZFirst; each zone after it is one higher, so enuTZEastern is 12.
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
    ''' Equals enuTZTonga, 74, so enuTZFirst To enuTZLast covers 75 values; a zone appended after
    ''' Tonga needs this alias moved, and one inserted earlier shifts every later value.
    ''' </summary>
    enuTZLast = enuTZTonga
End Enum
