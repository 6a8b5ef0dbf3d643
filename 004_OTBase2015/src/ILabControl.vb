''' <summary>
''' Declares lab-session control. A session starts from an account name, date and capital, and can
''' be continued or ended. AdvanceBar takes a periodicity and compression. The interface inherits
''' IDisposable and exposes Client as an IBrokerClient.
''' </summary>
<System.Runtime.InteropServices.Guid("D6D3BD38-467C-41D2-B7CF-AB81A015B20F")> _
Public Interface ILabControl
    Inherits IDisposable
    Sub StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)
    ReadOnly Property Client() As IBrokerClient
End Interface
