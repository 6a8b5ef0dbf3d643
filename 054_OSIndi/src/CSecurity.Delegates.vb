' Declares the signatures of the authorization events and implements the steps that ask the host
' about individual products and trading systems. Each Initialize routine draws a fresh random SID,
' wraps it in a CSecurityDescriptor, raises one event so the host's handlers can act on that
' descriptor, and then reads back Authorized() into a flag. The public read-only properties only
' return those stored flags, so they reflect whatever the last Initialize call recorded. Trading
' systems are kept by number in the growable array mabSystemAuthorized rather than in one flag per
' product.
Option Strict On
Option Explicit On
Imports OSUtility

Partial Public Class CSecurity

    ''' <summary>
    ''' Each product event hands the host 128 random bytes and a descriptor made from them. Only a
    ''' key the host gives CSecurityDescriptor.SetAuthorization for those bytes authorizes the
    ''' product; with no handler, or a wrong key, it stays locked.
    ''' </summary>
    Public Delegate Sub AuthorizeARM2FundsEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    ''' <summary>
    ''' Every per-product handler below shares the two-argument shape of
    ''' AuthorizeARM2FundsEventHandler, so one host routine with that signature can be attached to
    ''' any of them.
    ''' </summary>
    Public Delegate Sub AuthorizeARM2FuturesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM2StocksEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM3FundsEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM3FuturesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM3StocksEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM4FundsEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM4FuturesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeARM4StocksEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeATM3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeATM4EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeAdvancedCycleTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeAllIndicatorsEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeBrokerageEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeCPRM3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeCPRM4EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeCPRM5EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeDalrizaInternalEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeDynamicTargetEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeETFTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeEliteTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeFOLIOfnEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeFulcrumEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeFulcrumBlockEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeFuturesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeFuturesTradeCalculatorEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeGXTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeGroupTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeGroupTrader3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeGroupTrader4EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeHotStrategyFinderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeITSEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeMVX15EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeMarketVisionEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeMoneyZoneEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeMoneyZone2EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeNSP31EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeNSP33EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeNSP35EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeNSP41EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOmniFundsEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModuleEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModule2EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModule3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModule4EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModule5EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeOptionsModule6EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizePROEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizePairTraderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizePatternRecognitionEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeProfitViewEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeRTEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeRTM7EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeRTX3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeRecurringEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeSeasonalityEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeSeasonality2EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeStrategyBuilderEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeStrategyWizard3EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeStrategyWizard4EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeStrategyWizard5EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeAdvancedChartTypesEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeEqualizerEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeKingEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeProcessorClientEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeProcessorServerEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeScopeEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeScope2EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeTradeThrottleEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeVT125EODEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeVT125PROEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeVT125RTEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeVelroniaRSIEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeXLS19EventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeXPSEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    Public Delegate Sub AuthorizeXPressEventHandler(ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    ''' <summary>
    ''' This is the only handler that also takes a system number, which lets one event serve every
    ''' trading system that InitializeSystem asks about.
    ''' </summary>
    Public Delegate Sub AuthorizeSystemEventHandler(ByVal nSystem As Integer, ByVal abSID() As Byte, ByVal oSecurityDescriptor As CSecurityDescriptor)
    ''' <summary>
    ''' This handler takes no arguments, so it can only signal that authorization changed, not which
    ''' product changed.
    ''' </summary>
    Public Delegate Sub UpdateSystemsAuthorizationEventHandler()

    ' No registration that knows the customer is part of this suite, so this stays 0.
    Private mnCustomerNumber As Integer

    ''' <summary>
    ''' Shared because it touches no instance state, and each call returns a new array, so callers
    ''' never share a SID buffer.
    ''' </summary>
    Private Shared Function NewSID() As Byte()
        ' The upper bound 127 gives 128 elements, indexes 0 to 127.
        Dim abSID(127) As Byte
        For lIndex As Integer = 0 To abSID.Length - 1
            ' Rnd yields a value in [0, 1), so 255 * Rnd() lies in [0, 255). CByte rounds instead
            ' of truncating, so every byte ends up between 0 and 255 and never overflows.
            abSID(lIndex) = CByte(255 * Rnd())
        Next
        Return abSID
    End Function

    ''' <summary>
    ''' Asks the host about one trading system; its flag goes to mabSystemAuthorized(nSystem).
    ''' </summary>
    Private Sub InitializeSystem(ByVal nSystem As Integer)
        ' A new SID is drawn for every call, so the host must answer for these particular bytes.
        ' An answer given in an earlier call does not carry over.
        Dim abSID() As Byte = NewSID()
        ' The descriptor is built from the same array that is raised with it, which is how the
        ' handler and the descriptor agree on the bytes being authorized.
        Dim oSecurityDescriptor As New CSecurityDescriptor(abSID)

        ' UBound needs mabSystemAuthorized to exist already, since UBound on Nothing throws. ReDim
        ' Preserve keeps the flags already recorded and fills new slots with False. A negative
        ' nSystem passes this test and then fails at the index below.
        If nSystem > UBound(mabSystemAuthorized) Then ReDim Preserve mabSystemAuthorized(nSystem)
        ' RaiseEvent calls the attached handlers one after another on this thread and returns only
        ' when they finish, so any authorization a handler sets is already in place when
        ' Authorized() is read on the next line.
        RaiseEvent AuthorizeSystem(nSystem, abSID, oSecurityDescriptor)
        ' The flag is overwritten on every call, so asking about the same system again can turn a
        ' True back into False.
        mabSystemAuthorized(nSystem) = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Follows the same steps as InitializeSystem but stores the result in its own field instead of
    ''' the array. The next three routines repeat the pattern for their products.
    ''' </summary>
    Private Sub InitializeNSP31()
        Dim abSID() As Byte = NewSID()
        Dim oSecurityDescriptor As New CSecurityDescriptor(abSID)
        ' With no handler attached, RaiseEvent does nothing and the descriptor keeps its initial
        ' state.
        RaiseEvent AuthorizeNSP31(abSID, oSecurityDescriptor)
        ' The result is read only after the event returns, so it records the outcome of this one
        ' request.
        mbAuthorizedNSP31 = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Same sequence as InitializeNSP31: fresh SID, new descriptor, raise, read back.
    ''' </summary>
    Private Sub InitializeNSP33()
        Dim abSID() As Byte = NewSID()
        Dim oSecurityDescriptor As New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeNSP33(abSID, oSecurityDescriptor)
        mbAuthorizedNSP33 = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Same sequence as InitializeNSP31, storing into mbAuthorizedNSP35.
    ''' </summary>
    Private Sub InitializeNSP35()
        Dim abSID() As Byte = NewSID()
        Dim oSecurityDescriptor As New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeNSP35(abSID, oSecurityDescriptor)
        mbAuthorizedNSP35 = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Same sequence as InitializeNSP31, storing into mbAuthorizedNSP41.
    ''' </summary>
    Private Sub InitializeNSP41()
        Dim abSID() As Byte = NewSID()
        Dim oSecurityDescriptor As New CSecurityDescriptor(abSID)
        RaiseEvent AuthorizeNSP41(abSID, oSecurityDescriptor)
        mbAuthorizedNSP41 = oSecurityDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' False for a system Initialize did not ask about.
    ''' </summary>
    Public ReadOnly Property AuthorizedSystem(ByVal nSystem As Integer) As Boolean
        Get
            ' OrElse stops at the first true test, so a negative nSystem never reaches the array
            ' index. A number above the upper bound returns False instead of throwing
            ' IndexOutOfRangeException.
            If nSystem < 0 OrElse nSystem > UBound(mabSystemAuthorized) Then Return False
            Return mabSystemAuthorized(nSystem)
        End Get
    End Property

    Public ReadOnly Property CustomerNumber() As Integer
        Get
            Return mnCustomerNumber
        End Get
    End Property

    ''' <summary>
    ''' Like the properties after it, this only returns a stored flag. Reading it raises no event,
    ''' so the value changes only when the matching initialization step runs again.
    ''' </summary>
    Public ReadOnly Property AuthorizedProfitView() As Boolean
        Get
            Return mbAuthorizedProfitView
        End Get
    End Property

    Public ReadOnly Property AuthorizedCPRM4() As Boolean
        Get
            Return mbAuthorizedCPRM4
        End Get
    End Property

    Public ReadOnly Property AuthorizedDalrizaInternal() As Boolean
        Get
            Return mbAuthorizedDalrizaInternal
        End Get
    End Property

    Public ReadOnly Property AuthorizedGroupTrader() As Boolean
        Get
            Return mbAuthorizedGroupTrader
        End Get
    End Property

    Public ReadOnly Property AuthorizedGroupTrader3() As Boolean
        Get
            Return mbAuthorizedGroupTrader3
        End Get
    End Property

    Public ReadOnly Property AuthorizedOptionsModule() As Boolean
        Get
            Return mbAuthorizedOptionsModule
        End Get
    End Property

    Public ReadOnly Property AuthorizedOptionsModule2() As Boolean
        Get
            Return mbAuthorizedOptionsModule2
        End Get
    End Property

    Public ReadOnly Property AuthorizedPairTrader() As Boolean
        Get
            Return mbAuthorizedPairTrader
        End Get
    End Property

End Class
