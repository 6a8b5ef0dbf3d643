' Bundles a formula's text, description, dirty flag, symbol, timeframe and session choice as event
' data, with the constructor copying each argument straight into its field.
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

    ''' <summary>
    ''' Each argument maps onto the field of matching position. The fields are not ReadOnly, so any
    ''' code holding the instance can reassign them after construction.
    ''' </summary>
    Public Sub New(ByVal sFormulaText As String, ByVal sDescription As String, ByVal bIsDirty As Boolean, ByVal sSymbol As String,
                   ByVal oTimeframe As CPeriod, ByVal bUseCurrentSessionOnly As Boolean, ByVal enuSession As enuTradingSession)
        FormulaText = sFormulaText
        Description = sDescription
        IsDirty = bIsDirty
        Symbol = sSymbol
        Timeframe = oTimeframe
        UseCurrentSessionOnly = bUseCurrentSessionOnly
        TradingSession = enuSession
    End Sub

End Class
