' Declares, within a partial module, an enum of data item properties that carries a fixed COM type
' identifier.
Option Explicit On
Option Strict On


Imports System
Imports System.Runtime.InteropServices
Partial Public Module OT_APEnums

  <Guid("DB175E0D-C8EA-4B07-93EB-CA03BB6550E5")> _
  Public Enum enuDataItemProperty
    enuDataItemPropertyNone = 0
    ''' <summary>
    ''' Members after None count up from 1, so Last is 1 and Maintenance is 9.
    ''' </summary>
    enuDataItemPropertyLast
    enuDataItemPropertyBid
    enuDataItemPropertyAsk
    enuDataItemPropertyVolume
    enuDataItemPropertyCalendarDate
    enuDataItemPropertyName
    enuDataItemPropertyIsBroker
    enuDataItemPropertyIsStandard
    enuDataItemPropertyMaintenance
  End Enum

End Module
