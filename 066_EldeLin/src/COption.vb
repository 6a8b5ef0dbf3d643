''' <summary>
''' Represents one option contract through IOption: call/put flag, strike, expiration, unit, symbol,
''' former symbol, underlying symbol, a chain-origin flag and an expiry category. CompareTo orders
''' options by seven of these fields in a fixed priority, so a sorted list puts puts before calls
''' and then orders by expiration, and so on. Clone and CopyProperties move those same seven fields.
''' ToBinary and FromBinary persist only five of them, in a fixed sequence. Several members are
''' Private yet implement IOption, so other code reaches them only through an IOption reference.
''' </summary>
Public Class COption
    Implements IOption

    Private msSymbol As String = ""
    Private msOldSymbol As String = ""
    Private msUnderlyingSymbol As String = ""
    Private mbCall As Boolean
    Private mfStrikePrice As Single
    Private mdExpirationDate As DateTime
    Private mnUnit As Integer
    ''' <summary>
    ''' Defaults to True. Clone and CopyProperties do not copy it and FromBinary does not read it,
    ''' so a new or cloned option keeps True until IsFromRealChain is set.
    ''' </summary>
    Private mbRealChain As Boolean = True
    ''' <summary>
    ''' Starts as enuRegular. Each of the four Is... properties below tests this one field against a
    ''' single enum value.
    ''' </summary>
    Private mnOptionType As enuOptionType = EldeLin.enuOptionType.enuRegular

    Public Function CompareTo(ByVal oObject As Object) As System.Int32 Implements System.IComparable.CompareTo
        'cannot compare against null object
        If oObject Is Nothing Then
            ' Returning -1 reports this instance as preceding Nothing and any object that is not
            ' an IOption.
            Return -1
        End If
        If Not (TypeOf (oObject) Is IOption) Then
            Return -1
        End If
        Dim oOption As IOption = oObject
        Dim nResult As Int32
        ' Negating other.CompareTo(this) gives the sign of this compared with other. Boolean False
        ' sorts below True, so a put comes before a call. For example, this put against another
        ' call gives -(True.CompareTo(False)) = -1.
        nResult = -oOption.Call.CompareTo(mbCall)
        If nResult <> 0 Then
            Return nResult
        End If

        ' A tie on the call flag falls through field by field, and the first non-zero result
        ' decides. So an earlier expiry comes first even when its strike is higher.
        nResult = -oOption.ExpirationDate.CompareTo(mdExpirationDate)
        If nResult <> 0 Then
            Return nResult
        End If

        ' String.CompareTo is culture-sensitive, so symbol order follows the current culture
        ' rather than ordinal character codes.
        nResult = -oOption.OldSymbol.CompareTo(msOldSymbol)
        If nResult <> 0 Then
            Return nResult
        End If

        nResult = -oOption.StrikePrice.CompareTo(mfStrikePrice)
        If nResult <> 0 Then
            Return nResult
        End If

        nResult = -oOption.Symbol.CompareTo(msSymbol)
        If nResult <> 0 Then
            Return nResult
        End If
        nResult = -oOption.UnderlyingSymbol.CompareTo(msUnderlyingSymbol)
        If nResult <> 0 Then
            Return nResult
        End If

        ' Returns 0 only when all seven fields are equal. Type and IsFromRealChain take no part,
        ' so options that differ only there compare equal.
        Return -oOption.Unit.CompareTo(mnUnit)
    End Function

    '***********************************************************************
    'Copy this option's variables to a new option, and then return the new
    'option.
    '***********************************************************************
    Private Function IOption_Clone() As IOption Implements EldeLin.IOption.Clone
        ' The new COption starts from its field defaults, so its Type is enuRegular and
        ' IsFromRealChain is True, whatever this option holds.
        Dim oOption As IOption
        oOption = New COption
        oOption.Call = mbCall
        oOption.ExpirationDate = mdExpirationDate
        oOption.OldSymbol = msOldSymbol
        oOption.StrikePrice = mfStrikePrice
        oOption.Symbol = msSymbol
        oOption.UnderlyingSymbol = msUnderlyingSymbol
        oOption.Unit = mnUnit
        Return (oOption)
    End Function

    '***********************************************************************
    'Copy our option's variables to this option's variables. 
    '***********************************************************************
    Private Sub IOption_CopyProperties(ByVal oSource As IOption) Implements EldeLin.IOption.CopyProperties
        ' Overwrites the same seven fields that Clone copies; this option's Type and
        ' IsFromRealChain keep their current values.
        mbCall = oSource.Call
        mdExpirationDate = oSource.ExpirationDate
        msOldSymbol = oSource.OldSymbol
        mfStrikePrice = oSource.StrikePrice
        msSymbol = oSource.Symbol
        msUnderlyingSymbol = oSource.UnderlyingSymbol
        mnUnit = oSource.Unit
    End Sub

    '***********************************************************************
    '*  Usage:
    '   ToBinary(oBin)
    '*  Description:
    'write the content of this option to a binary stream.
    '***********************************************************************
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter) Implements IOption.ToBinary
        ' This write order is the record format, and FromBinary must read the same five values in
        ' the same order. Old symbol, underlying symbol, type and chain flag are not stored.
        oBin.Write(msSymbol)
        oBin.Write(mbCall)
        oBin.Write(mfStrikePrice)
        ' The expiration is stored as an OLE Automation date double with no time-zone conversion,
        ' unlike the UTC step COrderStrategy applies to its dates.
        oBin.Write(mdExpirationDate.ToOADate)
        oBin.Write(mnUnit)
    End Sub
    '***********************************************************************
    '*  Usage:
    '   FromBinary(oBin)
    '*  Description:
    'reads the content of this option from a binary stream.
    '***********************************************************************
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader) Implements IOption.FromBinary
        ' Fields that are not in the stream keep the values this instance already had, so reading
        ' into a reused object leaves its old underlying symbol in place.
        msSymbol = oBin.ReadString
        mbCall = oBin.ReadBoolean
        mfStrikePrice = oBin.ReadSingle
        mdExpirationDate = DateTime.FromOADate(oBin.ReadDouble)
        mnUnit = oBin.ReadInt32
    End Sub

    Public Property Symbol() As String Implements IOption.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' A Private member that implements IOption can be called only through an IOption-typed
    ''' reference. That is how CompareTo reads this field on the other option.
    ''' </summary>
    Private Property OldSymbol() As String Implements IOption.OldSymbol
        Get
            Return msOldSymbol
        End Get
        Set(ByVal Value As String)
            msOldSymbol = Value
        End Set
    End Property

    Public Property UnderlyingSymbol() As String Implements IOption.UnderlyingSymbol
        Get
            Return msUnderlyingSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyingSymbol = Value
        End Set
    End Property

    Private Property [Call]() As Boolean Implements IOption.Call
        Get
            Return mbCall
        End Get
        Set(ByVal Value As Boolean)
            mbCall = Value
        End Set
    End Property

    Public Property StrikePrice() As Single Implements IOption.StrikePrice
        Get
            Return mfStrikePrice
        End Get
        Set(ByVal Value As Single)
            mfStrikePrice = Value
        End Set
    End Property

    Private Property ExpirationDate() As Date Implements IOption.ExpirationDate
        Get
            Return mdExpirationDate
        End Get
        Set(ByVal Value As Date)
            mdExpirationDate = Value
        End Set
    End Property

    Private Property Unit() As Integer Implements IOption.Unit
        Get
            Return mnUnit
        End Get
        Set(ByVal Value As Integer)
            mnUnit = Value
        End Set
    End Property

    Private Property IsFromRealChain() As Boolean Implements IOption.IsFromRealChain
        Get
            Return mbRealChain
        End Get
        Set(ByVal value As Boolean)
            mbRealChain = value
        End Set
    End Property

    Private Property Type() As enuOptionType Implements IOption.Type
        Get
            Return mnOptionType
        End Get
        Set(ByVal Value As enuOptionType)
            mnOptionType = Value
        End Set
    End Property
    ''' <summary>
    ''' The four Is... checks are read-only views of the Type field; change the category through
    ''' Type.
    ''' </summary>
    Public ReadOnly Property IsRegular() As Boolean Implements IOption.IsRegular
        Get
            Return (mnOptionType = enuOptionType.enuRegular)
        End Get
    End Property
    Public ReadOnly Property IsWeekly() As Boolean Implements IOption.IsWeekly
        Get
            Return (mnOptionType = enuOptionType.enuWeekly)
        End Get
    End Property
    Public ReadOnly Property IsIntraWeek() As Boolean Implements IOption.IsIntraWeek
        Get
            Return (mnOptionType = enuOptionType.enuIntraWeek)
        End Get
    End Property
    Public ReadOnly Property IsQuarterly() As Boolean Implements IOption.IsQuarterly
        Get
            Return (mnOptionType = enuOptionType.enuQuarterly)
        End Get
    End Property
End Class
