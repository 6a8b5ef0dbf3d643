' Adds six public authorization events to the partial CSecurity class, each with its own handler
' delegate type.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic

Partial Public Class CSecurity

    Public Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    Public Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler
    Public Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler
    ''' <summary>
    ''' The three VT125 events differ only by suffix, so a subscriber must attach to each one
    ''' separately.
    ''' </summary>
    Public Event AuthorizeVT125EOD As AuthorizeVT125EODEventHandler
    Public Event AuthorizeVT125RT As AuthorizeVT125RTEventHandler
    Public Event AuthorizeVT125PRO As AuthorizeVT125PROEventHandler


End Class
