' Holds one option contract's identity (underlying, call flag, strike, expiration, unit and
' symbols) and implements IOption with ordering, copying and binary persistence. Several
' properties are Private and reachable only through IOption references. CompareTo defines a
' field-by-field sort order, Clone and CopyProperties move the same seven core fields between
' instances, and ToBinary/FromBinary stream a five-field subset that must be read back in the same
' order.
Option Strict On
Option Explicit On

Public Class COption
    Implements IOption
    Private msSymbol As String = ""
    Private msOldSymbol As String = ""
    Private msUnderlyingSymbol As String = ""
    Private mbCall As Boolean
    Private mfStrikePrice As Single
    Private mdExpirationDate As Date
    Private mnUnit As Integer
    ''' <summary>
    ''' New instances count as coming from a real chain and as regular options until IsFromRealChain
    ''' or Type is set.
    ''' </summary>
    Private mbRealChain As Boolean = True
    Private mnOptionType As enuOptionType = enuOptionType.enuRegular

#Region "IComparable"
    ''' <summary>
    ''' Orders by call flag, expiration, old symbol, strike, symbol, underlying and unit, stopping
    ''' at the first difference. Each step negates other.CompareTo(mine), which gives the sign of
    ''' comparing this instance to the argument; e.g. if this expires earlier, the other's date
    ''' compares greater, the negation is negative and this sorts first. Nothing or a non-IOption
    ''' argument yields -1, so such objects never compare equal.
    ''' </summary>
    Function CompareTo(ByVal oObject As Object) As Integer Implements System.IComparable.CompareTo
        CompareTo = -1 'not equal

        If oObject Is Nothing Then Exit Function
        If Not TypeOf (oObject) Is IOption Then Exit Function

        Dim nResult As Integer
        Dim oOption As IOption = CType(oObject, IOption)

        nResult = -oOption.Call.CompareTo(mbCall)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.ExpirationDate.CompareTo(mdExpirationDate)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.OldSymbol.CompareTo(msOldSymbol)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.StrikePrice.CompareTo(mfStrikePrice)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.Symbol.CompareTo(msSymbol)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.UnderlyingSymbol.CompareTo(msUnderlyingSymbol)
        If nResult <> 0 Then Return nResult
        nResult = -oOption.Unit.CompareTo(mnUnit)
        Return nResult
    End Function
#End Region

#Region "IOption"
    ''' <summary>
    ''' Copies the seven core fields into a new COption; the real-chain flag and option type are not
    ''' copied, so the clone has True and enuRegular.
    ''' </summary>
    Private Function Clone() As IOption Implements IOption.Clone
        Dim oClone As IOption = New COption
        oClone.Call = mbCall
        oClone.ExpirationDate = mdExpirationDate
        oClone.OldSymbol = msOldSymbol
        oClone.StrikePrice = mfStrikePrice
        oClone.Symbol = msSymbol
        oClone.UnderlyingSymbol = msUnderlyingSymbol
        oClone.Unit = mnUnit
        Return oClone
    End Function

    ''' <summary>
    ''' Overwrites the same seven fields as Clone from any IOption, leaving this instance's
    ''' real-chain flag and type unchanged.
    ''' </summary>
    Private Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties
        mbCall = oSource.Call
        mdExpirationDate = oSource.ExpirationDate
        msOldSymbol = oSource.OldSymbol
        mfStrikePrice = oSource.StrikePrice
        msSymbol = oSource.Symbol
        msUnderlyingSymbol = oSource.UnderlyingSymbol
        mnUnit = oSource.Unit
    End Sub
#End Region

#Region " Serialization"
    ''' <summary>
    ''' Writes symbol, call flag, strike, expiration as an OLE Automation double, and unit;
    ''' FromBinary must read them in exactly this order and with these types.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As IO.BinaryWriter) Implements IOption.ToBinary
        oBin.Write(msSymbol)
        oBin.Write(mbCall)
        oBin.Write(mfStrikePrice)
        oBin.Write(mdExpirationDate.ToOADate)
        oBin.Write(mnUnit)
    End Sub
    ''' <summary>
    ''' Fields not in the stream (old and underlying symbols, real-chain flag, type) keep whatever
    ''' values this instance already had.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As IO.BinaryReader) Implements IOption.FromBinary
        msSymbol = oBin.ReadString
        mbCall = oBin.ReadBoolean
        mfStrikePrice = oBin.ReadSingle
        mdExpirationDate = Date.FromOADate(oBin.ReadDouble)
        mnUnit = oBin.ReadInt32()
    End Sub
#End Region

#Region "public"
    Public Property Symbol() As String Implements IOption.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' Private, so this member is reachable only through an IOption reference; the same holds for
    ''' Call, ExpirationDate, Unit, IsFromRealChain and Type.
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
        Set(ByVal Value As Boolean)
            mbRealChain = Value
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
    ''' IsRegular, IsWeekly and IsQuarterly are derived from the stored Type and have no setters of
    ''' their own.
    ''' </summary>
    Public ReadOnly Property IsRegular() As Boolean Implements IOption.IsRegular
        Get
            Return mnOptionType = enuOptionType.enuRegular
        End Get
    End Property

    Public ReadOnly Property IsWeekly() As Boolean Implements IOption.IsWeekly
        Get
            Return mnOptionType = enuOptionType.enuWeekly
        End Get
    End Property

    Public ReadOnly Property IsQuarterly() As Boolean Implements IOption.IsQuarterly
        Get
            Return mnOptionType = enuOptionType.enuQuarterly
        End Get
    End Property

#End Region

End Class
