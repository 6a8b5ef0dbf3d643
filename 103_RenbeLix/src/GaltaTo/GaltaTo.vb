' Wraps a SOAP web service in a client class so that each remote operation can be called in three
' ways: blocking, through a Begin/End pair, or through an ...Async method that later raises a
' matching ...Completed event. Every path packs the arguments into an Object array in signature
' order and passes it, with the operation name, to the base SoapHttpClientProtocol, which
' serializes the request and posts it. For functions, the base class returns an Object array
' holding the return value in slot 0 and the ByRef values after it, in declaration order. The
' event path keeps one lazily created SendOrPostCallback per operation, which routes completion to
' a private handler that raises the public event. Url and UseDefaultCredentials share one flag, so
' default credentials switched on for a localhost endpoint are switched off again when the URL
' moves elsewhere, unless the caller set them directly.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GaltaTo
    
    ''' <summary>
    ''' The binding attribute names the SOAP binding that all the operations below belong to, and
    ''' each method attribute repeats its namespace. DebuggerStepThrough makes the debugger step
    ''' over this class's code instead of into it. DesignerCategory "code" makes the designer open
    ''' the file as code rather than as a component surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GaltaToSoap", [Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Public Class GaltaTo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion callback for CheckRegCodesAsync. It stays Nothing until the first
        ''' event-based call, and the same delegate is then reused for every later call. Each
        ''' SendOrPostCallback field below follows the same rule for its own operation.
        ''' </summary>
        Private CheckRegCodesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckCDKeysOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DoSubscriptionCheckOperationCompleted As System.Threading.SendOrPostCallback
        
        Private HasBrokerageAgreementOperationCompleted As System.Threading.SendOrPostCallback
        
        Private HasOmniPilotAgreementOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NewMessageCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetDataFeedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetTradeTypeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetOrderExecutionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetOrderExecutionByProductOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetOrderExecutionByProductExOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SavePositionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SavePositionTransactionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetCustInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRegListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CurrentClubMemberOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendEmailOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetOmniDataStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LoginUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LogoutUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetOmniDataSettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetOmniDataCorrectionsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor found a
        ''' non-local URL. While it is False, the Url setter may undo the default credentials that
        ''' the constructor switched on for a localhost endpoint. Only the constructor ever sets it
        ''' to False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Points the proxy at its fixed endpoint and sets the credential flag from that URL alone,
        ''' so every new instance talks to the same server until the caller assigns Url.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed setter below, not straight to the base
            ' property. The host of this endpoint is not localhost and its port is the scheme
            ' default, so IsLocalFileSystemWebService returns False and the Else branch runs.
            ' UseDefaultCredentials keeps the base default.
            Me.Url = "http://www.tradingservice.example/galtato/galtato.asmx"
            ' Only a localhost URL on port 1024 or higher counts as local. For such a URL the
            ' proxy sends the credentials of the current security context by default, and the flag
            ' stays False so that a later move to a remote URL can take that back.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marking the choice as explicit here means the Url setter never clears
                ' UseDefaultCredentials for an instance built against this endpoint. That holds no
                ' matter how often the caller later switches URLs.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than overrides the base Url, so the credential check runs only when the
        ''' proxy is reached through a variable typed as this class. Assigning Url through a
        ''' base-class reference changes the URL and leaves credentials untouched.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The reset needs all three conditions: the old URL was local, the caller never
                ' set credentials, and the new URL is not local. Example: the old URL is localhost
                ' on port 8080 and the flag is still False; a remote host is assigned; the first
                ' two tests pass and the third finds no local URL, so default credentials are
                ' switched off. Assigning localhost on port 9000 instead leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property, not the shadowed one, so the flag stays False.
                    ' Going through Me.UseDefaultCredentials would mark the choice as explicit and
                    ' block any later reset.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The check above must compare against the previous value still in MyBase.Url, so
                ' the store comes last. IsLocalFileSystemWebService(value) runs only when the
                ' first two conditions hold, so only then can an unparseable value throw before
                ' the URL changes. In every other case the value is stored without parsing.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller made a choice. Reading it
        ''' returns the base value unchanged.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Set after the base write. From then on the Url setter never resets credentials
                ' for this instance, even if the caller assigned the value the proxy already had.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each ...Completed event is raised by the matching private On...OperationCompleted
        ''' handler after an ...Async call finishes. A handler must be attached before the call
        ''' completes, because the completion code checks for handlers at that moment and drops the
        ''' outcome when there are none.
        ''' </summary>
        Public Event CheckRegCodesCompleted As CheckRegCodesCompletedEventHandler
        
        Public Event CheckCDKeysCompleted As CheckCDKeysCompletedEventHandler
        
        Public Event DoSubscriptionCheckCompleted As DoSubscriptionCheckCompletedEventHandler
        
        Public Event HasBrokerageAgreementCompleted As HasBrokerageAgreementCompletedEventHandler
        
        Public Event HasOmniPilotAgreementCompleted As HasOmniPilotAgreementCompletedEventHandler
        
        Public Event NewMessageCountCompleted As NewMessageCountCompletedEventHandler
        
        Public Event SetDataFeedCompleted As SetDataFeedCompletedEventHandler
        
        Public Event SetTradeTypeCompleted As SetTradeTypeCompletedEventHandler
        
        Public Event SetOrderExecutionCompleted As SetOrderExecutionCompletedEventHandler
        
        Public Event SetOrderExecutionByProductCompleted As SetOrderExecutionByProductCompletedEventHandler
        
        Public Event SetOrderExecutionByProductExCompleted As SetOrderExecutionByProductExCompletedEventHandler
        
        Public Event SavePositionCompleted As SavePositionCompletedEventHandler
        
        Public Event SavePositionTransactionCompleted As SavePositionTransactionCompletedEventHandler
        
        Public Event GetCustInfoCompleted As GetCustInfoCompletedEventHandler
        
        Public Event GetRegListCompleted As GetRegListCompletedEventHandler
        
        Public Event CurrentClubMemberCompleted As CurrentClubMemberCompletedEventHandler
        
        Public Event SendEmailCompleted As SendEmailCompletedEventHandler
        
        ''' <summary>
        ''' The handler for this event receives plain AsyncCompletedEventArgs rather than an
        ''' operation-specific type. SetOmniDataStatus returns nothing, so there are no Results to
        ''' carry.
        ''' </summary>
        Public Event SetOmniDataStatusCompleted As SetOmniDataStatusCompletedEventHandler
        
        Public Event LoginUserCompleted As LoginUserCompletedEventHandler
        
        Public Event LogoutUserCompleted As LogoutUserCompletedEventHandler
        
        Public Event GetOmniDataSettingsCompleted As GetOmniDataSettingsCompletedEventHandler
        
        Public Event GetOmniDataCorrectionsCompleted As GetOmniDataCorrectionsCompletedEventHandler
        
        ''' <summary>
        ''' The first argument is the SOAPAction header sent with the request. Literal use with
        ''' Wrapped style puts all parameters inside one element named after the operation. The base
        ''' class looks up this method's metadata by the name string passed to Invoke, so that
        ''' string must match the VB method name exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CheckRegCodes", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
            ' Arguments go in declaration order. That includes abValid even though it is ByRef, so
            ' the server also receives the caller's current array as input. The base class
            ' serializes the array, posts it and blocks until the response arrives; a SOAP fault
            ' or a transport error throws from here.
            Dim results() As Object = Me.Invoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey})
            ' In the wrapped response, ByRef parameters follow the return value in declaration
            ' order. abValid is the only ByRef parameter, so it sits in slot 1.
            abValid = CType(results(1),Boolean())
            ' Slot 0 is the operation's Boolean result. abValid has already been written back, so
            ' the caller gets both outputs from a single round trip.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking. abValid is passed ByVal because here it is
        ''' only sent; the array the server returns comes back through EndCheckRegCodes. callback
        ''' runs when the response is ready, and asyncState is handed back on the IAsyncResult.
        ''' </summary>
        Public Function BeginCheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Needs the IAsyncResult returned by BeginCheckRegCodes on this same proxy. EndInvoke
        ''' waits if the call is still running and rethrows any error from it; the slots are then
        ''' read as in CheckRegCodes.
        ''' </summary>
        Public Function EndCheckRegCodes(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as userState. Use the other overload when the completion handler
        ''' or CancelAsync has to tell several calls apart.
        ''' </summary>
        Public Overloads Sub CheckRegCodesAsync(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String)
            Me.CheckRegCodesAsync(asRegCodes, lCustNum, lComputerID, abValid, sSiteKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based variant. The base class captures the caller's synchronization context at
        ''' this point, so the handler and the public event run on that context, such as the UI
        ''' thread of a forms application.
        ''' </summary>
        Public Overloads Sub CheckRegCodesAsync(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal userState As Object)
            ' The delegate is created once per instance and reused, so repeated calls do not
            ' allocate a new callback.
            If (Me.CheckRegCodesOperationCompleted Is Nothing) Then
                Me.CheckRegCodesOperationCompleted = AddressOf Me.OnCheckRegCodesOperationCompleted
            End If
            ' userState travels with the request and comes back unchanged in the completed event.
            ' Distinct values let one handler tell concurrent calls apart and let CancelAsync
            ' target one of them.
            Me.InvokeAsync("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey}, Me.CheckRegCodesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs and repackages it as this operation's
        ''' event arguments.
        ''' </summary>
        Private Sub OnCheckRegCodesOperationCompleted(ByVal arg As Object)
            ' CheckRegCodesCompletedEvent is the hidden backing field that VB creates for the
            ' event. Testing it skips the cast and the allocation when nobody listens; in that
            ' case the outcome, including any error, is discarded.
            If (Not (Me.CheckRegCodesCompletedEvent) Is Nothing) Then
                ' The cast holds because InvokeAsync was given this handler's delegate, and the
                ' base class passes InvokeCompletedEventArgs to it.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is the same Object array a blocking call would get: slot 0 is the
                ' Boolean and slot 1 is abValid. When Error is set or Cancelled is True, the
                ' subscriber must check those first before reading it.
                RaiseEvent CheckRegCodesCompleted(Me, New CheckRegCodesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as CheckRegCodes without the customer number. asCDKeys, lComputerID, abValid
        ''' and sSiteKey are sent in that order, and the reply again holds the Boolean in slot 0 and
        ''' abValid in slot 1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CheckCDKeys", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey})
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' abValid is sent by value here, so the server's updated array can reach the caller only
        ''' through EndCheckCDKeys.
        ''' </summary>
        Public Function BeginCheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The ByRef abValid on End is where the asynchronous caller receives the array. Passing a
        ''' variable here is the only way to obtain it outside the event path.
        ''' </summary>
        Public Function EndCheckCDKeys(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload that leaves userState empty.
        ''' </summary>
        Public Overloads Sub CheckCDKeysAsync(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String)
            Me.CheckCDKeysAsync(asCDKeys, lComputerID, abValid, sSiteKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' All CheckCDKeysAsync calls share the one cached callback and are told apart only by the
        ''' userState each one passes.
        ''' </summary>
        Public Overloads Sub CheckCDKeysAsync(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal userState As Object)
            If (Me.CheckCDKeysOperationCompleted Is Nothing) Then
                Me.CheckCDKeysOperationCompleted = AddressOf Me.OnCheckCDKeysOperationCompleted
            End If
            Me.InvokeAsync("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey}, Me.CheckCDKeysOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CheckCDKeysCompleted with the raw Results array, in which slot 1 carries abValid.
        ''' </summary>
        Private Sub OnCheckCDKeysOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckCDKeysCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckCDKeysCompleted(Me, New CheckCDKeysCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends four strings and reads back a single Boolean. With no ByRef parameters the
        ''' response carries only slot 0, which is why EndDoSubscriptionCheck takes no extra
        ''' arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/DoSubscriptionCheck", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String) As Boolean
            ' The VB parameter names become the element names in the wrapped request. Renaming
            ' sCDKey or any other parameter therefore changes what the server receives, even
            ' though this line still compiles.
            Dim results() As Object = Me.Invoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginDoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke blocks until the response arrives if the call is still running. A SOAP fault
        ''' or transport error surfaces here, not in BeginDoSubscriptionCheck.
        ''' </summary>
        Public Function EndDoSubscriptionCheck(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Leaves userState as Nothing, so the completed event reports no caller context.
        ''' </summary>
        Public Overloads Sub DoSubscriptionCheckAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String)
            Me.DoSubscriptionCheckAsync(sDalrizaID, sDalrizaPW, sCDKey, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The outcome is reported through DoSubscriptionCheckCompleted, and the Boolean is
        ''' Results(0) of the underlying InvokeCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub DoSubscriptionCheckAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.DoSubscriptionCheckOperationCompleted Is Nothing) Then
                Me.DoSubscriptionCheckOperationCompleted = AddressOf Me.OnDoSubscriptionCheckOperationCompleted
            End If
            Me.InvokeAsync("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey}, Me.DoSubscriptionCheckOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Nothing here inspects the Boolean. A False result and a failed call both reach the
        ''' subscriber, who must check Error to tell them apart.
        ''' </summary>
        Private Sub OnDoSubscriptionCheckOperationCompleted(ByVal arg As Object)
            If (Not (Me.DoSubscriptionCheckCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DoSubscriptionCheckCompleted(Me, New DoSubscriptionCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same three strings as HasOmniPilotAgreement. The two differ only in the
        ''' operation name and the SOAPAction, so copying one into the other without updating both
        ''' strings would call the wrong server operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/HasBrokerageAgreement", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            ' sSiteKey goes last, matching its place in the signature; the array order must follow
            ' the declared parameter order.
            Dim results() As Object = Me.Invoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginHasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndHasBrokerageAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub HasBrokerageAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
            Me.HasBrokerageAgreementAsync(sDalrizaID, sDalrizaPW, sSiteKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' A second HasBrokerageAgreementAsync call reuses the callback cached by the first. All
        ''' such calls share one handler and are told apart only by userState.
        ''' </summary>
        Public Overloads Sub HasBrokerageAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal userState As Object)
            If (Me.HasBrokerageAgreementOperationCompleted Is Nothing) Then
                Me.HasBrokerageAgreementOperationCompleted = AddressOf Me.OnHasBrokerageAgreementOperationCompleted
            End If
            Me.InvokeAsync("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, Me.HasBrokerageAgreementOperationCompleted, userState)
        End Sub
        
        Private Sub OnHasBrokerageAgreementOperationCompleted(ByVal arg As Object)
            If (Not (Me.HasBrokerageAgreementCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HasBrokerageAgreementCompleted(Me, New HasBrokerageAgreementCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a Boolean from three strings. Its request and response have the same layout as
        ''' HasBrokerageAgreement, but the server treats them as separate operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/HasOmniPilotAgreement", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasOmniPilotAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("HasOmniPilotAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginHasOmniPilotAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HasOmniPilotAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unboxes the Boolean from slot 0 once EndInvoke returns; there are no ByRef outputs to
        ''' copy.
        ''' </summary>
        Public Function EndHasOmniPilotAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub HasOmniPilotAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
            Me.HasOmniPilotAgreementAsync(sDalrizaID, sDalrizaPW, sSiteKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Completion is reported only through HasOmniPilotAgreementCompleted, never through the
        ''' brokerage event, even though the payloads look alike.
        ''' </summary>
        Public Overloads Sub HasOmniPilotAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal userState As Object)
            If (Me.HasOmniPilotAgreementOperationCompleted Is Nothing) Then
                Me.HasOmniPilotAgreementOperationCompleted = AddressOf Me.OnHasOmniPilotAgreementOperationCompleted
            End If
            Me.InvokeAsync("HasOmniPilotAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, Me.HasOmniPilotAgreementOperationCompleted, userState)
        End Sub
        
        Private Sub OnHasOmniPilotAgreementOperationCompleted(ByVal arg As Object)
            If (Not (Me.HasOmniPilotAgreementCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HasOmniPilotAgreementCompleted(Me, New HasOmniPilotAgreementCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends two Integers and a string and returns an Integer count unboxed from slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/NewMessageCount", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String) As Integer
            Dim results() As Object = Me.Invoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey})
            ' The client performs no range check, so whatever Integer the server returns, zero or
            ' negative included, is passed straight through.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginNewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The count in slot 0 is unboxed after EndInvoke has waited for the reply and rethrown any
        ''' failure.
        ''' </summary>
        Public Function EndNewMessageCount(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub NewMessageCountAsync(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String)
            Me.NewMessageCountAsync(nCustNum, nMessageType, sSiteKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' nCustNum and nMessageType are boxed into the Object array at call time, so later changes
        ''' to the caller's variables do not affect the request.
        ''' </summary>
        Public Overloads Sub NewMessageCountAsync(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String, ByVal userState As Object)
            If (Me.NewMessageCountOperationCompleted Is Nothing) Then
                Me.NewMessageCountOperationCompleted = AddressOf Me.OnNewMessageCountOperationCompleted
            End If
            Me.InvokeAsync("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey}, Me.NewMessageCountOperationCompleted, userState)
        End Sub
        
        Private Sub OnNewMessageCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewMessageCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NewMessageCountCompleted(Me, New NewMessageCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the customer number, sData1, sData2 and sKey in that order and returns a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetDataFeed", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String) As Boolean
            ' sData1 and sData2 share a type, so swapping them still compiles; only their position
            ' and parameter name tell the server which is which.
            Dim results() As Object = Me.Invoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSetDataFeed(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetDataFeedAsync(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String)
            Me.SetDataFeedAsync(nCustNum, sData1, sData2, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns at once. The Boolean later appears in the Results of SetDataFeedCompleted.
        ''' </summary>
        Public Overloads Sub SetDataFeedAsync(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetDataFeedOperationCompleted Is Nothing) Then
                Me.SetDataFeedOperationCompleted = AddressOf Me.OnSetDataFeedOperationCompleted
            End If
            Me.InvokeAsync("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey}, Me.SetDataFeedOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Repackages the completion for SetDataFeedCompleted listeners, or drops it when none are
        ''' attached.
        ''' </summary>
        Private Sub OnSetDataFeedOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetDataFeedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetDataFeedCompleted(Me, New SetDataFeedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' bAutomatic is serialized as an XML boolean element, and the reply is a Boolean in slot
        ''' 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetTradeType", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String) As Boolean
            Dim results() As Object = Me.Invoke("SetTradeType", New Object() {nCustNum, bAutomatic, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The Boolean flag is boxed into the array together with the customer number when the call
        ''' starts.
        ''' </summary>
        Public Function BeginSetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetTradeType", New Object() {nCustNum, bAutomatic, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSetTradeType(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetTradeTypeAsync(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String)
            Me.SetTradeTypeAsync(nCustNum, bAutomatic, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Like every ...Async overload that takes userState, this lets the completed handler and
        ''' CancelAsync single out this call.
        ''' </summary>
        Public Overloads Sub SetTradeTypeAsync(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetTradeTypeOperationCompleted Is Nothing) Then
                Me.SetTradeTypeOperationCompleted = AddressOf Me.OnSetTradeTypeOperationCompleted
            End If
            Me.InvokeAsync("SetTradeType", New Object() {nCustNum, bAutomatic, sKey}, Me.SetTradeTypeOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetTradeTypeOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetTradeTypeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetTradeTypeCompleted(Me, New SetTradeTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' dOrderDate goes first and is written as an XML dateTime element. The three
        ''' order-execution operations differ in the strings they place before sKey: none here,
        ''' sProduct in the ByProduct form, and sProduct plus sAccount in the ByProductEx form.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecution", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String) As Boolean
            ' The base class pairs array entries with the declared parameters by position, so the
            ' Date, Integer and strings must stay in this exact order.
            Dim results() As Object = Me.Invoke("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSetOrderExecution(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetOrderExecutionAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String)
            Me.SetOrderExecutionAsync(dOrderDate, nCustNum, sBroker, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the request and returns immediately; the Boolean reply arrives through
        ''' SetOrderExecutionCompleted.
        ''' </summary>
        Public Overloads Sub SetOrderExecutionAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetOrderExecutionOperationCompleted Is Nothing) Then
                Me.SetOrderExecutionOperationCompleted = AddressOf Me.OnSetOrderExecutionOperationCompleted
            End If
            Me.InvokeAsync("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey}, Me.SetOrderExecutionOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetOrderExecutionOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetOrderExecutionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetOrderExecutionCompleted(Me, New SetOrderExecutionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Five arguments, with sProduct inserted between sBroker and sKey. The server sees this as
        ''' its own operation name, not as a variant of SetOrderExecution.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProduct", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetOrderExecutionByProduct(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String) As Boolean
            ' Adding sProduct to the signature required adding it here at the same position,
            ' because the array and the signature are matched one to one.
            Dim results() As Object = Me.Invoke("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetOrderExecutionByProduct(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSetOrderExecutionByProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetOrderExecutionByProductAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String)
            Me.SetOrderExecutionByProductAsync(dOrderDate, nCustNum, sBroker, sProduct, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses its own cached callback, separate from the SetOrderExecution one, so completions of
        ''' the two operations never reach each other's event.
        ''' </summary>
        Public Overloads Sub SetOrderExecutionByProductAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetOrderExecutionByProductOperationCompleted Is Nothing) Then
                Me.SetOrderExecutionByProductOperationCompleted = AddressOf Me.OnSetOrderExecutionByProductOperationCompleted
            End If
            Me.InvokeAsync("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey}, Me.SetOrderExecutionByProductOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetOrderExecutionByProductOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetOrderExecutionByProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetOrderExecutionByProductCompleted(Me, New SetOrderExecutionByProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six arguments, adding sAccount after sProduct. Otherwise the request follows
        ''' SetOrderExecutionByProduct.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProductEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String) As Boolean
            Dim results() As Object = Me.Invoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads only slot 0, since none of the six parameters is ByRef.
        ''' </summary>
        Public Function EndSetOrderExecutionByProductEx(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetOrderExecutionByProductExAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String)
            Me.SetOrderExecutionByProductExAsync(dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The six values are packed in the same order as the blocking call, followed by the cached
        ''' callback and userState.
        ''' </summary>
        Public Overloads Sub SetOrderExecutionByProductExAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetOrderExecutionByProductExOperationCompleted Is Nothing) Then
                Me.SetOrderExecutionByProductExOperationCompleted = AddressOf Me.OnSetOrderExecutionByProductExOperationCompleted
            End If
            Me.InvokeAsync("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey}, Me.SetOrderExecutionByProductExOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetOrderExecutionByProductExOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetOrderExecutionByProductExCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetOrderExecutionByProductExCompleted(Me, New SetOrderExecutionByProductExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Thirteen arguments in one flat array. nSymbolType is a Short and dEntryPrice, dExitPrice
        ''' and dRealizedPL are Doubles; the array must list all thirteen in signature order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SavePosition", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SavePosition(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String) As Boolean
            ' dRealizedPL is sent as given. The client does not derive it from the entry and exit
            ' prices, so the three Doubles can disagree without any error here.
            Dim results() As Object = Me.Invoke("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSavePosition(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSavePosition(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SavePositionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String)
            Me.SavePositionAsync(nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The argument array here has the same layout as in SavePosition and BeginSavePosition. A
        ''' change to the parameter list must be made in all three arrays and in both Async
        ''' overloads.
        ''' </summary>
        Public Overloads Sub SavePositionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String, ByVal userState As Object)
            If (Me.SavePositionOperationCompleted Is Nothing) Then
                Me.SavePositionOperationCompleted = AddressOf Me.OnSavePositionOperationCompleted
            End If
            Me.InvokeAsync("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey}, Me.SavePositionOperationCompleted, userState)
        End Sub
        
        Private Sub OnSavePositionOperationCompleted(ByVal arg As Object)
            If (Not (Me.SavePositionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SavePositionCompleted(Me, New SavePositionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sixteen arguments. They are the SavePosition fields up to dEntryDate, then dTransDate,
        ''' the Shorts nOrderAction and nOrderType, the Single fQuantity, the Doubles dPrice,
        ''' dCommission and dTotalAmount, and finally sKey.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SavePositionTransaction", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SavePositionTransaction(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String) As Boolean
            ' fQuantity carries only single precision, about seven significant digits.
            ' dTotalAmount is not checked against fQuantity, dPrice and dCommission on the client.
            Dim results() As Object = Me.Invoke("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSavePositionTransaction(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSavePositionTransaction(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SavePositionTransactionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String)
            Me.SavePositionTransactionAsync(nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs all sixteen values in signature order; the Boolean reply arrives later in
        ''' SavePositionTransactionCompleted.
        ''' </summary>
        Public Overloads Sub SavePositionTransactionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String, ByVal userState As Object)
            If (Me.SavePositionTransactionOperationCompleted Is Nothing) Then
                Me.SavePositionTransactionOperationCompleted = AddressOf Me.OnSavePositionTransactionOperationCompleted
            End If
            Me.InvokeAsync("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey}, Me.SavePositionTransactionOperationCompleted, userState)
        End Sub
        
        Private Sub OnSavePositionTransactionOperationCompleted(ByVal arg As Object)
            If (Not (Me.SavePositionTransactionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SavePositionTransactionCompleted(Me, New SavePositionTransactionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three ByRef outputs come back: slot 1 is nCustNum, slot 2 sName and slot 3 asCDKeys,
        ''' following their order in the signature after the Boolean in slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetCustInfo", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCustInfo(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef nCustNum As Integer, ByRef sName As String, ByRef asCDKeys() As String, ByVal sKey As String) As Boolean
            ' nCustNum, sName and asCDKeys are also sent with whatever the caller holds, because
            ' ByRef parameters are both input and output in the wrapped request.
            Dim results() As Object = Me.Invoke("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey})
            ' Each ByRef variable is overwritten from the response even when the call returns
            ' False, so the caller's earlier values are replaced whenever a response arrives.
            nCustNum = CType(results(1),Integer)
            sName = CType(results(2),String)
            asCDKeys = CType(results(3),String())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin takes the three output parameters by value, so nothing the server writes reaches
        ''' them; only EndGetCustInfo's ByRef arguments receive the outputs.
        ''' </summary>
        Public Function BeginGetCustInfo(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads the same slots as GetCustInfo. Passing the variables again here is how the caller
        ''' of the Begin/End pair receives the outputs.
        ''' </summary>
        Public Function EndGetCustInfo(ByVal asyncResult As System.IAsyncResult, ByRef nCustNum As Integer, ByRef sName As String, ByRef asCDKeys() As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            nCustNum = CType(results(1),Integer)
            sName = CType(results(2),String)
            asCDKeys = CType(results(3),String())
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetCustInfoAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String)
            Me.GetCustInfoAsync(sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' In the event form the three outputs exist only in the Results of the completed event, at
        ''' indices 1 to 3.
        ''' </summary>
        Public Overloads Sub GetCustInfoAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.GetCustInfoOperationCompleted Is Nothing) Then
                Me.GetCustInfoOperationCompleted = AddressOf Me.OnGetCustInfoOperationCompleted
            End If
            Me.InvokeAsync("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey}, Me.GetCustInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes the full Results array on, so a subscriber sees the Boolean and all three outputs
        ''' in one object.
        ''' </summary>
        Private Sub OnGetCustInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCustInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCustInfoCompleted(Me, New GetCustInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns an Integer in slot 0 and replaces anItemCodes with the array from slot 1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetRegList", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef anItemCodes() As Integer, ByVal sKey As String) As Integer
            Dim results() As Object = Me.Invoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey})
            ' The array is taken as the server sent it; nothing here checks its length against the
            ' Integer in slot 0.
            anItemCodes = CType(results(1),Integer())
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Copies the returned array into the caller's ByRef variable before unboxing the Integer.
        ''' </summary>
        Public Function EndGetRegList(ByVal asyncResult As System.IAsyncResult, ByRef anItemCodes() As Integer) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            anItemCodes = CType(results(1),Integer())
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetRegListAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String)
            Me.GetRegListAsync(sDalrizaID, sDalrizaPW, anItemCodes, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The caller's anItemCodes is only sent; the event's Results(1) carries the array the
        ''' server returns.
        ''' </summary>
        Public Overloads Sub GetRegListAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String, ByVal userState As Object)
            If (Me.GetRegListOperationCompleted Is Nothing) Then
                Me.GetRegListOperationCompleted = AddressOf Me.OnGetRegListOperationCompleted
            End If
            Me.InvokeAsync("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey}, Me.GetRegListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRegListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRegListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRegListCompleted(Me, New GetRegListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three strings in, one Boolean out; like DoSubscriptionCheck, it has no ByRef outputs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CurrentClubMember", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CurrentClubMember(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String) As Boolean
            Dim results() As Object = Me.Invoke("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCurrentClubMember(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Finishes the call started by BeginCurrentClubMember and unboxes its Boolean.
        ''' </summary>
        Public Function EndCurrentClubMember(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CurrentClubMemberAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String)
            Me.CurrentClubMemberAsync(sDalrizaID, sDalrizaPW, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The Boolean arrives later in CurrentClubMemberCompleted, as Results(0).
        ''' </summary>
        Public Overloads Sub CurrentClubMemberAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.CurrentClubMemberOperationCompleted Is Nothing) Then
                Me.CurrentClubMemberOperationCompleted = AddressOf Me.OnCurrentClubMemberOperationCompleted
            End If
            Me.InvokeAsync("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey}, Me.CurrentClubMemberOperationCompleted, userState)
        End Sub
        
        Private Sub OnCurrentClubMemberOperationCompleted(ByVal arg As Object)
            If (Not (Me.CurrentClubMemberCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CurrentClubMemberCompleted(Me, New CurrentClubMemberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Nine arguments in signature order: the customer number, sFrom, sFromName, sTo, sToName,
        ''' sSubject, sBody, the Boolean bHighPriority and sKey. The reply is a Boolean in slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SendEmail", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String) As Boolean
            ' sBody travels inside the XML request, and the serializer escapes characters such as
            ' < and & on the way out. The caller passes plain text, not text already escaped for
            ' XML.
            Dim results() As Object = Me.Invoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey}, callback, asyncState)
        End Function
        
        Public Function EndSendEmail(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SendEmailAsync(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String)
            Me.SendEmailAsync(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns before the message is processed; the Boolean outcome arrives later in
        ''' SendEmailCompleted.
        ''' </summary>
        Public Overloads Sub SendEmailAsync(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String, ByVal userState As Object)
            If (Me.SendEmailOperationCompleted Is Nothing) Then
                Me.SendEmailOperationCompleted = AddressOf Me.OnSendEmailOperationCompleted
            End If
            Me.InvokeAsync("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey}, Me.SendEmailOperationCompleted, userState)
        End Sub
        
        Private Sub OnSendEmailOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendEmailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendEmailCompleted(Me, New SendEmailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A Sub: the response has no return value, so the result array from Invoke is discarded. A
        ''' fault or transport error still throws from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOmniDataStatus", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetOmniDataStatus(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
            ' nStatus is boxed as a Short and sent between sServiceType and sDescription.
            Me.Invoke("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey})
        End Sub
        
        Public Function BeginSetOmniDataStatus(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke is called even though nothing is read, because it waits for the call to finish
        ''' and rethrows any error from it.
        ''' </summary>
        Public Sub EndSetOmniDataStatus(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub SetOmniDataStatusAsync(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
            Me.SetOmniDataStatusAsync(sServiceType, nStatus, sDescription, sKey, Nothing)
        End Sub
        
        Public Overloads Sub SetOmniDataStatusAsync(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.SetOmniDataStatusOperationCompleted Is Nothing) Then
                Me.SetOmniDataStatusOperationCompleted = AddressOf Me.OnSetOmniDataStatusOperationCompleted
            End If
            Me.InvokeAsync("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey}, Me.SetOmniDataStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises the event with plain AsyncCompletedEventArgs built from Error, Cancelled and
        ''' UserState, because the response has no Results to pass on.
        ''' </summary>
        Private Sub OnSetOmniDataStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetOmniDataStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetOmniDataStatusCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Thirteen strings in, a Date out. Slot 0 is unboxed to Date, so the caller gets the
        ''' server's dateTime value as a VB Date.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LoginUser", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String) As Date
            Dim results() As Object = Me.Invoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey})
            Return CType(results(0),Date)
        End Function
        
        Public Function BeginLoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unboxes the Date from slot 0 once EndInvoke has waited for the reply.
        ''' </summary>
        Public Function EndLoginUser(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Date)
        End Function
        
        Public Overloads Sub LoginUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String)
            Me.LoginUserAsync(sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the thirteen strings in signature order; the Date reply is Results(0) of
        ''' LoginUserCompleted.
        ''' </summary>
        Public Overloads Sub LoginUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.LoginUserOperationCompleted Is Nothing) Then
                Me.LoginUserOperationCompleted = AddressOf Me.OnLoginUserOperationCompleted
            End If
            Me.InvokeAsync("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey}, Me.LoginUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnLoginUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.LoginUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LoginUserCompleted(Me, New LoginUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A Sub that sends a Date, a count and three Short arrays.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogoutUser", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub LogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String)
            ' nNumSymbols is sent separately from anSymbolTypes, anPeriodicities and
            ' anCompressions; nothing here checks it against their lengths.
            Me.Invoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey})
        End Sub
        
        Public Function BeginLogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Still needed after BeginLogoutUser, because it is the point where a failed call throws.
        ''' </summary>
        Public Sub EndLogoutUser(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub LogoutUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String)
            Me.LogoutUserAsync(sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey, Nothing)
        End Sub
        
        Public Overloads Sub LogoutUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String, ByVal userState As Object)
            If (Me.LogoutUserOperationCompleted Is Nothing) Then
                Me.LogoutUserOperationCompleted = AddressOf Me.OnLogoutUserOperationCompleted
            End If
            Me.InvokeAsync("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey}, Me.LogoutUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnLogoutUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.LogoutUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LogoutUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Both arrays are ByRef outputs, slot 1 asItems and slot 2 asValues, with an Integer in
        ''' slot 0. The two arrays are read independently, and nothing here checks that their
        ''' lengths match.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetOmniDataSettings", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOmniDataSettings(ByRef asItems() As String, ByRef asValues() As String, ByVal sKey As String) As Integer
            ' The caller's current asItems and asValues also go out with the request, before being
            ' replaced from the response.
            Dim results() As Object = Me.Invoke("GetOmniDataSettings", New Object() {asItems, asValues, sKey})
            asItems = CType(results(1),String())
            asValues = CType(results(2),String())
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetOmniDataSettings(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetOmniDataSettings", New Object() {asItems, asValues, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Copies both arrays back through the ByRef parameters in the same slot order as the
        ''' blocking call.
        ''' </summary>
        Public Function EndGetOmniDataSettings(ByVal asyncResult As System.IAsyncResult, ByRef asItems() As String, ByRef asValues() As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            asItems = CType(results(1),String())
            asValues = CType(results(2),String())
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetOmniDataSettingsAsync(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String)
            Me.GetOmniDataSettingsAsync(asItems, asValues, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' In the event form the two arrays are found only at Results(1) and Results(2) of the
        ''' completed event.
        ''' </summary>
        Public Overloads Sub GetOmniDataSettingsAsync(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal userState As Object)
            If (Me.GetOmniDataSettingsOperationCompleted Is Nothing) Then
                Me.GetOmniDataSettingsOperationCompleted = AddressOf Me.OnGetOmniDataSettingsOperationCompleted
            End If
            Me.InvokeAsync("GetOmniDataSettings", New Object() {asItems, asValues, sKey}, Me.GetOmniDataSettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetOmniDataSettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetOmniDataSettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetOmniDataSettingsCompleted(Me, New GetOmniDataSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' dSinceDate is sent purely as input. dMostRecentPostedDate and the six arrays are ByRef
        ''' and come back in slots 1 through 7 in signature order, with the Integer in slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetOmniDataCorrections", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short, ByVal sKey As String) As Integer
            Dim results() As Object = Me.Invoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey})
            ' Slot map: 1 dMostRecentPostedDate, 2 asCountry, 3 asExchange, 4 anSymbolType, 5
            ' asSymbol, 6 anPeriodicity, 7 anCompression. Inserting a ByRef parameter in the
            ' signature shifts every later index here and in EndGetOmniDataCorrections.
            dMostRecentPostedDate = CType(results(1),Date)
            asCountry = CType(results(2),String())
            asExchange = CType(results(3),String())
            anSymbolType = CType(results(4),Short())
            asSymbol = CType(results(5),String())
            anPeriodicity = CType(results(6),Short())
            anCompression = CType(results(7),Short())
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetOmniDataCorrections(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must mirror the blocking method's index map exactly. A mismatch would cast the wrong
        ''' slot and throw InvalidCastException, for example when a String() is cast to Short().
        ''' </summary>
        Public Function EndGetOmniDataCorrections(ByVal asyncResult As System.IAsyncResult, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dMostRecentPostedDate = CType(results(1),Date)
            asCountry = CType(results(2),String())
            asExchange = CType(results(3),String())
            anSymbolType = CType(results(4),Short())
            asSymbol = CType(results(5),String())
            anPeriodicity = CType(results(6),Short())
            anCompression = CType(results(7),Short())
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetOmniDataCorrectionsAsync(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String)
            Me.GetOmniDataCorrectionsAsync(dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the caller's current values of all eight data arguments. The returned date and
        ''' arrays appear only in Results of GetOmniDataCorrectionsCompleted, at the same indices as
        ''' in the blocking call.
        ''' </summary>
        Public Overloads Sub GetOmniDataCorrectionsAsync(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String, ByVal userState As Object)
            If (Me.GetOmniDataCorrectionsOperationCompleted Is Nothing) Then
                Me.GetOmniDataCorrectionsOperationCompleted = AddressOf Me.OnGetOmniDataCorrectionsOperationCompleted
            End If
            Me.InvokeAsync("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey}, Me.GetOmniDataCorrectionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetOmniDataCorrectionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetOmniDataCorrectionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetOmniDataCorrectionsCompleted(Me, New GetOmniDataCorrectionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Makes the base class's protected CancelAsync public, so callers can cancel a pending
        ''' event-based call identified by the userState they passed to it.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as local only when its host is localhost, compared without regard to case,
        ''' and its port is 1024 or higher. Nothing or String.Empty returns False before any
        ''' parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Any other string that System.Uri cannot parse as an absolute URI throws here. The
            ' exception reaches the constructor or the Url setter that called this method.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Example: a localhost URL on port 8080 has Port 8080, which is at least 1024, and a
            ' matching host, so the result is True. The same host with no port uses the scheme
            ' default 80 and gives False. The host test is a plain string comparison, so a
            ' loopback IP literal does not count as local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
