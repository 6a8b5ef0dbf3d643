'	Interface used to access the options data manager functionality.
<System.Runtime.InteropServices.Guid("245DFA62-0FF5-4A4D-B38B-8D8A4972E61F")> _
Public Interface IOptionsTelvoDexager

   ''' <summary>
   ''' Get the options data manager busy status
   ''' </summary>
   ''' <value>True if busy</value>
   ReadOnly Property Busy() As Boolean

   ''' <summary>
   ''' Load an optionable object.
   ''' </summary>
   ''' <param name="sSymbol">The symbol</param>
   ''' <param name="nSymbolType">The symbol type</param>
   ''' <returns>The optionable object.</returns>
   ''' <remarks>
   ''' This will request the optainable object from the options data manager. The symbol cache
   ''' may also check the options data manager and retrieve new options data if the cache expired.
   ''' </remarks>
   Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

   ''' <summary>
   ''' Request the optionable data to be updated.
   ''' </summary>
   ''' <param name="sSymbol">The symbol to update</param>
   ''' <param name="nSymbolType">The symbol type</param>
   ''' <param name="bChain">True to update the option chain</param>
   ''' <param name="bModeledData">True to update the modeled option data</param>
   ''' <remarks>
   ''' If the option chain and/or modeled option data is not loaded, no action is taken.  Modeled
   ''' data can be either history or historical chain.  The actual update will not be done until
   ''' the options data manger is available.
   ''' </remarks>
   Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean) As Boolean

   ''' <summary>
   ''' Sort the optionable data.
   ''' </summary>
   ''' <param name="sSymbol">The symbol to sort</param>      
   ''' <param name="fStock">Stock price to use</param>
   ''' <param name="oComparer">Comparer to use</param>
   ''' <param name="bForceSort">True to force sort</param>
   ''' <remarks>
   ''' This will sort the optionable data to ensure that the best "recommended" option can be obtained.
   ''' </remarks>
   Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

End Interface
