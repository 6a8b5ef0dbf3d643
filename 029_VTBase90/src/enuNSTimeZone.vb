''' <summary>
''' Time zones numbered implicitly in declaration order, starting at 0 for the system zone and
''' counting up by one, with -1 marking invalid. Every zone between System and Last takes its number
''' from its position, so moving a line renumbers every zone after it.
''' </summary>
<System.Runtime.InteropServices.Guid("22ADEF94-FE5D-450C-A73D-607BF058FAF8")> _
Public Enum enuNSTimeZone
    enuTZInvalid = -1
    ''' <summary>
    ''' First and System are both 0, so the first real zone is the system one.
    ''' </summary>
    enuTZFirst = 0
    enuTZSystem = 0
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
    ''' Set by hand to 74, the implicit value of Tonga. Adding or removing a zone shifts Tonga
    ''' without moving this bound, so the two would stop agreeing.
    ''' </summary>
    enuTZLast = 74
End Enum
