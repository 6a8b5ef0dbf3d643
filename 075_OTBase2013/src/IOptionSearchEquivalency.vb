' Declares a COM-registered record of four Integer leg values, LegA1, LegA2, LegB1 and LegB2,
' joined by a comparison operator. It writes and reads itself through a caller-supplied binary
' writer and reader, and has a typed CompareTo for ordering against another instance. The nested
' enum lists five comparison operators from less to greater.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionSearchEquivalency"]/*' />
<Guid("3C7B28D8-FC78-499E-AD27-41CD9D5205AF")> _
Public Interface IOptionSearchEquivalency

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchEquivalency_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchEquivalency_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchEquivalency_CompareTo"]/*' />
    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchEquivalency_LegA1"]/*' />
    Property LegA1() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchEquivalency_LegA2"]/*' />
    Property LegA2() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchEquivalency_LegB1"]/*' />
    Property LegB1() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchEquivalency_LegB2"]/*' />
    Property LegB2() As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchEquivalency_LegOperator"]/*' />
    Property LegOperator() As enuLegOperator

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionSearchEquivalency_enuLegOperator"]/*' />
    <Guid("188DBBC2-386D-43BA-AAB9-805289B4DA35")> _
    Enum enuLegOperator
        ''' <summary>
        ''' Values run 0 to 4 in declaration order, so enuLess is 0 and is what an unassigned
        ''' variable of this type holds.
        ''' </summary>
        enuLess
        ''' <summary>
        ''' enuLessOrEqual is 1.
        ''' </summary>
        enuLessOrEqual
        ''' <summary>
        ''' enuEqual is 2, with the two less forms before it and the two greater forms after it.
        ''' </summary>
        enuEqual
        enuGreaterOrEqual
        ''' <summary>
        ''' enuGreater is 4. Inserting a member anywhere but the end renumbers those after it.
        ''' </summary>
        enuGreater
    End Enum

End Interface
