Imports System.Threading
Imports System.Runtime.InteropServices

''' <summary>
''' Option data manager is responsible for performing updates (downloading) of option chains and related activities,
''' such as computing modeled option data.
''' 
''' Consumers can request option chains to be updated.
'''
''' The data manager is invoked from main thread, but the working code is executed in worker threads.
''' When the option chain update is completing, the 'OptionsDownloadComplete' notification is fired by the
''' data manager on main thread.
'''
''' </summary>
''' <remarks></remarks>
<Guid("2CF0335A-867B-4B2B-A61D-0FB4D3C47B0A")> _
Public Interface IOptionsTelvoDexager
    ''' <summary>
    ''' Population routines are invoked inside the worker thread
    ''' </summary>
    ''' <param name="oResult">The result</param>
    ''' <remarks></remarks>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)

    ''' <summary>
    ''' Boolean property indicating a manager status (if a synchronous initiated update is in progress).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' Update all option data for a symbol or a list of tradable symbols
    ''' </summary>
    ''' <param name="hWnd">Handle of the document that initiated the update</param>
    ''' <param name="bShowProgress">Show/hide the progess bar during update</param>
    ''' <param name="bForce">Force the update (as opposed to performing it only if the download interval has elapsed)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Loads requested optionable from diskstore
    ''' </summary>
    ''' <param name="sSymbol">underlyer symbol name</param>
    ''' <param name="sCountry">underlyer country</param>
    ''' <param name="sExchange">underlyer exchange</param>
    ''' <param name="nSymbolType">underlyer symbol type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    ''' <summary>
    ''' Unloads optionable
    ''' </summary>
    ''' <param name="oOptionable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer

    ''' <summary>
    ''' Update optionable (option chain and modeled data)
    ''' </summary>
    ''' <param name="sSymbol">The underlyer symbol to be updated</param>
    ''' <param name="sCountry">underlyer country</param>
    ''' <param name="sExchange">underlyer exchange</param>
    ''' <param name="nSymbolType">underlyer symbol type</param>
    ''' <param name="bChain">Updates the underlyer chain if set</param>
    ''' <param name="bModeledData">Updates modeled option data if set</param>
    ''' <param name="bForce">Force the update (as opposed to performing it only if the download interval has elapsed)</param>
    ''' <returns></returns>
    ''' <remarks>This is a synchronous request to the data manager. The update is performed in the same thread (does not return until complete).</remarks>
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Updates most thetaic and refs, and other greeks for the optionable partially and computes modeled data using a quick method.
    ''' </summary>
    ''' <param name="sSymbol">optionable symbol</param>
    ''' <param name="sCountry">optionable country</param>
    ''' <param name="sExchange">optionable exchange</param>
    ''' <param name="nSymbolType">optionable type</param>
    ''' <param name="oRefContracts">references to updated contracts</param>
    ''' <param name="nMinusStrikes">how many strikes in - to update</param>
    ''' <param name="nPlusStrikes">how many strikes out + to update</param>
    ''' <param name="bIncludeWeekly">should weekdly contracts closest to styles be included</param>
    ''' <param name="bForce">update even if optionable is updated recently</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, _
        ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Method to return the last time the optionable was updated (modeled data)
    ''' </summary>
    ''' <param name="sSymbol">optionable symbol</param>
    ''' <param name="sCountry">optionable country</param>
    ''' <param name="sExchange">optionable exchange</param>
    ''' <param name="nSymbolType">optionable type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Performs asynchronous request for updating all option data for an optionable.
    ''' </summary>
    ''' <param name="sSymbol">The underlyer symbol to be updated</param>
    ''' <param name="sCountry">underlyer country</param>
    ''' <param name="sExchange">underlyer exchange</param>
    ''' <param name="nSymbolType">underlyer symbol type</param>
    ''' <param name="bChain">Updates the underlyer chain if set</param>
    ''' <param name="bModeledData">Updates modeled option data if set</param>
    ''' <param name="oState">State variable returned to <paramref name="oCallback"/></param>
    ''' <param name="oCallback">Delegate for receiving callback argument containing update information</param>
    ''' <returns>IAsyncResult implementation described in <see cref="BeginUpdateOptionable"/></returns>
    ''' <remarks></remarks>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, _
        ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) _
        As CUpdateOptionableAsyncResult


    ''' <summary>
    ''' Handle over the completion of an asynchronous update request.
    ''' </summary>
    ''' <param name="oResult">Result returned from <see cref="BeginUpdateOptionable"/> method.</param>
    ''' <remarks>
    ''' Initiated update is completed in the worker thread while this method is called from the
    ''' requesting thread, after the population method is finished or the updated operation failed.
    ''' If update was completed then class permits thread-safe access to underlyings collection
    ''' and optionable can be loaded from data manager and accessed directly by the caller.
    ''' 
    ''' It is important to note the requirement that the caller of 'BeginUpdateOptionable' method
    ''' invokes this method in order to enable 'COptionsTelvoDexager' to close the operation and
    ''' release the internal resources.
    ''' </remarks>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ''' <summary>
    ''' Sort optionable chain by score.
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="fStock"></param>
    ''' <param name="oComparer"></param>
    ''' <param name="bForceSort">even if the sorted version exists</param>
    ''' <remarks></remarks>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)


End Interface
