' Represents one option contract as an IOption descriptor (symbol, side, strike, expiry,
' underlying, unit) plus the latest quote and greeks, kept in single-precision fields. SetData or
' Load fills those fields, and Save writes the same attribute set that Load reads back. The
' current-quote properties return the stored fields, while Change and ChangePct are derived from
' Last and PrevClose. The Hist properties and TheoreticalLast instead price the contract from one
' record of a CNSDPBase series through its OptionData, with CalcStats and CalcGreeks supplying
' open interest, IV and greeks. The public getters, SetData, Load and Save all use the same
' filtered catch, which logs the error and returns the type's default value.
Imports System.Xml
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSIndicators
Imports OSUtility.modXmlUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modOptionsUtils

''' <summary>
''' This class holds information for a single option in an PrilaVik series
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Stores one option's latest quote and greeks as given, and derives historical values on demand
''' from an underlying series passed to each Hist property. Nothing derived is cached.
''' </summary>
Public Class COptionContract
  Implements IOptionContract

  ''' <summary>
  ''' Describes the contract itself: symbol, call or put, strike, expiration, underlying and unit.
  ''' Every Hist property, CalcStats, CalcGreeks, SetData and Save read it, so it must be set before
  ''' any of them is used.
  ''' </summary>
  Private moContract As IOption
  ''' <summary>
  ''' Latest quote and greek values. Only SetData and Load write them, and the Last setter also
  ''' writes mfLast; until then each holds zero.
  ''' </summary>
  Private mfBid As Single
  Private mfAsk As Single
  Private mfOpen As Single
  Private mfHigh As Single
  Private mfLow As Single
  Private mfLast As Single
  Private mfVolume As Single
  Private mfOpenInterest As Single
  Private mfPrevClose As Single
  Private mfPrevVolume As Single
  Private mfIV As Single
  Private mfDelta As Single
  Private mfTheta As Single
  Private mfVega As Single
  Private mfGamma As Single
  ''' <summary>
  ''' Time stamp of the stored quote, exposed as the Date property and saved as LastUpdated.
  ''' </summary>
  Private mdLastUpdated As Date

  ''' <summary>
  ''' Leaves moContract as Nothing, so Contract must be assigned or Load must be called before any
  ''' member that reads the contract.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>A contract of the option symbol on the underlying given (call or put, expiry and strike read from the symbol).</summary>
  Public Sub New(ByVal sOptionSymbol As String, ByVal sUnderlyingSymbol As String)
    Dim oOption As IOption = New COption
    ' sUnderlying receives the underlying parsed from the symbol but is never used; the underlying
    ' always comes from the sUnderlyingSymbol argument.
    Dim bCall As Boolean, sUnderlying As String = String.Empty, dExpiration As Date, fStrike As Single
    oOption.Symbol = sOptionSymbol
    ' When the symbol does not parse, the contract keeps only its symbol and underlying, and side,
    ' expiration and strike stay at their defaults (False, the default Date, 0).
    If modOptionsUtils.ParseOptionSymbol(sOptionSymbol, bCall, sUnderlying, dExpiration, fStrike) Then
      oOption.Call = bCall
      oOption.ExpirationDate = dExpiration
      oOption.StrikePrice = fStrike
    End If
    oOption.UnderlyingSymbol = sUnderlyingSymbol
    moContract = oOption
  End Sub


  ''' <summary>
  ''' Store the incoming data in this contract
  ''' </summary>
  ''' <param name="nUnit"></param>
  ''' <param name="fBid"></param>
  ''' <param name="fAsk"></param>
  ''' <param name="fOpen"></param>
  ''' <param name="fHigh"></param>
  ''' <param name="fLow"></param>
  ''' <param name="fLast"></param>
  ''' <param name="fVolume"></param>
  ''' <param name="fOpenInterest"></param>
  Public Sub SetData(ByVal nUnit As Integer, ByVal fBid As Single, ByVal fAsk As Single,
        ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single,
        ByVal fLast As Single, ByVal fPrevClose As Single, ByVal fVolume As Single, ByVal fPrevVolume As Single,
        ByVal fOpenInterest As Single, ByVal fIV As Single, ByVal fDelta As Single, ByVal fGamma As Single, ByVal fTheta As Single, ByVal fVega As Single, ByVal dLastUpdated As Date)
    'This method attempts to save ALL current price data from this Option contract

    Dim sTemp As String = String.Empty
    ' Unit is stored on the IOption rather than in a field, so this line needs moContract to be
    ' set. If it is Nothing, the exception is raised before any quote field is assigned.
    Try
      moContract.Unit = nUnit
      mfBid = fBid
      mfAsk = fAsk
      mfOpen = fOpen
      mfHigh = fHigh
      mfLow = fLow
      mfLast = fLast
      mfPrevClose = fPrevClose
      mfVolume = fVolume
      mfPrevVolume = fPrevVolume
      mfOpenInterest = fOpenInterest
      mfIV = fIV
      mfDelta = fDelta
      mfGamma = fGamma
      mfTheta = fTheta
      mfVega = fVega
      mdLastUpdated = dLastUpdated
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
      ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers can still
      ' see the exception record. FilterNativeException fills sTemp, and that text is appended to
      ' the managed stack trace in the log. An exception is caught and logged here only when the
      ' filter returns True; otherwise it propagates to the caller.
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
    End Try
  End Sub

  Public Property Contract() As IOption Implements IOptionContract.Contract
    Get
      Dim sTemp As String = String.Empty
      Try
        ' Returns the stored IOption itself, so the caller reads the same descriptor that the Hist
        ' and Calc members use.
        Contract = moContract
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
    Set(oValue As IOption)
      moContract = oValue
    End Set
  End Property

  ReadOnly Property Bid() As Single Implements IOptionContract.Bid
    Get
      Dim sTemp As String = String.Empty
      Try
        Bid = mfBid
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Ask() As Single Implements IOptionContract.Ask
    Get
      Dim sTemp As String = String.Empty
      Try
        Ask = mfAsk
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Open() As Single Implements IOptionContract.Open
    Get
      Dim sTemp As String = String.Empty
      Try
        Open = mfOpen
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property High() As Single Implements IOptionContract.High
    Get
      Dim sTemp As String = String.Empty
      Try
        High = mfHigh
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Low() As Single Implements IOptionContract.Low
    Get
      Dim sTemp As String = String.Empty
      Try
        Low = mfLow
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Last is the only quote with a public setter. Writing it changes what Change and ChangePct
  ''' return.
  ''' </summary>
  Public Property Last() As Single Implements IOptionContract.Last
    Get
      Dim sTemp As String = String.Empty
      Try
        Last = mfLast
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
    Set(ByVal Value As Single)
      mfLast = Value
    End Set
  End Property

  ReadOnly Property Volume() As Single Implements IOptionContract.Volume
    Get
      Dim sTemp As String = String.Empty
      Try
        Volume = mfVolume
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property PrevVolume() As Single Implements IOptionContract.PrevVolume
    Get
      Dim sTemp As String = String.Empty
      Try
        PrevVolume = mfPrevVolume
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property OpenInterest() As Single Implements IOptionContract.OpenInterest
    Get
      Dim sTemp As String = String.Empty
      Try
        OpenInterest = mfOpenInterest
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property PrevClose() As Single Implements IOptionContract.PrevClose
    Get
      Dim sTemp As String = String.Empty
      Try
        PrevClose = mfPrevClose
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property
  ReadOnly Property Change() As Single Implements IOptionContract.Change
    Get
      Dim sTemp As String = String.Empty
      Try
        ' A zero in either Last or PrevClose counts as missing data, so the result is 0. For
        ' example, Last 2.50 with PrevClose 0 gives 0, not 2.50.
        If mfLast <> 0 And mfPrevClose <> 0 Then
          Change = (mfLast - mfPrevClose)
        Else
          Change = 0
        End If
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get

  End Property

  ReadOnly Property ChangePct() As Single Implements IOptionContract.ChangePct
    Get
      Dim sTemp As String = String.Empty
      Try
        ' The same guard also keeps the division away from a zero PrevClose. For example, Last
        ' 2.50 with PrevClose 2.00 gives (0.50 / 2.00) * 100 = 25.
        If mfLast <> 0 And mfPrevClose <> 0 Then
          ChangePct = ((mfLast - mfPrevClose) / mfPrevClose) * 100
        Else
          ChangePct = 0
        End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property IV() As Single Implements IOptionContract.IV
    Get
      Dim sTemp As String = String.Empty
      Try
        IV = mfIV
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Delta() As Single Implements IOptionContract.Delta
    Get
      Dim sTemp As String = String.Empty
      Try
        Delta = mfDelta
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Gamma() As Single Implements IOptionContract.Gamma
    Get
      Dim sTemp As String = String.Empty
      Try
        Gamma = mfGamma
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Theta() As Single Implements IOptionContract.Theta
    Get
      Dim sTemp As String = String.Empty
      Try
        Theta = mfTheta
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property Vega() As Single Implements IOptionContract.Vega
    Get
      Dim sTemp As String = String.Empty
      Try
        Vega = mfVega
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property [Date]() As Date Implements IOptionContract.[Date]
    Get
      Dim sTemp As String = String.Empty
      Try
        [Date] = mdLastUpdated
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Prices the contract at record nRec of oDp. If that record's date is on or after expiration,
  ''' fTemp keeps its default and the result is 0.
  ''' </summary>
  ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistHigh
    Get
      Dim sTemp As String = String.Empty
      Dim fTemp As Single
      Try
        If oDp.Date(nRec) < moContract.ExpirationDate Then
          ' A call is worth most when the underlying is highest, so it is priced from the record's
          ' High. A put is worth most when the underlying is lowest, so it is priced from the
          ' record's Low.
          If moContract.Call Then
            fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec))
          Else
            fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec))
          End If
        End If
        HistHigh = fTemp
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Prices the contract from the newest record of the series. For example, with NumRec 120 it uses
  ''' record 119's date and close, and an empty series returns 0 through the early Return.
  ''' </summary>
  ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single Implements IOptionContract.TheoreticalLast
    Get
      Dim sTemp As String = String.Empty
      Dim nRecLast As Integer
      Try
        nRecLast = oDp.NumRec - 1
        If nRecLast < 0 Then
          Return 0
        End If
        ' Calls OptionPriceEx, not the OptionPrice used by the Hist properties. The date is read
        ' through oDp.NumRec - 1, which is the same index as nRecLast.
        TheoreticalLast = oDp.OptionData.OptionPriceEx(oDp.Date(oDp.NumRec - 1), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRecLast))
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' The close is a single value, so unlike HistHigh and HistLow there is no swap between call and
  ''' put here. The result is 0 on or after expiration.
  ''' </summary>
  ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistClose
    Get
      Dim sTemp As String = String.Empty
      Dim fTemp As Single
      Try
        If oDp.Date(nRec) < moContract.ExpirationDate Then
          fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRec))
        End If
        HistClose = fTemp
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Mirror of HistHigh: a call is lowest when the underlying is at its Low, and a put is lowest
  ''' when the underlying is at its High.
  ''' </summary>
  ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistLow
    Get
      Dim sTemp As String = String.Empty
      Dim fTemp As Single
      Try
        If oDp.Date(nRec) < moContract.ExpirationDate Then
          If moContract.Call Then
            fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec))
          Else
            fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec))
          End If
        End If
        HistLow = fTemp
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Priced from the record's Open for both sides, and 0 on or after expiration.
  ''' </summary>
  ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistOpen
    Get
      Dim sTemp As String = String.Empty
      Dim fTemp As Single
      Try
        If oDp.Date(nRec) < moContract.ExpirationDate Then
          fTemp = oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Open(nRec))
        End If
        HistOpen = fTemp
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' CalcStats returns open interest and IV together, but only the interest is used here. Reading
  ''' both HistInterest and HistIV for one record calls GetOptionStats twice.
  ''' </summary>
  ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistInterest
    Get
      Dim sTemp As String = String.Empty
      Dim fIV As Single
      Dim fOpenInterest As Single
      Try
        ' If CalcStats returns early for a record on or after expiration, fOpenInterest keeps its
        ' initial zero.
        Call CalcStats(oDp, nRec, fOpenInterest, fIV)
        HistInterest = fOpenInterest
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistIV
    Get
      Dim sTemp As String = String.Empty
      Dim fIV As Single
      Dim fOpenInterest As Single
      Try
        Call CalcStats(oDp, nRec, fOpenInterest, fIV)
        HistIV = fIV
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Each of HistDelta, HistGamma and HistTheta runs the full CalcGreeks chain and keeps one
  ''' output. Reading all three for a record runs the stats lookup and the greek calculation three
  ''' times.
  ''' </summary>
  ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistDelta
    Get
      Dim sTemp As String = String.Empty
      Dim fDelta As Single
      Dim fGamma As Single
      Dim fTheta As Single
      Try
        Call CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
        HistDelta = fDelta
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistGamma
    Get
      Dim sTemp As String = String.Empty
      Dim fDelta As Single
      Dim fGamma As Single
      Dim fTheta As Single
      Try
        Call CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
        HistGamma = fGamma
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistTheta
    Get
      Dim sTemp As String = String.Empty
      Dim fDelta As Single
      Dim fGamma As Single
      Dim fTheta As Single
      Try
        Call CalcGreeks(oDp, nRec, fDelta, fGamma, fTheta)
        HistTheta = fTheta
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Replaces any previous descriptor with a new COption built from the Contract element's
  ''' attributes, then overwrites every quote field. Returns True only after all attributes are
  ''' read.
  ''' </summary>
  Public Function Load(ByVal xmlNode As Xml.XmlNode, ByVal sUnderlyingSymbol As String) As Boolean
    Dim sTemp As String = String.Empty
    Dim bTemp As Boolean
    Try
      moContract = New COption
      moContract.Symbol = GetXMLValue(xmlNode, "@Symbol")
      ' The contract's properties are passed ByRef, so Visual Basic copies the parsed values back
      ' into them after the call. The underlying argument is Nothing because the underlying comes
      ' from sUnderlyingSymbol.
      bTemp = ParseOptionSymbol(moContract.Symbol, moContract.Call, Nothing, moContract.ExpirationDate, moContract.StrikePrice)
      ' On a failed parse the method returns False, leaving the new descriptor with only its
      ' Symbol set and the quote fields unchanged from before.
      If bTemp = False Then
        Load = False
        Exit Function
      End If
      ' Type is not stored in the XML; it is derived from the parsed expiration each time the
      ' contract loads.
      moContract.Type = DetermineOptionType(moContract.ExpirationDate)
      moContract.UnderlyingSymbol = sUnderlyingSymbol
      moContract.Unit = StringToIntegerUS(GetXMLValue(xmlNode, "@Unit"))
      ' Uses the US-format readers that pair with the DateFormatToUS and NumericToUS writers in
      ' Save, so values written by Save are read back in the same format.
      mdLastUpdated = DateStringToUS(GetXMLValue(xmlNode, "@LastUpdated"))
      mfAsk = StringToNumericUS(GetXMLValue(xmlNode, "@Ask"))
      mfBid = StringToNumericUS(GetXMLValue(xmlNode, "@Bid"))
      mfOpen = StringToNumericUS(GetXMLValue(xmlNode, "@Open"))
      mfHigh = StringToNumericUS(GetXMLValue(xmlNode, "@High"))
      mfLow = StringToNumericUS(GetXMLValue(xmlNode, "@Low"))
      mfLast = StringToNumericUS(GetXMLValue(xmlNode, "@Last"))
      mfPrevClose = StringToNumericUS(GetXMLValue(xmlNode, "@PrevClose"))
      mfVolume = StringToNumericUS(GetXMLValue(xmlNode, "@Volume"))
      mfPrevVolume = StringToNumericUS(GetXMLValue(xmlNode, "@PrevVolume"))
      mfOpenInterest = StringToNumericUS(GetXMLValue(xmlNode, "@OpenInterest"))
      mfIV = StringToNumericUS(GetXMLValue(xmlNode, "@IV"))
      mfDelta = StringToNumericUS(GetXMLValue(xmlNode, "@Delta"))
      mfGamma = StringToNumericUS(GetXMLValue(xmlNode, "@Gamma"))
      mfTheta = StringToNumericUS(GetXMLValue(xmlNode, "@Theta"))
      mfVega = StringToNumericUS(GetXMLValue(xmlNode, "@Vega"))
      ' If an exception is caught before this line, Load returns the default False, and the fields
      ' assigned before the failure keep their new values.
      Load = True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
    End Try
  End Function

  ''' <summary>
  ''' Writes one Contract element with an XMLNewLine call before its start and before its end. The
  ''' attribute names match the ones Load reads. UnderlyingSymbol and Type are not written, because
  ''' Load takes the underlying as a parameter and derives Type from the symbol.
  ''' </summary>
  Public Sub Save(xmlWriter As Xml.XmlTextWriter)
    Dim sTemp As String = String.Empty
    Try
      With xmlWriter
        XMLNewLine(xmlWriter, 2)
        .WriteStartElement("Contract")
        .WriteAttributeString("Symbol", moContract.Symbol)
        .WriteAttributeString("LastUpdated", DateFormatToUS(mdLastUpdated))
        .WriteAttributeString("Unit", NumericToUS(moContract.Unit))
        .WriteAttributeString("Ask", NumericToUS(mfAsk))
        .WriteAttributeString("Bid", NumericToUS(mfBid))
        .WriteAttributeString("Open", NumericToUS(mfOpen))
        .WriteAttributeString("High", NumericToUS(mfHigh))
        .WriteAttributeString("Low", NumericToUS(mfLow))
        .WriteAttributeString("Last", NumericToUS(mfLast))
        .WriteAttributeString("PrevClose", NumericToUS(mfPrevClose))
        .WriteAttributeString("Volume", NumericToUS(mfVolume))
        .WriteAttributeString("PrevVolume", NumericToUS(mfPrevVolume))
        .WriteAttributeString("OpenInterest", NumericToUS(mfOpenInterest))
        .WriteAttributeString("IV", NumericToUS(mfIV))
        .WriteAttributeString("Delta", NumericToUS(mfDelta))
        .WriteAttributeString("Gamma", NumericToUS(mfGamma))
        .WriteAttributeString("Theta", NumericToUS(mfTheta))
        .WriteAttributeString("Vega", NumericToUS(mfVega))
        XMLNewLine(xmlWriter, 2)
        .WriteEndElement()
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTemp)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTemp, False)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the three greeks for record nRec from the open interest and IV that CalcStats supplies.
  ''' </summary>
  Private Sub CalcGreeks(ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByRef fHistDelta As Single, ByRef fHistGamma As Single, ByRef fHistTheta As Single)
    Dim fOpenInterest As Single
    Dim fIV As Single

    ' For a record inside the series dated on or after expiration, the method returns early and
    ' leaves the ByRef outputs untouched, so callers that pass zeros get 0.
    If nRec >= 0 And nRec < oDp.NumRec Then
      If oDp.Date(nRec) >= moContract.ExpirationDate Then
        Return
      End If
    End If
    With moContract
      Call CalcStats(oDp, nRec, fOpenInterest, fIV)
      ' Passes the side, the record's close, the strike, the looked-up open interest and IV, the
      ' record date and the expiration to OptionCalculateDeltaGammaTheta, which writes the three
      ' ByRef outputs.
      Call OptionCalculateDeltaGammaTheta(.Call, oDp.Close(nRec), .StrikePrice, fOpenInterest, fIV, oDp.Date(nRec), .ExpirationDate, fHistDelta, fHistGamma, fHistTheta)
    End With
  End Sub

  ''' <summary>
  ''' Gets open interest and IV for record nRec from the series' OptionData, writing them into the
  ''' ByRef arguments. CalcGreeks, HistInterest and HistIV all depend on it.
  ''' </summary>
  Private Sub CalcStats(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByRef fHistInterest As Single, ByRef fHistIV As Single)
    ' As in CalcGreeks, a record inside the series dated on or after expiration returns without
    ' touching the outputs.
    If nRec >= 0 And nRec < oDP.NumRec Then
      If oDP.Date(nRec) >= moContract.ExpirationDate Then
        Return
      End If
    End If
    ' The lookup uses the record's date and close together with the contract's side, strike and
    ' expiration.
    oDP.OptionData.GetOptionStats(oDP.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDP.Close(nRec), fHistInterest, fHistIV)
  End Sub
End Class
