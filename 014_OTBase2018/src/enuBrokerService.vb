' Selects the order service (0), the price service (1), or all services (2).
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("5A71ABA4-C868-4D00-ADB7-A6F513473EF8")> _
Public Enum enuBrokerService
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum
