Option Strict On
Option Explicit On

''' <summary>
''' Unlike most interfaces here, it has no Guid attribute.
''' </summary>
Public Interface IOrderClassInfo
    Property LegID As Integer
    Property OrderClass As IOrder.enuOrderClass
    'For OptionCalls, OptionPuts, OptionSpreads
    Property OptionExpiration As Integer
    Property OptionITM As Boolean
    ''' <summary>
    ''' Single keeps about 7 significant digits, which is enough for offsets such as -1.50.
    ''' </summary>
    Property OptionOffsetAmount As Single    'typically used only for multi-order events where the offset amount would be the same but relative to underlyer's entry price i.e. Buy Iron Condor ITM 1)Short Call Market 2)Short Put Limit Offset=-1.50
    Property OptionContract As IOption

    'For Spreads
    Property QuantityPercent As Single
    Property IsLong As Boolean
    Property IsLeg As Boolean
End Interface
