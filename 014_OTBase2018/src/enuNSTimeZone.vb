''' <summary>
''' These constants require certain Windows API calls and Windows versions.
''' These must all be in alignment to the json_util::x_pszTimeZones above.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("3DAF9437-06E5-43E3-8022-9F72B9CAD87E")> _
 Public Enum enuNSTimeZone
    ''' <summary>
    ''' Default value
    ''' </summary>
    enuTZInvalid = -1 ' Default value

    'UI Default Timezone
    enuTZFirst = 0
    ''' <summary>
    ''' enuTZSystem shares 0 with enuTZFirst, so the system zone is the first valid entry and -1
    ''' stays outside the range.
    ''' </summary>
    enuTZSystem = 0
    ''' <summary>
    ''' Each later member is the previous one plus one, so values are positions: Dateline is 1,
    ''' Samoa 2, Hawaiian 3. Inserting or removing a member shifts every value after it and breaks
    ''' the alignment with the time zone table named in the summary.
    ''' </summary>
    enuTZDateline = 1                             ' (GMT-12:00) International Date Line West
    enuTZSamoa = enuTZDateline + 1                ' (GMT-11:00) Samoa
    enuTZHawaiian = enuTZSamoa + 1                ' (GMT-10:00) Hawaiian
    enuTZAlaskan = enuTZHawaiian + 1              ' (GMT-09:00) Alaskan
    enuTZPacific = enuTZAlaskan + 1               ' (GMT-08:00) Pacific Time (US & Canada); Tijuana
    enuTZMountain = enuTZPacific + 1              ' (GMT-07:00) Mountain Time (US & Canada)
    enuTZUSArizona = enuTZMountain + 1            ' (GMT-07:00) Arizona
    enuTZCanadaCentral = enuTZUSArizona + 1       ' (GMT-06:00) Saskatchewan
    enuTZCentral = enuTZCanadaCentral + 1         ' (GMT-06:00) Central Time (US & Canada)
    enuTZMexico = enuTZCentral + 1                ' (GMT-06:00) Guadalajara, Mexico City, Monterrey
    enuTZCentralAmerica = enuTZMexico + 1         ' (GMT-06:00) Central America
    enuTZEastern = enuTZCentralAmerica + 1        ' (GMT-05:00) Eastern Time (US & Canada)
    enuTZSAPacific = enuTZEastern + 1             ' (GMT-05:00) Bogota, Lima, Quito
    enuTZUSIndiana = enuTZSAPacific + 1           ' (GMT-05:00) Indiana (East)
    enuTZAtlantic = enuTZUSIndiana + 1            ' (GMT-04:00) Atlantic Time (Canada)
    enuTZSAWestern = enuTZAtlantic + 1            ' (GMT-04:00) Caracas, La Paz
    enuTZPacificSA = enuTZSAWestern + 1           ' (GMT-04:00) Santiago
    enuTZNewfoundland = enuTZPacificSA + 1        ' (GMT-03:30) Newfoundland
    enuTZESouthAmerica = enuTZNewfoundland + 1    ' (GMT-03:00) Brasilia
    enuTZSAEastern = enuTZESouthAmerica + 1       ' (GMT-03:00) Buenos Aires, Georgetown
    enuTZGreenland = enuTZSAEastern + 1           ' (GMT-03:00) Greenland
    enuTZMidAtlantic = enuTZGreenland + 1         ' (GMT-02:00) Mid-Atlantic
    enuTZAzores = enuTZMidAtlantic + 1            ' (GMT-01:00) Azores
    enuTZCapeVerde = enuTZAzores + 1              ' (GMT-01:00) Cape Verde Islands
    ''' <summary>
    ''' Counting from Dateline at 1, enuTZGMT is 25 and enuTZGreenwich is 26.
    ''' </summary>
    enuTZGMT = enuTZCapeVerde + 1                 ' (GMT) Greenwich Mean Time : Dublin, Edinburgh, London, Lisbon
    enuTZGreenwich = enuTZGMT + 1                 ' (GMT) Casablanca, Monrovia
    enuTZCentralEurope = enuTZGreenwich + 1       ' (GMT+01:00) Belgrade, Bratislava, Budapest, Ljubljana, Prague
    enuTZRomance = enuTZCentralEurope + 1         ' (GMT+01:00) Brussels, Copenhagen, Madrid, Paris
    enuTZCentralEuropean = enuTZRomance + 1       ' (GMT+01:00) Sarajevo, Skopje, Warsaw, Zagreb
    enuTZWEurope = enuTZCentralEuropean + 1       ' (GMT+01:00) Amsterdam, Berlin, Bern, Rome, Stockholm, Vienna
    enuTZWCentralAfrica = enuTZWEurope + 1        ' (GMT+01:00) West Central Africa
    enuTZSouthAfrica = enuTZWCentralAfrica + 1    ' (GMT+02:00) Athens, Beirut, Bucharest, Istanbul
    enuTZEEurope = enuTZSouthAfrica + 1           ' (GMT+02:00) Helsinki, Kyev, Riga, Sofia, Talinn, Vilnius
    enuTZGTB = enuTZEEurope + 1                   ' (GMT+02:00) Athens, Istanbul, Minsk
    enuTZIsrael = enuTZGTB + 1                    ' (GMT+02:00) Jerusalem
    enuTZEgypt = enuTZIsrael + 1                  ' (GMT+02:00) Cairo
    enuTZFLE = enuTZEgypt + 1                     ' (GMT+02:00) Harare, Pretoria
    enuTZEAfrica = enuTZFLE + 1                   ' (GMT+03:00) Nairobi
    enuTZRussian = enuTZEAfrica + 1               ' (GMT+03:00) Moscow, St. Petersburg, Volgograd
    enuTZIran = enuTZRussian + 1                  ' (GMT+03:30) Tehran
    enuTZCaucasus = enuTZIran + 1                 ' (GMT+04:00) Baku
    enuTZArab = enuTZCaucasus + 1                 ' (GMT+04:00) Abu Dhabi, Muscat
    ''' <summary>
    ''' Values follow declaration order, so do not use them to compare or compute UTC offsets; look
    ''' up the zone itself.
    ''' </summary>
    enuTZArabian = enuTZArab + 1
    enuTZArabic = enuTZArabian + 1                ' (GMT+03:00) Baghdad, Kuwait
    enuTZAfghanistan = enuTZArabic + 1            ' (GMT+04:30) Kabul
    enuTZWestAsia = enuTZAfghanistan + 1          ' (GMT+05:00) Islamabad, Karachi, Tashkent
    enuTZEkaterinburg = enuTZWestAsia + 1         ' (GMT+04:00) Ekaterinburg
    enuTZIndia = enuTZEkaterinburg + 1            ' (GMT+05:30) Calcutta, Chennai, Mumbai, New Delhi
    enuTZNepal = enuTZIndia + 1                      ' (GMT+05:45) Kathmandu, Nepal
    enuTZSriLanka = enuTZNepal + 1                ' (GMT+06:00) Sri Jayawardenepura
    enuTZCentralAsia = enuTZSriLanka + 1          ' (GMT+06:00) Astana, Alamaty, Dhaka
    enuTZNCentralAsia = enuTZCentralAsia + 1          ' (GMT+06:00) Astana, Alamaty, Dhaka
    enuTZMyanmar = enuTZNCentralAsia + 1          ' (GMT+06:30) Yangon (Rangoon)
    enuTZSEAsia = enuTZMyanmar + 1                ' (GMT+07:00) Bangkok, Hanoi, Jakarta
    enuTZNorthAsia = enuTZSEAsia + 1              ' (GMT+07:00) Krasnoyarsk
    enuTZNorthAsiaEast = enuTZNorthAsia + 1       ' (GMT+08:00) Irkutsk, Ulaan Bataar
    enuTZTaipei = enuTZNorthAsiaEast + 1          ' (GMT+08:00) Kuala Lumpur, Singapore
    enuTZWAustralia = enuTZTaipei + 1             ' (GMT+08:00) Perth
    enuTZChina = enuTZWAustralia + 1              ' (GMT+08:00) Beijing, Chongqing, Hong Kong SAR, Urumqi
    enuTZSingapore = enuTZChina + 1               ' (GMT+08:00) Kuala Lumpur, Singapore
    enuTZTokyo = enuTZSingapore + 1               ' (GMT+09:00) Osaka, Sapporo, Tokyo
    enuTZYakutsk = enuTZTokyo + 1                 ' (GMT+09:00) Yakutsk
    enuTZKorea = enuTZYakutsk + 1                 ' (GMT+09:00) Seoul
    enuTZCenAustralia = enuTZKorea + 1            ' (GMT+09:30) Adelaide
    enuTZAUSCentral = enuTZCenAustralia + 1       ' (GMT+09:30) Darwin
    enuTZAUSEastern = enuTZAUSCentral + 1         ' (GMT+10:00) Canberra, Melbourne, Sydney
    enuTZWestPacific = enuTZAUSEastern + 1        ' (GMT+10:00) Brisbane
    enuTZVladivostok = enuTZWestPacific + 1       ' (GMT+10:00) Vladivostok
    enuTZTasmania = enuTZVladivostok + 1          ' (GMT+10:00) Hobart
    enuTZEAustralia = enuTZTasmania + 1           ' (GMT+10:00) Guam, Port Moresby
    enuTZCentralPacific = enuTZEAustralia + 1     ' (GMT+11:00) Magadan, Solomon Is., New Caledonia
    enuTZFiji = enuTZCentralPacific + 1           ' (GMT+12:00) Fiji, Kamchatka, Merhall Is.
    enuTZNewZealand = enuTZFiji + 1               ' (GMT+12:00) Auckland, Wellington
    enuTZTonga = enuTZNewZealand + 1              ' (GMT+13:00) Nuku'alofa
    ''' <summary>
    ''' Aliases enuTZTonga (74), so enuTZFirst to enuTZLast spans 75 values. When appending a zone,
    ''' point enuTZLast at it.
    ''' </summary>
    enuTZLast = enuTZTonga
End Enum
