' Describes one price, trendline or signal alert as a set of read-write properties, with Clone and
' CopyProperties for duplicating it. Its status and real-time field reuse the enums nested in
' IAlertManager, so both interfaces share one vocabulary.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("D7BD7C2A-2D46-440E-9D0E-4DA56769B8C4")> Public Interface IAlert

    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)

    Property AlertID() As Integer

    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property Limit() As Single
    Property DirectionBelow() As Boolean
    ''' <summary>
    ''' Negative enuAlertType members mark signal or pattern alerts; positive ones name a real-time
    ''' quote field.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus

    Property GTC() As Boolean
    Property DateCreated() As Date
    Property AlertType() As Integer
    Property WAVPath() As String
    Property DateHit() As Date
    Property RTValueHit() As Single

    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single

    Property AlertSignalType() As Integer 'Signal Type=(Long vs. Short); 0 for no signal, 1 for long signal, -1 for short signal
    Property AlertSignalDirection() As enuSignalAlertDirections 'Signal Direction=(Current vs. Previous)
    Property AlertAlwaysActive() As Boolean

End Interface
