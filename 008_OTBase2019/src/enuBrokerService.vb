Imports System.Runtime.InteropServices

''' <summary>
''' Used when broker assign
''' </summary>
<Guid("50D105BF-2DC9-47E8-AF58-4A407D18F617")>
Public Enum enuBrokerService
    enuBrokerServiceOrder = 0
    ''' <summary>
    ''' Values follow on from 0: Prices is 1 and All is 2.
    ''' </summary>
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum
