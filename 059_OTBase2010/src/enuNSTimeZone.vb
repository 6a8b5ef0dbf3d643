' Numbers the time zones a setting can pick, with the system zone at zero and the named zones in
' consecutive order through Tonga; -1 marks no valid zone.
Imports System.Runtime.InteropServices

<Guid("D0043373-71BD-4DDA-ACE5-1378E3B66196")> Public Enum enuNSTimeZone
  ''' <summary>
  ''' Sits outside the First to Last range, so it cannot collide with any real zone.
  ''' </summary>
  enuTZInvalid = -1
  ''' <summary>
  ''' enuTZFirst and enuTZSystem both equal 0, so a range from enuTZFirst to enuTZLast starts at the
  ''' system zone and covers 75 consecutive values, 0 through 74.
  ''' </summary>
  enuTZFirst = 0
  enuTZSystem = enuTZFirst
  enuTZDateline = 1
  enuTZSamoa = 2
  enuTZHawaiian = 3
  enuTZAlaskan = 4
  enuTZPacific = 5
  enuTZMountain = 6
  enuTZUSArizona = 7
  enuTZCanadaCentral = 8
  enuTZCentral = 9
  enuTZMexico = 10
  enuTZCentralAmerica = 11
  enuTZEastern = 12
  enuTZSAPacific = 13
  enuTZUSIndiana = 14
  enuTZAtlantic = 15
  enuTZSAWestern = 16
  enuTZPacificSA = 17
  enuTZNewfoundland = 18
  enuTZESouthAmerica = 19
  enuTZSAEastern = 20
  enuTZGreenland = 21
  enuTZMidAtlantic = 22
  enuTZAzores = 23
  enuTZCapeVerde = 24
  enuTZGMT = 25
  enuTZGreenwich = 26
  enuTZCentralEurope = 27
  enuTZRomance = 28
  enuTZCentralEuropean = 29
  enuTZWEurope = 30
  enuTZWCentralAfrica = 31
  enuTZSouthAfrica = 32
  enuTZEEurope = 33
  enuTZGTB = 34
  enuTZIsrael = 35
  enuTZEgypt = 36
  enuTZFLE = 37
  enuTZEAfrica = 38
  enuTZRussian = 39
  enuTZIran = 40
  enuTZCaucasus = 41
  enuTZArab = 42
  enuTZArabian = 43
  enuTZArabic = 44
  enuTZAfghanistan = 45
  enuTZWestAsia = 46
  enuTZEkaterinburg = 47
  enuTZIndia = 48
  enuTZNepal = 49
  enuTZSriLanka = 50
  enuTZCentralAsia = 51
  enuTZNCentralAsia = 52
  enuTZMyanmar = 53
  enuTZSEAsia = 54
  enuTZNorthAsia = 55
  enuTZNorthAsiaEast = 56
  enuTZTaipei = 57
  enuTZWAustralia = 58
  enuTZChina = 59
  enuTZSingapore = 60
  enuTZTokyo = 61
  enuTZYakutsk = 62
  enuTZKorea = 63
  enuTZCenAustralia = 64
  enuTZAUSCentral = 65
  enuTZAUSEastern = 66
  enuTZWestPacific = 67
  enuTZVladivostok = 68
  enuTZTasmania = 69
  enuTZEAustralia = 70
  enuTZCentralPacific = 71
  enuTZFiji = 72
  enuTZNewZealand = 73
  ''' <summary>
  ''' enuTZLast aliases this value, so a zone added after Tonga must also move enuTZLast or range
  ''' checks will miss it.
  ''' </summary>
  enuTZTonga = 74
''' <member name="enuTZLast">The last time zone (Tonga).</member>
  enuTZLast = enuTZTonga
End Enum
