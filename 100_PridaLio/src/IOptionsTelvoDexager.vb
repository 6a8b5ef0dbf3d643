Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("4B0A8841-4BAA-438E-9770-8F8E61120A71")> _
Public Interface IOptionsTelvoDexager

    ' STATUS
    ReadOnly Property Busy() As Boolean

    ' Loads options data.
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ' Loads an options chain.
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    ' Updates optionable data, mainly chain.  Creates a new one if it does not exist.
    Function UpdateOptionable(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal bChain As Boolean, _
                              ByVal bModeledData As Boolean, _
                              ByVal bForce As Boolean) As Boolean

    ' Gets the date when option chain was last updated.
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ' Updates optionable history async and force one options data file.
    Function BeginUpdateOptionable(ByVal sSymbol As String, _
                                   ByVal sCountry As String, _
                                   ByVal sExchange As String, _
                                   ByVal nSymbolType As enuSymbolType, _
                                   ByVal bChain As Boolean, _
                                   ByVal bModeledData As Boolean, _
                                   ByVal oState As Object, _
                                   ByVal oCallback As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Pair every BeginUpdateOptionable with one EndUpdateOptionable call on the IAsyncResult it
    ''' returned. Under the .NET Begin/End pattern, End waits for the work to finish and is where
    ''' its failure surfaces.
    ''' </summary>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ' Sorts chain.
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

End Interface
