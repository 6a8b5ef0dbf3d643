Imports System.Runtime.InteropServices

<Guid("4CCB418D-BE90-4F16-BF4E-FC3AB0217641")> _
Public Enum enuChartColorScheme As Integer
    enuChartColorSchemeCustom = 1 '(OPFoundation.VotingEngine.Colors = tColors)
    enuChartColorSchemeNormal = 2 '(OPFoundation.VotingEngine.Colors = white)
    enuChartColorSchemeGrey = 3 '(OPFoundation.VotingEngine.Colors = lightgrey)
    enuChartColorSchemeReversed = 4 '(OPFoundation.VotingEngine.Colors = black)
    enuChartColorSchemeClasssicOT = 5 '(OPFoundation.VotingEngine.Colors = olivine)
    enuChartColorSchemeBlackWhite = 6 'no colors (OPFoundation.VotingEngine.Colors = black and white)
    enuChartColorSchemeDark = 7
    ''' <summary>
    ''' This is an alias of the last scheme, so a scheme added after Dark must also move this alias.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeDark
End Enum
