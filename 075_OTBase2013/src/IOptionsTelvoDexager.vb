Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionsTelvoDexager"]/*' />
<Guid("B6070032-4817-4748-B2E3-0362BEFEBB65")> _
 Public Interface IOptionsTelvoDexager

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionsTelvoDexager_Busy"]/*' />
    ReadOnly Property Busy() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_UpdateOptionsData"]/*' />
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_LoadOptionable"]/*' />
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_UpdateOptionable"]/*' />
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_OptionableLastUpdated"]/*' />
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_BeginUpdateOptionable"]/*' />
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, _
                                    ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As AsyncCallback) As IAsyncResult
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_EndUpdateOptionable"]/*' />
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionsTelvoDexager_Sort"]/*' />
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

End Interface
