''' <summary>
''' The host's trade-plan manager (goTradePlanManager, which the host hands the voting engine with SetTradePlanManager) and
''' fulcrum manager (SetFulcrumManager), as far as the strategy blocks use them. The host keeps its trade-plan templates
''' in its brokerage; this one holds a single template, "Default", the one the blocks take when their strategy stores
''' none. It trades options on the bars' symbol (the blocks trade a template for stocks on pairs only): each plan buys,
''' at the open of the bar after the signal, one at-the-money contract of the first expiration more than
''' DEFAULT_EXPIRATION_DAYS away (a call in the long plan, a put in the short plan), then sells it at a limit
''' DEFAULT_POINTS above that fill or at a stop DEFAULT_POINTS below it, whichever the contract's prices reach first. The
''' block's parameters set the levels ("Both.Step 2.Condition 1.Order 1.LimitLevel",
''' "Both.Step 2.Condition 2.Order 1.StopLevel"). Templates, plans, steps, conditions and orders are CHostPlanObject: they
''' keep the values the block sets on them and are written to the block's strategy table in this host's own layout.
''' Editing dialogs, live trading, option-chain searches, spread plans and fulcrum analysis are not supplied: such calls throw
''' NotSupportedException. The fulcrum manager makes fulcrums (values the block sets, nothing more).
''' </summary>
Public Class CHostTradePlanManager
    Inherits RealProxy

    Public Const DEFAULT_TEMPLATE As String = "Default"
    Public Const DEFAULT_POINTS As Double = 2
    Public Const DEFAULT_EXPIRATION_DAYS As Integer = 30

    Private ReadOnly mcolTemplates As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
        MyBase.New(GetType(ITradePlanManager))
        mcolTemplates(DEFAULT_TEMPLATE) = DefaultTemplate()
    End Sub

    Public Shared Function Create() As ITradePlanManager
        Return CType(New CHostTradePlanManager().GetTransparentProxy(), ITradePlanManager)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim oResult As Object = Nothing
        Select Case oCall.MethodName
            Case "get_DefaultTemplate"
                oResult = DEFAULT_TEMPLATE
            Case "TradePlanTemplate"
                ' A copy: the block edits the template it is given.
                If mcolTemplates.ContainsKey(CStr(oCall.Args(0))) Then oResult = CHostPlanObject.Clone(mcolTemplates(CStr(oCall.Args(0))))
            Case "CloneTemplate", "CloneTradePlan"
                oResult = CHostPlanObject.Clone(oCall.Args(0))
            Case "TemplateFromBinary"
                oResult = CHostPlanObject.Read(CType(oCall.Args(0), BinaryReader))
            Case "UpdateSDKCollections", "Dispose"
                ' The templates name no plug-ins of the SDK, and the manager holds nothing to let go.
            Case Else
                Return New ReturnMessage(New NotSupportedException("the host stand-in's trade-plan manager does not supply " & oCall.MethodName), oCall)
        End Select
        Return New ReturnMessage(oResult, Nothing, 0, oCall.LogicalCallContext, oCall)
    End Function

    ''' <summary>
    ''' The default template: the long plan and its mirror, the short plan (CopyLong).
    ''' </summary>
    Private Shared Function DefaultTemplate() As Object
        Dim oTemplate As New CHostPlanObject(GetType(ITradePlanTemplate))
        With oTemplate.Values
            .Item("TemplateName") = DEFAULT_TEMPLATE
            .Item("Target") = ITradePlanTemplate.enuTemplateTarget.enuOptions
            .Item("CopyLong") = True
            .Item("StrategyBased") = True
            .Item("LongPlan") = DefaultPlan(True)
            .Item("ShortPlan") = DefaultPlan(False)
        End With
        Return oTemplate.GetTransparentProxy()
    End Function

    Private Shared Function DefaultPlan(ByVal bLong As Boolean) As ITradePlan
        Dim oPlan As New CHostPlanObject(GetType(ITradePlan))
        oPlan.Values("LongSide") = bLong
        oPlan.Values("TemplateTarget") = ITradePlanTemplate.enuTemplateTarget.enuOptions
        ' The contract is the order's own, not one a search of the chain finds.
        oPlan.Values("OptionSearchSettings") = New CHostPlanObject(GetType(IOptionSearchSettings)).GetTransparentProxy()
        oPlan.Values("InitialQuantity") = 1.0F
        Dim colSteps As List(Of ITradeStep) = CType(oPlan.Values("Steps"), List(Of ITradeStep))
        Dim nClass As IOrder.enuOrderClass = If(bLong, IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut)
        ' Step 1: bought at the next open; then step 2.
        colSteps.Add(DefaultStep(DefaultCondition(1, DefaultOrder(nClass, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarketOpen, Nothing))))
        ' Step 2: sold at the profit limit or the loss stop, which ends the plan.
        colSteps.Add(DefaultStep(DefaultCondition(0, DefaultOrder(nClass, IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuLimit, IOrder.enuOffsetDirection.enuAbovePriorFill)),
                                 DefaultCondition(0, DefaultOrder(nClass, IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuStopMarket, IOrder.enuOffsetDirection.enuBelowPriorFill))))
        Return CType(oPlan.GetTransparentProxy(), ITradePlan)
    End Function

    Private Shared Function DefaultStep(ByVal ParamArray aoConditions() As ITradeCondition) As ITradeStep
        Dim oStep As New CHostPlanObject(GetType(ITradeStep))
        CType(oStep.Values("Conditions"), List(Of ITradeCondition)).AddRange(aoConditions)
        Return CType(oStep.GetTransparentProxy(), ITradeStep)
    End Function

    Private Shared Function DefaultCondition(ByVal nNextStep As Integer, ByVal oOrder As ITradePlanOrder) As ITradeCondition
        Dim oCondition As New CHostPlanObject(GetType(ITradeCondition))
        oCondition.Values("ConditionType") = ITradeCondition.enuConditionType.enuOrder
        oCondition.Values("VirtualType") = ITradeCondition.enuVirtualType.enuNone
        oCondition.Values("NextStep") = nNextStep
        CType(oCondition.Values("Orders"), List(Of ITradePlanOrder)).Add(oOrder)
        Return CType(oCondition.GetTransparentProxy(), ITradeCondition)
    End Function

    ''' <summary>
    ''' An order for all of the plan's quantity of one contract; a limit or stop DEFAULT_POINTS from its direction's price.
    ''' </summary>
    Private Shared Function DefaultOrder(ByVal nClass As IOrder.enuOrderClass, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal nDirection As IOrder.enuOffsetDirection?) As ITradePlanOrder
        Dim oOrder As New CHostPlanObject(GetType(ITradePlanOrder))
        With oOrder.Values
            .Item("OrderClass") = nClass
            .Item("OptionOffset") = IOptionable.enuMoneyOffset.enuStrike
            .Item("OptionOffsetAmount") = 0.0F
            ' The expiration: the first more than OptionRoll days away, OptionExpiration months on from it.
            .Item("OptionRoll") = DEFAULT_EXPIRATION_DAYS
            .Item("OptionExpiration") = 0
            .Item("OrderAction") = nAction
            .Item("OrderType") = nType
            .Item("QuantityPercent") = 100.0F
            .Item("LegID") = 0
            .Item("OrderTIF") = IOrder.enuTimeInForce.enuGTC
            If nDirection.HasValue Then
                If nType = IOrder.enuOrderType.enuLimit Then
                    .Item("LimitOffset") = DEFAULT_POINTS
                    .Item("LimitOffsetDirection") = nDirection.Value
                    .Item("LimitOffsetUnit") = IOrder.enuOffsetUnit.enuOffsetUnitPoints
                Else
                    .Item("StopOffset") = DEFAULT_POINTS
                    .Item("StopOffsetDirection") = nDirection.Value
                    .Item("StopOffsetUnit") = IOrder.enuOffsetUnit.enuOffsetUnitPoints
                End If
            End If
        End With
        Return CType(oOrder.GetTransparentProxy(), ITradePlanOrder)
    End Function

End Class

''' <summary>
''' A trade-plan template, plan, step, condition or order of the host (or a fulcrum): an object of that interface whose
''' properties keep the values set on them (a property never set reads as its type's empty value), with the few methods
''' the blocks call. ToBinary writes it, with the objects and lists it holds, in this host's own layout, which Read reads.
''' </summary>
Public Class CHostPlanObject
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private ReadOnly mtInterface As Type
    Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

    Public Sub New(ByVal tInterface As Type)
        MyBase.New(tInterface)
        mtInterface = tInterface
        ' The lists a plan, step and condition hold.
        If tInterface Is GetType(ITradePlan) Then Values("Steps") = New List(Of ITradeStep)
        If tInterface Is GetType(ITradeStep) Then Values("Conditions") = New List(Of ITradeCondition)
        If tInterface Is GetType(ITradeCondition) Then Values("Orders") = New List(Of ITradePlanOrder)
    End Sub

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim sName As String = oCall.MethodName
        Dim aoArgs() As Object = oCall.Args
        Dim oResult As Object = Nothing
        If sName.StartsWith("get_") AndAlso aoArgs.Length = 0 Then
            Dim tType As Type = CType(oCall.MethodBase, MethodInfo).ReturnType
            If Not Values.TryGetValue(sName.Substring(4), oResult) AndAlso tType.IsValueType Then oResult = Activator.CreateInstance(tType)
        ElseIf sName.StartsWith("set_") AndAlso aoArgs.Length = 1 Then
            Values(sName.Substring(4)) = aoArgs(0)
        Else
            Select Case mtInterface.Name & "." & sName
                Case "ITradeCondition.Orders"
                    oResult = Values("Orders")
                Case "ITradePlan.UnderlyerLegID"
                    ' The leg that trades the bars' own symbol.
                    oResult = AllOrders().Where(Function(o) o.OrderClass = IOrder.enuOrderClass.enuStockFuture).Select(Function(o) o.LegID).DefaultIfEmpty(0).First()
                Case "ITradePlan.SetPlanDirection"
                    ' The plan turned to the side of the action: each order of the bars' symbol mirrored when the side changes
                    ' (an option plan's side is its contracts': calls or puts bought).
                    Dim bLong As Boolean = CType(aoArgs(0), IOrder.enuOrderAction) = IOrder.enuOrderAction.enuBuy OrElse CType(aoArgs(0), IOrder.enuOrderAction) = IOrder.enuOrderAction.enuCover
                    If bLong <> CBool(If(Values.ContainsKey("LongSide"), Values("LongSide"), False)) Then
                        For Each oOrder As ITradePlanOrder In AllOrders()
                            If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then oOrder.OrderAction = Mirror(oOrder.OrderAction)
                        Next
                    End If
                    Values("LongSide") = bLong
                Case "ITradePlanTemplate.ValidateForStrategies"
                    ' Both plans have steps, each step a condition, each order condition an order, and each next step is in the plan.
                    Dim sError As String = Nothing
                    For Each sPlan As String In {"LongPlan", "ShortPlan"}
                        Dim oPlan As ITradePlan = If(Values.ContainsKey(sPlan), CType(Values(sPlan), ITradePlan), Nothing)
                        If oPlan Is Nothing OrElse oPlan.Steps.Count = 0 Then
                            sError = sPlan & " has no steps"
                        ElseIf oPlan.Steps.Any(Function(s) s.Conditions.Count = 0) Then
                            sError = sPlan & " has a step without conditions"
                        ElseIf oPlan.Steps.Any(Function(s) s.Conditions.Any(Function(c) c.NextStep < 0 OrElse c.NextStep >= oPlan.Steps.Count OrElse
                                                                                 (c.ConditionType = ITradeCondition.enuConditionType.enuOrder AndAlso c.Orders().Count = 0))) Then
                            sError = sPlan & " has a condition without orders or with a next step outside the plan"
                        End If
                        If sError IsNot Nothing Then Exit For
                    Next
                    aoArgs(0) = If(sError Is Nothing, ITradePlan.enuValidationError.enuNoError, ITradePlan.enuValidationError.enuTradePlanError)
                    aoArgs(1) = sError
                    oResult = (sError Is Nothing)
                Case "ITradePlanTemplate.ToBinary"
                    Write(CType(aoArgs(0), BinaryWriter))
                Case "ITradePlanTemplate.CompareTo"
                    oResult = If(aoArgs(0) Is Nothing, 1, String.CompareOrdinal(Convert.ToBase64String(Bytes(GetTransparentProxy())), Convert.ToBase64String(Bytes(aoArgs(0)))))
                Case "IFulcrum.Clone"
                    oResult = Clone(GetTransparentProxy())
                Case Else
                    Return New ReturnMessage(New NotSupportedException("the host stand-in's " & mtInterface.Name & " does not supply " & sName), oCall)
            End Select
        End If
        Return New ReturnMessage(oResult, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
    End Function

    Private Function AllOrders() As IEnumerable(Of ITradePlanOrder)
        Return CType(Values("Steps"), List(Of ITradeStep)).SelectMany(Function(s) s.Conditions).SelectMany(Function(c) c.Orders())
    End Function

    Private Shared Function Mirror(ByVal nAction As IOrder.enuOrderAction) As IOrder.enuOrderAction
        Select Case nAction
            Case IOrder.enuOrderAction.enuBuy : Return IOrder.enuOrderAction.enuSellShort
            Case IOrder.enuOrderAction.enuSellShort : Return IOrder.enuOrderAction.enuBuy
            Case IOrder.enuOrderAction.enuSell : Return IOrder.enuOrderAction.enuCover
            Case IOrder.enuOrderAction.enuCover : Return IOrder.enuOrderAction.enuSell
            Case Else : Return nAction
        End Select
    End Function

    Public Function CanCastTo(ByVal oToType As Type, ByVal oObject As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return oToType.IsAssignableFrom(mtInterface)
    End Function

    Public Property TypeName() As String Implements IRemotingTypeInfo.TypeName

#Region "Layout"

    ''' <summary>
    ''' A copy of a host object and all it holds; Nothing for Nothing.
    ''' </summary>
    Public Shared Function Clone(ByVal oObject As Object) As Object
        If oObject Is Nothing Then Return Nothing
        Using oReader As New BinaryReader(New MemoryStream(Bytes(oObject)))
            Return Read(oReader)
        End Using
    End Function

    Private Shared Function Bytes(ByVal oObject As Object) As Byte()
        Using oStream As New MemoryStream(), oWriter As New BinaryWriter(oStream)
            CType(RemotingServices.GetRealProxy(oObject), CHostPlanObject).Write(oWriter)
            oWriter.Flush()
            Return oStream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Its interface, then each value by name (in name order), objects and lists with what they hold.
    ''' </summary>
    Private Sub Write(ByVal oWriter As BinaryWriter)
        oWriter.Write(mtInterface.Name)
        oWriter.Write(Values.Count)
        For Each sName As String In Values.Keys.OrderBy(Function(s) s, StringComparer.Ordinal)
            oWriter.Write(sName)
            WriteValue(oWriter, Values(sName))
        Next
    End Sub

    Private Shared Sub WriteValue(ByVal oWriter As BinaryWriter, ByVal oValue As Object)
        If oValue Is Nothing Then
            oWriter.Write("N"c)
        ElseIf RemotingServices.IsTransparentProxy(oValue) Then
            oWriter.Write("O"c)
            CType(RemotingServices.GetRealProxy(oValue), CHostPlanObject).Write(oWriter)
        ElseIf TypeOf oValue Is IList Then
            oWriter.Write("L"c)
            oWriter.Write(oValue.GetType().GetGenericArguments()(0).Name)
            oWriter.Write(CType(oValue, IList).Count)
            For Each oItem As Object In CType(oValue, IList)
                WriteValue(oWriter, oItem)
            Next
        Else
            oWriter.Write("V"c)
            oWriter.Write(oValue.GetType().AssemblyQualifiedName)
            If TypeOf oValue Is Date Then
                oWriter.Write(CDate(oValue).Ticks.ToString(CultureInfo.InvariantCulture))
            ElseIf TypeOf oValue Is Single OrElse TypeOf oValue Is Double Then
                oWriter.Write(CType(oValue, IFormattable).ToString("R", CultureInfo.InvariantCulture))
            Else
                oWriter.Write(Convert.ToString(oValue, CultureInfo.InvariantCulture))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The object ToBinary wrote at the reader's place.
    ''' </summary>
    Public Shared Function Read(ByVal oReader As BinaryReader) As Object
        Dim oObject As New CHostPlanObject(InterfaceNamed(oReader.ReadString()))
        For nValue As Integer = 1 To oReader.ReadInt32()
            Dim sName As String = oReader.ReadString()
            oObject.Values(sName) = ReadValue(oReader)
        Next
        Return oObject.GetTransparentProxy()
    End Function

    Private Shared Function ReadValue(ByVal oReader As BinaryReader) As Object
        Select Case oReader.ReadChar()
            Case "O"c
                Return Read(oReader)
            Case "L"c
                Dim oList As IList = CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(InterfaceNamed(oReader.ReadString()))), IList)
                For nItem As Integer = 1 To oReader.ReadInt32()
                    oList.Add(ReadValue(oReader))
                Next
                Return oList
            Case "V"c
                Dim tType As Type = Type.GetType(oReader.ReadString(), True)
                Dim sValue As String = oReader.ReadString()
                If tType.IsEnum Then Return [Enum].Parse(tType, sValue)
                If tType Is GetType(Date) Then Return New Date(Long.Parse(sValue, CultureInfo.InvariantCulture))
                Return Convert.ChangeType(sValue, tType, CultureInfo.InvariantCulture)
            Case Else
                Return Nothing
        End Select
    End Function

    Private Shared Function InterfaceNamed(ByVal sName As String) As Type
        Dim tType As Type = GetType(ITradePlan).Assembly.GetType("EldeLin." & sName)
        If tType Is Nothing OrElse Not tType.IsInterface Then Throw New InvalidDataException("no trade-plan object " & sName)
        Return tType
    End Function

#End Region

End Class

''' <summary>
''' The host's fulcrum manager as the Fulcrum block uses it when it loads: it makes a new fulcrum, whose values the block
''' sets from its strategy. The fulcrums' levels and trades are the host's live trading, which this host does not do.
''' </summary>
Public Class CHostFulcrumManager
    Inherits RealProxy

    Private Sub New()
        MyBase.New(GetType(IFulcrumManager))
    End Sub

    Public Shared Function Create() As IFulcrumManager
        Return CType(New CHostFulcrumManager().GetTransparentProxy(), IFulcrumManager)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Select Case oCall.MethodName
            Case "InitializeFulcrum"
                Return New ReturnMessage(New CHostPlanObject(GetType(IFulcrum)).GetTransparentProxy(), Nothing, 0, oCall.LogicalCallContext, oCall)
            Case "Dispose"
                Return New ReturnMessage(Nothing, Nothing, 0, oCall.LogicalCallContext, oCall)
            Case Else
                Return New ReturnMessage(New NotSupportedException("the host stand-in's fulcrum manager does not supply " & oCall.MethodName), oCall)
        End Select
    End Function

End Class
