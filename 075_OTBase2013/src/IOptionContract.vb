Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionContract"]/*' />
<Guid("B7C1E29F-A82B-46BA-9D49-80D0A73FB2A5")> _
Public Interface IOptionContract
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Contract"]/*' />
    Property Contract() As IOption

    ' Present the quote fields of the option
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Bid"]/*' />
    ReadOnly Property Bid() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Ask"]/*' />
    ReadOnly Property Ask() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Open"]/*' />
    ReadOnly Property Open() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_High"]/*' />
    ReadOnly Property High() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Low"]/*' />
    ReadOnly Property Low() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Last"]/*' />
    ReadOnly Property Last() As Single
    ''' <summary>
    ''' These are read-only Singles like the other quote fields. Nothing here defines Change or
    ''' ChangePct in terms of Last and PrevClose, so take them as supplied rather than recomputing
    ''' them.
    ''' </summary>
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Volume"]/*' />
    ReadOnly Property Volume() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_PrevVolume"]/*' />
    ReadOnly Property PrevVolume() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_OpenInterest"]/*' />
    ReadOnly Property OpenInterest() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_IV"]/*' />
    ReadOnly Property IV() As Single

    ' Present the greek fields of the option
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Delta"]/*' />
    ReadOnly Property Delta() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Theta"]/*' />
    ReadOnly Property Theta() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Vega"]/*' />
    ReadOnly Property Vega() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Gamma"]/*' />
    ReadOnly Property Gamma() As Single

    ' Symbol used by all quote fields
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionContract_Date"]/*' />
    ReadOnly Property [Date]() As Date

    ''' <summary>
    ''' Return price based on current implied volatility at underlying's last price.
    ''' Substitute the implied volatility prior to the market open.
    ''' How you obtain the current underlying price is up to the implementor.
    ''' </summary>
    ''' <param name="oDp">underlier's data pointer</param>
    ''' <returns>Theoretical Last Price given what the underlier is doing now, our original amnesia agenda.</returns>
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single

    ' Historic support
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' Every Hist property takes the same pair: the underlier's CNSDPBase and nRec. Several fields
    ''' for one historical record are read by passing the same oDp and nRec to each property. All of
    ''' them return Single, like HistClose.
    ''' </summary>
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface
