Imports EldeLin
Imports OSUtility

''' <summary>
''' Public fields with no validation; any may be left Nothing or default.
''' </summary>
Public Class FormulaBuilderEventArgs : Inherits System.EventArgs

    Public FormulaText As String
    Public Description As String
    Public IsDirty As Boolean
    Public Symbol As String
    Public Timeframe As CPeriod
    Public UseCurrentSessionOnly As Boolean
    Public TradingSession As enuTradingSession

End Class
