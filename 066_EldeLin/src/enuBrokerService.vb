' Which broker service is meant: orders, prices, or all.
Imports System.Runtime.InteropServices

<Guid("61424E9B-3E09-40ED-9C30-2F297CD879EF")> _
Public Enum enuBrokerService As Integer
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    enuBrokerServiceAll = 2
End Enum
