Option Explicit On
Option Strict On

Imports System.IO

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOption"]/*' />
Public Interface IOption
    Inherits IComparable

    'Our Clone method for the IOption interface
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOption_Clone"]/*' />
    Function Clone() As IOption

    'Our copyproperties method should do a deepcopy of the IOption copying all of the individual properties
    'from the target object to ourself
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOption_CopyProperties"]/*' />
    Sub CopyProperties(ByVal oSource As IOption)

    'Persistance
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOption_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOption_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_Symbol"]/*' />
    Property Symbol() As String

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_OldSymbol"]/*' />
    Property OldSymbol() As String

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_UnderlyingSymbol"]/*' />
    Property UnderlyingSymbol() As String

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_Call"]/*' />
    Property [Call]() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_StrikePrice"]/*' />
    Property StrikePrice() As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_ExpirationDate"]/*' />
    Property ExpirationDate() As Date

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_Unit"]/*' />
    Property Unit() As Integer

    ''' <summary>
    ''' This is settable, unlike IsRegular, IsWeekly and IsQuarterly, which cannot be assigned
    ''' through this interface. Implementations of CopyProperties and the binary round trip need to
    ''' carry it along with the other properties.
    ''' </summary>
    Property IsFromRealChain() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_Type"]/*' />
    Property [Type]() As enuOptionType

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_IsRegular"]/*' />
    ReadOnly Property IsRegular() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOption_IsWeekly"]/*' />
    ReadOnly Property IsWeekly() As Boolean

    ''' <summary>
    ''' This is read-only like IsRegular and IsWeekly, so a caller cannot force the flag. It comes
    ''' only from the implementation.
    ''' </summary>
    ReadOnly Property IsQuarterly() As Boolean

End Interface
