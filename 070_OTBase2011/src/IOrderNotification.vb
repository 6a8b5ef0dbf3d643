'	Represents the data for an order.
<System.Runtime.InteropServices.Guid("417E6D14-75AD-4DFF-A3FD-CA2BF40E0181")> _
Public Interface IOrderNotification
   Inherits IComparable

   ''' <summary>
   ''' Get or set the name of the account the order is associated with.
   ''' </summary>
   Property AccountName() As String

   ''' <summary>
   ''' Get or set the instrument symbol.
   ''' </summary>
   Property Symbol() As String

   ''' <summary>
   ''' Get or set the instrument country.
   ''' </summary>
   Property Country() As String

   ''' <summary>
   ''' Get or set the instrument exchange.
   ''' </summary>
   Property Exchange() As String

   ''' <summary>
   ''' Get or set the type of instrument the order is for.
   ''' </summary>
   Property SymbolType() As enuSymbolType

   ''' <summary>
   ''' Get or set the periodicity of the data.
   ''' </summary>
   Property Periodicity() As enuPeriodicity

   ''' <summary>
   ''' Get or set the compression.
   ''' </summary>
   Property Compression() As Short

   ''' <summary>
   ''' Order Date
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   Property [Date]() As Date


   ''' <summary>
   ''' Get or set profit stop level
   ''' </summary>
   Property ProfitStopLevel() As Double

   ''' <summary>
   ''' Get or set loss stop level
   ''' </summary>
   Property LossStopLevel() As Double


   ''' <summary>
   ''' Get or set whether order was acknowledged.
   ''' </summary>
   ''' <remarks> Is be false until the broker sends notiifcation that they got it. </remarks>
   Property Acknowledged() As Boolean

End Interface
