Option Explicit On 
Option Strict On

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrderClassInfo"]/*' />
Public Interface IOrderClassInfo

    'Persistance
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_LegID"]/*' />
    Property LegID() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OrderClass"]/*' />
    Property OrderClass() As IOrder.enuOrderClass
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OptionExpiration"]/*' />
    Property OptionExpiration() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OptionITM"]/*' />
    Property OptionITM() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OptionOffsetAmount"]/*' />
    Property OptionOffsetAmount() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OptionRoll"]/*' />
    Property OptionRoll() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_OptionContract"]/*' />
    Property OptionContract() As IOption
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_QuantityPercent"]/*' />
    Property QuantityPercent() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_IsLong"]/*' />
    Property IsLong() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrderClassInfo_IsLeg"]/*' />
    Property IsLeg() As Boolean
End Interface
