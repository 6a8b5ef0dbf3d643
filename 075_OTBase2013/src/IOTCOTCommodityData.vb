Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Every member is read-only, so nothing in this interface changes the commodity, exchange or
''' description once the object is obtained.
''' </summary>
<Guid("129A1A61-738F-49F2-A255-7F50A6194BAF")> _
Public Interface IOTCOTCommodityData
    
    ' IOTCOTCommodityData object
    '
    ' Description:
    '   Get access to the data for a specific commodity and exchange

    ' Symbol Commodity
    ReadOnly Property Commodity() As String

    ' Symbol Exchange
    ReadOnly Property Exchange() As String

    ' Exchange description
    ReadOnly Property Description() As String
   
End Interface
