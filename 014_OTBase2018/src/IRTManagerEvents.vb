Imports System.Runtime.InteropServices

''' <summary>
''' Declare members associated with the event notifications
''' </summary>
<Guid("77F6EFEF-5547-4FE9-8A6A-A7DD631036D9")> _
Public Interface IRTManagerEvents

    ''' <summary>
    ''' Fired when we are logged on to a server.
    ''' </summary>
    ''' <param name="nErrCode">Error code logging on.</param>
    ''' <remarks>nErrCode will be enuErrorCode.NoError if everything ok</remarks>
    Sub OnLogon(ByVal nErrCode As OTBase2018.enuErrorCode)

    ''' <summary>
    ''' Fired when we are disconnected from a server. If this was unintentioned
    ''' OnTryConnect will indicate we are trying to reconnect.
    ''' </summary>
    ''' <param name="nErrCode">Error code triggering this event.</param>
    ''' <remarks>nErrCode will be enuErrorCode.NoError if this was an intentional logoff</remarks>
    Sub OnDisconnect(ByVal nErrCode As OTBase2018.enuErrorCode)

    ''' <summary>
    ''' Fired when we are connected to a server succesfully
    ''' </summary>
    Sub OnConnect()

    ''' <summary>
    ''' Fired when there is an error related to a symbol. The LSymbolHandle
    ''' identifies the symbol the error pertains to and you can use the IRTManager
    ''' to get the symbol attributes associated with the handle.
    ''' </summary>
    ''' <param name="lSymbolHandle">Handle used to identify the symbol.</param>
    ''' <param name="nErrCode">Error code publishing</param>
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As OTBase2018.enuErrorCode)

    ''' <summary>
    ''' Fired when an generic status message should be displayed. Use this for
    ''' purposes of updating a status message area on a form, within the log, etc.
    ''' </summary>
    ''' <param name="sMessage">Status message to display.</param>
    Sub OnStatusMessage(ByVal sMessage As String)

    ''' <summary>
    ''' Fired any time a message should be displayed to the user. This notifies
    ''' the user of pending disconnects, problems during logon, no network servers
    ''' available, etc. Caller is responsible for displaying the message.
    ''' </summary>
    ''' <param name="sMessage">Message to display.</param>
    Sub OnUserMessage(ByVal sMessage As String)

    ''' <summary>
    ''' Fired any time an error occurs which a corresponding error code and
    ''' description that can be displayed to the user.
    ''' </summary>
    ''' <param name="nErrCode">Signed short integer error code. Window display should be low byte, source is high byte.</param>
    ''' <param name="sErrDesc">String description of the error.</param>
    ''' <param name="sSource">String that identifies the source of the error.</param>
    Sub OnError(ByVal nErrCode As OTBase2018.enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)

    ''' <summary>
    ''' Indicates how long it has been since an update was received on the specified symbol.
    ''' </summary>
    ''' <param name="nNumSeconds">Number of seconds since last update on symbol.</param>
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)

    ''' <summary>
    ''' Informs receipent of data updates.  
    ''' </summary>
    ''' <param name="lSymbolHandle">Symbol for which data change occurs</param>
    ''' <param name="nPeriodicity">Periodicity for which data has changed</param>
    ''' <param name="nCompression">Compression, if applicable, for which the data has changed</param>
    ''' <param name="nNumRecs">Number of records in changeset</param>
    ''' <param name="adDateTime">DateTime values for the changeset</param>
    ''' <param name="afOpen">Open values for the changeset</param>
    ''' <param name="afHigh">High values for the changeset</param>
    ''' <param name="afLow">Low values for the changeset</param>
    ''' <param name="afClose">Close values for the changeset</param>
    ''' <param name="afVolume">Volume values for the changeset</param>
    ''' <param name="afOpenInt">Open interest values for the changeset</param>
    ''' <param name="bEndOfData">True when initial data transfer complete</param>
    ''' <param name="bCorrection">Whether this is corrected data or not</param>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As OTBase2018.enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)

    ''' <summary>
    ''' Informs of field changes.  LSymbolHandle is a handle by which the updating data row is identified.  By
    ''' calling RealTimeState() using this handle, one can obtain the object for 
    ''' accessing the eodData. You may either use this object or retrieve the data
    ''' changes directly.
    ''' </summary>
    ''' <param name="lSymbolHandle">Symbol by which data is identified</param>
    ''' <param name="nNumFields">Number of fields updating</param>
    ''' <param name="anFields">Fields which are changing</param>
    ''' <param name="avValues">Updated values for the fields changing</param>
    ''' <param name="bCorrection">Whether or not these are corrected data values</param>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As OTBase2018.enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)

    ''' <summary>
    ''' Alternative method to OnFieldChange for notifying updates. Supports multiple 
    ''' projections updating per symbol/periodicity pair.
    ''' </summary>
    ''' <param name="lSymbolHandle">Symbol by which data is identified</param>
    ''' <param name="nNumFieldChanges">Total number of projections reporting changes.</param>
    ''' <param name="atFieldChanges">Array of structures indical updates for each projection. Arry passed is reused by caller so do not attempt to hold reference outside of this calll </param>
    ''' <remarks>Note reference to atFieldChanges should not be held as the array is recycled by the caller.</remarks>
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As OTBase2018.t_RTFieldChange)

    ''' <summary>
    ''' Indicates that a server corrected some piece of data.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2018.enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As OTBase2018.enuPeriodicity, ByVal nCompression As Short)

End Interface
