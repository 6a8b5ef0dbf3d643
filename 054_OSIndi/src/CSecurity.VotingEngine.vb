' Asks the host, through one event per product, whether each of the voting engine's products may
' be used, and keeps each answer in a Boolean flag that a read-only property reports.
' InitializeVotingEngine builds a fresh SID and CSecurityDescriptor for each product, raises that
' product's event with both, and reads Authorized() from the descriptor after the handlers return.
' SystemsAuthorization raises UpdateSystemsAuthorization and then calls InitializeSystem for the
' given customer. The remaining properties report stored ARM2 to ARM4 flags, split into stocks,
' funds and futures, and further product flags. AuthorizedARM2, 3 and 4 choose one of three flags
' by symbol type through a shared helper.
Option Strict On
Option Explicit On

Partial Public Class CSecurity

    ''' <summary>
    ''' The voting engine's products. Like the others, each is authorized only by a key the host
    ''' gives for the bytes of its event; with no handler, or a wrong key, it stays locked.
    ''' </summary>
    Public Delegate Sub AuthorizeEditFlowchartEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    ''' <summary>
    ''' Every delegate here has the same signature: the SID bytes and the descriptor built from
    ''' them. The handler returns nothing, and InitializeVotingEngine reads the answer from the
    ''' descriptor.
    ''' </summary>
    Public Delegate Sub AuthorizeRunAdvancedStrategiesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeVBX3CBEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM5StocksLiquidEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM5StocksRTMEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOTXPSEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)

    ''' <summary>
    ''' InitializeVotingEngine raises these once per call, in the order they are declared here.
    ''' </summary>
    Public Event AuthorizeEditFlowchart As AuthorizeEditFlowchartEventHandler
    Public Event AuthorizeRunAdvancedStrategies As AuthorizeRunAdvancedStrategiesEventHandler
    Public Event AuthorizeVBX3CB As AuthorizeVBX3CBEventHandler
    Public Event AuthorizeARM5StocksLiquid As AuthorizeARM5StocksLiquidEventHandler
    Public Event AuthorizeARM5StocksRTM As AuthorizeARM5StocksRTMEventHandler
    Public Event AuthorizeOTXPS As AuthorizeOTXPSEventHandler

    ''' <summary>
    ''' Results of the last InitializeVotingEngine run; each is False, the Boolean default, until
    ''' that method first runs.
    ''' </summary>
    Private mbAuthorizedEditFlowchart As Boolean
    Private mbAuthorizedRunAdvancedStrategies As Boolean
    Private mbAuthorizedVBX3CB As Boolean
    Private mbAuthorizedARM5StocksLiquid As Boolean
    Private mbAuthorizedARM5StocksRTM As Boolean
    Private mbOTXPS As Boolean

    ''' <summary>
    ''' Asks the host for each of the voting engine's products (called by Initialize).
    ''' </summary>
    Private Sub InitializeVotingEngine()
        Dim abSID() As Byte
        Dim oSecurityDescriptor As CSecurityDescriptor

        ' Each product gets a new SID and descriptor, and the descriptor is built from the same
        ' bytes the handler receives, so no product's outcome can carry over into the next one.
        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeEditFlowchart(abSID, oSecurityDescriptor)
        ' RaiseEvent returns only after every attached handler has run, so Authorized() sees
        ' whatever they did to the descriptor.
        mbAuthorizedEditFlowchart = oSecurityDescriptor.Authorized()

        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeRunAdvancedStrategies(abSID, oSecurityDescriptor)
        mbAuthorizedRunAdvancedStrategies = oSecurityDescriptor.Authorized()

        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeVBX3CB(abSID, oSecurityDescriptor)
        mbAuthorizedVBX3CB = oSecurityDescriptor.Authorized()

        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeARM5StocksLiquid(abSID, oSecurityDescriptor)
        mbAuthorizedARM5StocksLiquid = oSecurityDescriptor.Authorized()

        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeARM5StocksRTM(abSID, oSecurityDescriptor)
        mbAuthorizedARM5StocksRTM = oSecurityDescriptor.Authorized()

        ' OTXPS is asked last, and its answer is stored in mbOTXPS.
        abSID = NewSID() : oSecurityDescriptor = New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeOTXPS(abSID, oSecurityDescriptor)
        mbOTXPS = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Asks the host to authorize the plug-in library of customer nCustomer at sPath (the user
    ''' is prompted for its key there), then reads its authorization again.
    ''' </summary>
    Public Sub SystemsAuthorization(ByVal oLibrary As Object, ByVal nCustomer As Integer, ByVal sPath As String)
        ' Visual Basic events run synchronously, so the host's handling of
        ' UpdateSystemsAuthorization is finished before InitializeSystem reads the authorization
        ' again for nCustomer.
        RaiseEvent UpdateSystemsAuthorization()
        InitializeSystem(nCustomer)
    End Sub

    ''' <summary>
    ''' These six properties return the stored flags without raising any event, so reading them
    ''' never asks the host again.
    ''' </summary>
    Public ReadOnly Property AuthorizedEditFlowchart() As Boolean
        Get
            Return mbAuthorizedEditFlowchart
        End Get
    End Property

    Public ReadOnly Property AuthorizedRunAdvancedStrategies() As Boolean
        Get
            Return mbAuthorizedRunAdvancedStrategies
        End Get
    End Property

    Public ReadOnly Property AuthorizedVBX3CB() As Boolean
        Get
            Return mbAuthorizedVBX3CB
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM5StocksLiquid() As Boolean
        Get
            Return mbAuthorizedARM5StocksLiquid
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM5StocksRTM() As Boolean
        Get
            Return mbAuthorizedARM5StocksRTM
        End Get
    End Property

    Public ReadOnly Property OTXPS() As Boolean
        Get
            Return mbOTXPS
        End Get
    End Property

    ''' <summary>
    ''' ARM2, 3 and 4 are sold per kind of symbol: stocks, funds, and futures (commodities).
    ''' Other kinds are not authorized.
    ''' </summary>
    Public ReadOnly Property AuthorizedARM2(ByVal nSymbolType As EldeLin.enuSymbolType) As Boolean
        Get
            ' Example: AuthorizedARM2(enuSymbolTypeCommodity) passes the three ARM2 flags in and
            ' gets back mbAuthorizedARM2Futures, the same result as for enuSymbolTypeFuture.
            Return AuthorizedBySymbolType(nSymbolType, mbAuthorizedARM2Stocks, mbAuthorizedARM2Funds, mbAuthorizedARM2Futures)
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM3(ByVal nSymbolType As EldeLin.enuSymbolType) As Boolean
        Get
            Return AuthorizedBySymbolType(nSymbolType, mbAuthorizedARM3Stocks, mbAuthorizedARM3Funds, mbAuthorizedARM3Futures)
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM4(ByVal nSymbolType As EldeLin.enuSymbolType) As Boolean
        Get
            Return AuthorizedBySymbolType(nSymbolType, mbAuthorizedARM4Stocks, mbAuthorizedARM4Funds, mbAuthorizedARM4Futures)
        End Get
    End Property

    ''' <summary>
    ''' Because the helper is Shared and receives the flags as arguments, the three ARM properties
    ''' use one mapping from symbol type to flag without touching instance state.
    ''' </summary>
    Private Shared Function AuthorizedBySymbolType(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bStocks As Boolean, _
                                                   ByVal bFunds As Boolean, ByVal bFutures As Boolean) As Boolean
        Select Case nSymbolType
            Case EldeLin.enuSymbolType.enuSymbolTypeStock
                Return bStocks
            Case EldeLin.enuSymbolType.enuSymbolTypeFund
                Return bFunds
            ' Futures and commodities share one flag, so a product sold for futures also covers
            ' commodity symbols.
            Case EldeLin.enuSymbolType.enuSymbolTypeFuture, EldeLin.enuSymbolType.enuSymbolTypeCommodity
                Return bFutures
            ' A value outside the four kinds above gets False even when all three flags are True.
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' These per-type properties read the flags directly, with no symbol-type mapping, so a caller
    ''' holding a commodity symbol must ask the Futures property itself.
    ''' </summary>
    Public ReadOnly Property AuthorizedARM2Stocks() As Boolean
        Get
            Return mbAuthorizedARM2Stocks
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM2Funds() As Boolean
        Get
            Return mbAuthorizedARM2Funds
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM2Futures() As Boolean
        Get
            Return mbAuthorizedARM2Futures
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM3Stocks() As Boolean
        Get
            Return mbAuthorizedARM3Stocks
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM3Funds() As Boolean
        Get
            Return mbAuthorizedARM3Funds
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM3Futures() As Boolean
        Get
            Return mbAuthorizedARM3Futures
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM4Stocks() As Boolean
        Get
            Return mbAuthorizedARM4Stocks
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM4Funds() As Boolean
        Get
            Return mbAuthorizedARM4Funds
        End Get
    End Property

    Public ReadOnly Property AuthorizedARM4Futures() As Boolean
        Get
            Return mbAuthorizedARM4Futures
        End Get
    End Property

    ''' <summary>
    ''' The remaining product flags are reported as stored, with no per-type split and no event
    ''' raised.
    ''' </summary>
    Public ReadOnly Property AuthorizedFulcrumBlock() As Boolean
        Get
            Return mbAuthorizedFulcrumBlock
        End Get
    End Property

    Public ReadOnly Property AuthorizedMoneyZone2() As Boolean
        Get
            Return mbAuthorizedMoneyZone2
        End Get
    End Property

    Public ReadOnly Property AuthorizedNSP31() As Boolean
        Get
            Return mbAuthorizedNSP31
        End Get
    End Property

    Public ReadOnly Property AuthorizedNSP33() As Boolean
        Get
            Return mbAuthorizedNSP33
        End Get
    End Property

    Public ReadOnly Property AuthorizedNSP35() As Boolean
        Get
            Return mbAuthorizedNSP35
        End Get
    End Property

    Public ReadOnly Property AuthorizedNSP41() As Boolean
        Get
            Return mbAuthorizedNSP41
        End Get
    End Property

    Public ReadOnly Property AuthorizedPRO() As Boolean
        Get
            Return mbAuthorizedPRO
        End Get
    End Property

    Public ReadOnly Property AuthorizedSeasonality2() As Boolean
        Get
            Return mbAuthorizedSeasonality2
        End Get
    End Property

    Public ReadOnly Property AuthorizedStrategyWizard3() As Boolean
        Get
            Return mbAuthorizedStrategyWizard3
        End Get
    End Property

    Public ReadOnly Property AuthorizedStrategyWizard5() As Boolean
        Get
            Return mbAuthorizedStrategyWizard5
        End Get
    End Property

End Class
