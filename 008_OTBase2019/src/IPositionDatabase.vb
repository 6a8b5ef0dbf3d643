Imports System.Runtime.InteropServices

''' <summary>
''' Implements the routines for managing position database.
''' </summary>
<Guid("A6EAF30E-F7B9-4754-92D0-30E8B9D20DEA")> _
Public Interface IPositionDatabase
    ''' <summary>
    ''' Adds Autotrade position in the ATM table.
    ''' </summary>
    ''' <param name="sProfile"></param>
    ''' <param name="sMethod"></param>
    ''' <param name="sBroker"></param>
    ''' <param name="sAccount"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dATMDate"></param>
    ''' <param name="nQuantity"></param>
    ''' <param name="fQuantityPerc"></param>
    ''' <param name="sStatusCode"></param>
    ''' <param name="sStatusDetails"></param>
    ''' <remarks></remarks>
    Sub AddAutoTradePositionATM(ByVal sProfile As String, ByVal sMethod As String, ByVal sBroker As String, ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dATMDate As Date, ByVal nQuantity As Integer, ByVal fQuantityPerc As Single, ByVal sStatusCode As String, ByVal sStatusDetails As String)
End Interface
