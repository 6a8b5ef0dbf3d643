' Declares broker service choices with explicit values 0, 1 and 2.
Imports System.Runtime.InteropServices
<Guid("42134C15-8680-42CB-9A24-C9AEB5A512C8")> _
Public Enum enuBrokerService
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    enuBrokerServiceAll = 2
End Enum
