Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionSearchDistance"]/*' />
<Guid("2FD40637-0F12-45D1-B494-EAD9492C7C51")> _
Public Interface IOptionSearchDistance

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchDistance_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchDistance_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchDistance_CompareTo"]/*' />
    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_Leg1"]/*' />
    Property Leg1() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_Leg2"]/*' />
    Property Leg2() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_MinStrikeDistance"]/*' />
    Property MinStrikeDistance() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_MinExpirationDistance"]/*' />
    Property MinExpirationDistance() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_MaxStrikeDistance"]/*' />
    Property MaxStrikeDistance() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchDistance_MaxExpirationDistance"]/*' />
    Property MaxExpirationDistance() As Integer

End Interface
