' Builds, stores and upgrades the trade plan template of a strategy block, and turns plan orders
' and stop settings into runtime order records. A template is serialized by the trade plan manager
' into bytes and kept in a table named by the unique ID plus "_Data", keyed by template name.
' LoadTemplateData creates and checks that table, reads the blob, rebuilds and compiles the
' template, and falls back to a default template named in an ini file. SaveTemplateData deletes
' every row before inserting, so the table keeps at most one row. CheckVersion walks a chain of
' update steps keyed by the version string in the strategy ini, and each step rewrites the stored
' blob in the current format.
Imports System.Drawing.Design
Imports System.IO
Imports System.Linq
Imports System.Data.OleDb
Imports EldeLin
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSUtility.Enumerations
Imports EldeLin.OSDB.Enums
Imports EldeLin.Enumerations
Imports EldeLin.COrderStrategy.OrderThresholds
Imports EldeLin.modMain
Imports OSEditor.CStrategyEditor
Imports EldeLin.modGlobals

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

#Region "Class Members"


#End Region

    ''' <summary>
    ''' Fills the next slot of the order's trade plan array from a plan order, priced on the last
    ''' bar of the data provider, and advances the caller's counter. For example, with
    ''' nNumPlanOrders = 2 and an array of length 2, the array is resized to length 3, slot 2 is
    ''' written and the counter becomes 3.
    ''' </summary>
    Private Sub AppendOrder(ByVal oOrder As COrderStrategy, ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nCurrentStep As Integer, ByVal oCurrentCondition As ITradeCondition, ByRef nNumPlanOrders As Integer)
        Dim oContract As IOptionContract = Nothing
        Dim bIsCall As Boolean
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim fClose As Single

        ' ReDim Preserve takes an upper bound, so this makes nNumPlanOrders the last valid index;
        ' an array longer than that is cut down to it.
        If oOrder.aoOrderTradePlan.Length >= nNumPlanOrders Then
            ReDim Preserve oOrder.aoOrderTradePlan(nNumPlanOrders)
        End If

        ' The close of the most recent record is the reference price for the stop and limit
        ' offsets and for the underlyer price.
        fClose = oDP.Close(oDP.NumRec - 1)
        oOrder.aoOrderTradePlan(nNumPlanOrders) = New COrderTradePlan()

        With oOrder.aoOrderTradePlan(nNumPlanOrders)
            ' Put and call orders trade an option contract built for the last bar, and their
            ' offsets are priced against that contract; every other class is priced on the data
            ' provider's own symbol.
            If oTPOrder.OrderClass = IOrder.enuOrderClass.enuPut OrElse oTPOrder.OrderClass = IOrder.enuOrderClass.enuCall Then
                oContract = CreateOptionContractInOrder(oTPOrder, oDP, oDP.NumRec - 1, True)
                ' A contract with no last price takes its historical close at the same bar, so
                ' fPrice below is set from a real value.
                If oContract IsNot Nothing AndAlso oContract.Last = 0.0F Then
                    oContract.Last = oContract.HistClose(oDP, oDP.NumRec - 1)
                End If
                .sSymbol = oDP.Symbol
                .nSymbolType = oDP.SymbolType
                bIsCall = (oTPOrder.OrderClass = IOrder.enuOrderClass.enuCall)
                If oContract IsNot Nothing Then
                    ' The contract overload of GetPriceFromOffset also gets the call or put flag,
                    ' so the offset direction can follow the option type.
                    dStopPrice = COrderUtils.GetPriceFromOffset(oDP, oContract.Contract, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.StopOffset, oTPOrder.StopOffsetDirection, oTPOrder.StopOffsetUnit, fClose, bIsCall, False)
                    dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oContract.Contract, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.LimitOffset, oTPOrder.LimitOffsetDirection, oTPOrder.LimitOffsetUnit, fClose, bIsCall, False)
                End If
            Else
                .sSymbol = oDP.Symbol
                .nSymbolType = oDP.SymbolType
                dStopPrice = COrderUtils.GetPriceFromOffset(oDP, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.StopOffset, oTPOrder.StopOffsetDirection, oTPOrder.StopOffsetUnit, fClose, False)
                dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.LimitOffset, oTPOrder.LimitOffsetDirection, oTPOrder.LimitOffsetUnit, fClose, False)
            End If

            .sCountry = oDP.Country
            .sExchange = oDP.Exchange
            ' Buy and Cover give +1 and every other action gives -1, so the sign of the quantity
            ' is the direction of the order.
            .fQuantity = CSng(IIf(oTPOrder.OrderAction = IOrder.enuOrderAction.enuBuy OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.enuCover, 1, -1))
            .dDate = oDP.Date(oDP.NumRec - 1)

            ' Without a current condition, or when LegID is not below the condition's order count,
            ' the order falls back to a market order marked as not submitted, rather than using
            ' the plan order's own type and event.
            If oCurrentCondition Is Nothing OrElse oTPOrder.LegID >= oCurrentCondition.Orders().Count Then
                .nOrderType = IOrder.enuOrderType.enuMarket
                .nOrderEvent = IOrder.enuOrderEvent.enuOrderNotSubmitted
            Else
                .nOrderType = oTPOrder.OrderType
                .nOrderEvent = oTPOrder.OrderEvent
            End If

            ' DirectCast requires oDP to be a COTDPBase at run time; any other provider type
            ' throws here.
            .nTBO = DirectCast(oDP, COTDPBase).TBO(oDP.NumRec - 1)
            .fPrice = fClose
            .dStopPrice = dStopPrice
            .dLimitPrice = dLimitPrice
            .fUnderlyerPrice = fClose
            ' An existing condition text is kept; only a missing one becomes an empty string.
            If .sCondition Is Nothing Then
                .sCondition = String.Empty
            End If
            .fExchangeRate = CSng(oDP.ProfitData.ExchangeRate)
            .dMargin = oDP.ProfitData.Margin
            .dPriceFactor = oDP.ProfitData.PriceFactor
            .nStep = CShort(nCurrentStep)
            .nLegID = CShort(oTPOrder.LegID)
            ' This is true whenever no contract was created, which also covers an option order
            ' whose contract could not be built.
            .bMainSymbol = (oContract Is Nothing)

            ' An option order gets its own symbol record for the contract, with unit price factor,
            ' margin and exchange rate, and its price is overwritten with the contract's last
            ' price instead of the underlyer close.
            If oContract IsNot Nothing Then
                .oTradeOnSymbolX = New CSymbolX()
                .oTradeOnSymbolX.sSymbol = oContract.Contract.Symbol
                .oTradeOnSymbolX.sCountry = oDP.Country
                .oTradeOnSymbolX.sExchange = oDP.Exchange
                .oTradeOnSymbolX.nSymbolType = enuSymbolType.enuSymbolTypeOption
                .oTradeOnSymbolX.sUnderlyer = oDP.Symbol
                .oTradeOnSymbolX.dblPriceFactor = 1.0
                .oTradeOnSymbolX.dblMargin = 1.0
                .oTradeOnSymbolX.fExchangeRate = 1.0F
                .fPrice = oContract.Last
            End If
        End With

        ' The counter is ByRef, so the caller's next call writes the following slot.
        nNumPlanOrders = nNumPlanOrders + 1
    End Sub

    ''' <summary>
    ''' Returns the first order whose entry record equals nEntryRec, or Nothing when the array is
    ''' Nothing or nothing matches.
    ''' </summary>
    Private Function FindOrder(ByVal aoOrders As COrderStrategy(), ByVal nEntryRec As Integer) As COrderStrategy
        If aoOrders Is Nothing Then
            Return Nothing
        End If

        Dim oOrder As COrderStrategy
        For Each oOrder In aoOrders
            If oOrder.nEntryRec = nEntryRec Then
                Return oOrder
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the saved stop settings of each qualifying condition in every step onto its live stop
    ''' object, so a compiled VBA stop runs with the user's stored parameters.
    ''' </summary>
    Friend Sub PrepareVBAStops(ByVal oTradePlan As ITradePlan)
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim nParam As Integer

        If oTradePlan IsNot Nothing Then
            For Each oStep In oTradePlan.Steps
                For Each oCondition In oStep.Conditions
                    ' Only virtual conditions whose stop is a compiled VBA stop are touched; every
                    ' other condition keeps its stop as it is.
                    If (oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual) AndAlso oCondition.Stop IsNot Nothing AndAlso TypeOf oCondition.Stop Is OSVBA.CVBAStop AndAlso DirectCast(oCondition.Stop, CPlottableBase).Compiled Then
                        ' Parameter values are copied only when the saved and live parameter
                        ' counts agree.
                        If DirectCast(oCondition.Stop, CPlottableBase).NumParameters = oCondition.StopInfo.nNumParams Then
                            For nParam = 0 To oCondition.StopInfo.nNumParams - 1
                                ' Names are compared position by position and without regard to
                                ' case; a parameter whose name differs at its index keeps its
                                ' current value.
                                If StrComp(oCondition.StopInfo.asParamNames(nParam), DirectCast(oCondition.Stop, CPlottableBase).ParameterName(nParam), CompareMethod.Text) = 0 Then
                                    DirectCast(oCondition.Stop, CPlottableBase).ParameterValue(nParam) = oCondition.StopInfo.afParamValues(nParam)
                                End If
                            Next
                        End If
                        ' These three settings are applied even when the parameter count does not
                        ' match.
                        oCondition.Stop.EntryCalcOption = oCondition.StopInfo.nEntryCalcOption
                        oCondition.Stop.UseClosePrice = oCondition.StopInfo.bUseClosePrice
                        oCondition.Stop.Unit = oCondition.StopInfo.nUnit
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the data table did not exist and was created here; an existing table
    ''' is left alone and gives False.
    ''' </summary>
    Friend Function CreateTradePlanTable(ByVal sUniqueID As String, ByVal oConn As CADOConnection) As Boolean
        Dim bCreated As Boolean

        ' The table has a 255-character text key holding the template name and an IMAGE column for
        ' the serialized template.
        If Not oConn.TableExists(sUniqueID & "_Data") Then
            Dim sSQL As String
            If oConn.TableExists(sUniqueID & "_Data") Then
                sSQL = "Drop Table [" & sUniqueID & "_Data]"
                oConn.ExecuteNonQuery(sSQL)
            End If
            sSQL = "CREATE TABLE [" & sUniqueID & "_Data] ([TemplateBase]  TEXT(255) NOT NULL,  [TradePlanData] IMAGE, Primary Key ([TemplateBase]))"
            oConn.ExecuteNonQuery(sSQL)
            bCreated = True
        End If

        Return bCreated
    End Function

    ''' <summary>
    ''' Replaces the stored template with oTemplate. A Nothing template, or one without a name,
    ''' leaves the table empty, because the rows are deleted before the insert is checked.
    ''' </summary>
    Friend Sub SaveTemplateData(ByVal oConn As CADOConnection, ByVal oTemplate As ITradePlanTemplate, ByVal sUniqueID As String)
        ' The delete runs on its own, outside the transaction used for the insert below.
        ClearPlans(oConn, sUniqueID)

        Dim anTradePlanData As Byte() = Nothing
        TemplateToBinary(oTemplate, anTradePlanData)

        ' TemplateToBinary returns Nothing for a Nothing template, and the short-circuit keeps
        ' TemplateName from being read in that case.
        If anTradePlanData IsNot Nothing AndAlso oTemplate.TemplateName IsNot Nothing Then
            Dim sSQL As String = "Insert Into [" & sUniqueID & "_Data] ([TemplateBase], [TradePlanData]) Values(@TemplateBase, @TradePlanData)"
            ' The command of the connection's own provider (Jet through OLE DB, or the file's SQLite where there is no OLE DB).
            Dim oCommand As System.Data.Common.DbCommand = oConn.Connection.CreateCommand()
            oCommand.CommandText = sSQL
            Dim oName As System.Data.Common.DbParameter = oCommand.CreateParameter()
            oName.ParameterName = "@TemplateBase" : oName.DbType = DbType.String : oName.Size = 255 : oName.Value = oTemplate.TemplateName
            Dim oData As System.Data.Common.DbParameter = oCommand.CreateParameter()
            oData.ParameterName = "@TradePlanData" : oData.DbType = DbType.Binary : oData.Size = anTradePlanData.Length : oData.Value = anTradePlanData
            oCommand.Parameters.Add(oName)
            oCommand.Parameters.Add(oData)
            ' The insert runs in its own transaction and is committed at once.
            oCommand.Transaction = oConn.Connection.BeginTransaction()
            oCommand.ExecuteNonQuery()
            oCommand.Transaction.Commit()
            oCommand.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Stores a clone of the given template in moTemplate and records in mbTemplateValid whether
    ''' the original passes strategy validation; a Nothing template is marked invalid.
    ''' </summary>
    Friend Sub TemplateValid(ByVal oBaseTemplate As ITradePlanTemplate)
        moTemplate = moTradePlanMgr.CloneTemplate(oBaseTemplate)

        Dim nError As ITradePlan.enuValidationError
        Dim sError As String = Nothing
        mbTemplateValid = oBaseTemplate IsNot Nothing AndAlso oBaseTemplate.ValidateForStrategies(nError, sError)
    End Sub

    ''' <summary>
    ''' Makes sure the data table exists and has the expected schema, then rebuilds the stored
    ''' template. When nothing usable is stored it uses the default template, and it returns Nothing
    ''' when that cannot be found either.
    ''' </summary>
    Friend Function LoadTemplateData(ByVal oTradePlanMgr As ITradePlanManager, ByVal sStrategyDisplayName As String, ByVal sUniqueID As String, ByVal oConn As CADOConnection) As ITradePlanTemplate
        CreateTradePlanTable(sUniqueID, oConn)
        ' Raises an error when the table's schema does not match, so a bad database stops loading
        ' here.
        ValidateTradePlanTables(sUniqueID, oConn)

        Dim sError As String = Nothing
        Dim anTradePlanData As Byte() = Nothing
        Dim oTemplate As ITradePlanTemplate
        Dim sDefaultPlan As String

        ' The template name read from the row is not needed here, so Nothing is passed for it.
        LoadTradePlanData(sUniqueID, oConn, Nothing, anTradePlanData)
        oTemplate = TemplateFromBinary(sUniqueID, oTradePlanMgr, sStrategyDisplayName, anTradePlanData)

        ' A missing row, a null blob or an empty blob all lead here.
        If oTemplate Is Nothing Then
            ' The default plan name is read from the Brokerage.otd ini under this block's section,
            ' and goTradePlanManager's default template is used when the key is missing.
            Dim oIni As New CIni(UserAppPath & "\Brokerage\Brokerage.otd", "INI")
            sDefaultPlan = oIni.LoadData(BLOCK_NAME, "DefaultPlan", goTradePlanManager.DefaultTemplate)
            oIni.Dispose()

            ' The default is looked up through the manager passed in, not the global one used for
            ' the default name.
            oTemplate = oTradePlanMgr.TradePlanTemplate(sDefaultPlan)
            If oTemplate Is Nothing Then
                MsgBox(modLocalize.TL("Default trade plan template - %1 - not found.", sDefaultPlan), MsgBoxStyle.Exclamation, modLocalize.TL("Missing Default Trade Plan Template"))
            ElseIf Not CompileTemplate(sStrategyDisplayName, sUniqueID, oTemplate, sError) Then
                MsgBox(modLocalize.TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Exclamation, modLocalize.TL("VBA Compiler Error"))
            End If
        End If

        Return oTemplate
    End Function

    ''' <summary>
    ''' Rebuilds a template from its bytes through the manager and compiles it; an empty or Nothing
    ''' array returns Nothing without a compile attempt.
    ''' </summary>
    Friend Function TemplateFromBinary(ByVal sUniqueID As String, ByVal oTradePlanMgr As ITradePlanManager, ByVal sStrategyDisplayName As String, ByVal anTradePlanData As Byte()) As ITradePlanTemplate
        Dim oTemplate As ITradePlanTemplate = Nothing
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim sError As String = Nothing

        If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
            oStream = New MemoryStream(anTradePlanData)
            oReader = New BinaryReader(oStream)
            oTemplate = oTradePlanMgr.TemplateFromBinary(oReader)
            oReader.Close()

            ' A compile failure only shows a message; the deserialized template is returned either
            ' way.
            If Not CompileTemplate(sStrategyDisplayName, sUniqueID, oTemplate, sError) Then
                MsgBox(modLocalize.TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, modLocalize.TL("VBA Compiler Error"))
            End If
        End If

        Return oTemplate
    End Function

    ''' <summary>
    ''' Serializes the template with its own ToBinary into a new byte array, or sets the array to
    ''' Nothing for a Nothing template.
    ''' </summary>
    Friend Sub TemplateToBinary(ByVal oTemplate As ITradePlanTemplate, ByRef anTradePlanData As Byte())
        If oTemplate Is Nothing Then
            anTradePlanData = Nothing
            Exit Sub
        End If

        Dim oStream As New MemoryStream()
        Dim oWriter As New BinaryWriter(oStream)
        oTemplate.ToBinary(oWriter)
        ' GetBuffer can be longer than the written data, so only Length bytes are copied out of
        ' it.
        anTradePlanData = New Byte(CInt(oStream.Length)) {}
        Array.Copy(oStream.GetBuffer(), anTradePlanData, oStream.Length)
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Reads the template blob and name from the first row of the data table. Both outputs stay as
    ''' they were set (the array as Nothing) when the table is empty or the blob is null.
    ''' </summary>
    Private Sub LoadTradePlanData(ByVal sUniqueID As String, ByVal oConn As CADOConnection, ByRef sTemplateBase As String, ByRef anTradePlanData As Byte())
        anTradePlanData = Nothing

        Dim oReader As System.Data.Common.DbDataReader
        Dim nBytesRead As Integer
        Dim nOffset As Integer
        Dim nBufferStart As Integer
        Dim anBuffer As Byte()
        ' Any further rows are never read; only the first row returned is used.
        Dim sSQL As String = "Select [TradePlanData], [TemplateBase] From [" & sUniqueID & "_Data]"

        oReader = oConn.GetDataReaderEx(sSQL)
        If oReader.HasRows Then
            oReader.Read()
            If Not Convert.IsDBNull(oReader("TradePlanData")) Then
                ' The blob is read in chunks of 1024 bytes. For a 2500-byte blob the reads return
                ' 1024, 1024 and 452 bytes, nOffset goes 1024, 2048, 2500, and the fourth read
                ' returns 0 and ends the loop.
                anBuffer = New Byte(1024) {}
                nBytesRead = CInt(oReader.GetBytes(0, nOffset, anBuffer, nBufferStart, 1024))
                nOffset = nOffset + nBytesRead
                ' Each pass grows the result to the new offset and copies the chunk just read to
                ' the position where it began, nOffset - nBytesRead.
                Do While nBytesRead > 0
                    ReDim Preserve anTradePlanData(nOffset)
                    Array.Copy(anBuffer, 0, anTradePlanData, nOffset - nBytesRead, nBytesRead)
                    anBuffer = New Byte(1024) {}
                    nBytesRead = CInt(oReader.GetBytes(0, nOffset, anBuffer, 0, 1024))
                    nOffset = nOffset + nBytesRead
                Loop
                ' The name is only read when a blob is present, so a row with a null blob leaves
                ' sTemplateBase untouched.
                sTemplateBase = CStr(oReader("TemplateBase"))
            End If
        End If
        oReader.Close()
    End Sub

    ''' <summary>
    ''' Checks the data table for exactly two columns: a 255-character key text column and a binary
    ''' column, with the key column as primary key. Any mismatch raises an error.
    ''' </summary>
    Private Sub ValidateTradePlanTables(ByVal sUniqueID As String, ByVal oConn As CADOConnection)
        ' And rather than AndAlso makes all four checks run, even after one has failed.
        If Not (oConn.FieldTypeCheck(sUniqueID & "_Data", "TemplateBase", OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(sUniqueID & "_Data", "TradePlanData", OleDbType.Binary, 0, False, False, Nothing) And _
                oConn.PrimaryKeyCheck(sUniqueID & "_Data", New String() {"TemplateBase"}) And _
                oConn.NumFieldCheck(sUniqueID & "_Data", 2)) Then
            Err.Raise(-1, "CBlockTradePlans.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row of the data table, leaving the table itself in place.
    ''' </summary>
    Private Sub ClearPlans(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        Dim sSQL As String = "Delete FROM [" & sUniqueID & "_Data]"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Brings the stored trade plan data up to the current format by checking the ini's
    ''' StrategyVersion against each older version string in turn. After each step the version is
    ''' saved, so an interrupted upgrade resumes from the last completed step.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        modSDK.UpdateVersion(oIni)

        Dim sVersion As String = oIni.LoadData("General", "StrategyVersion", "")

        ' A file already at the current version string skips every step; comparisons ignore case.
        If StrComp(sVersion, "2018 PR2S2", CompareMethod.Text) <> 0 Then
            ' For the oldest version, the update runs only if the old _TradePlans table exists;
            ' otherwise the version is simply marked current and nothing else is checked.
            If StrComp(sVersion, "2005 R1", CompareMethod.Text) = 0 Then
                If oConn.TableExists(msUniqueID & "_TradePlans") Then
                    UpdateTo2006PR4K(oConn, sVersion)
                    oIni.SaveData("General", "StrategyVersion", sVersion)
                Else
                    oIni.SaveData("General", "StrategyVersion", "2018 PR2S2")
                    Exit Sub
                End If
            End If
            ' Each update shown in this file sets sVersion to the current string, so once one of
            ' them runs, none of the later version checks match.
            If StrComp(sVersion, "2006 PR4K", CompareMethod.Text) = 0 Then
                UpdateTo2006PR5K(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2006 PR5K", CompareMethod.Text) = 0 Then
                UpdateTo2007PR2C(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR2C", CompareMethod.Text) = 0 Then
                UpdateTo2007PR3A(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR3A", CompareMethod.Text) = 0 Then
                UpdateTo2007PR3D(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR3D", CompareMethod.Text) = 0 Then
                UpdateTo2007PR3E(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR3E", CompareMethod.Text) = 0 Then
                UpdateTo2007PR3I(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR3I", CompareMethod.Text) = 0 Then
                UpdateTo2007PR3K(oConn, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2007 PR3K", CompareMethod.Text) = 0 Then
                UpdateTo2010PR3G(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3G", CompareMethod.Text) = 0 Then
                UpdateTo2010PR3H(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3H", CompareMethod.Text) = 0 Then
                UpdateTo2010PR3I(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3I", CompareMethod.Text) = 0 Then
                UpdateTo2010PR3K(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3K", CompareMethod.Text) = 0 Then
                UpdateTo2010PR3L(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3L", CompareMethod.Text) = 0 Then
                UpdateTo2011PR3L(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2011 PR3L", CompareMethod.Text) = 0 Then
                UpdateTo2011PR3X(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2011 PR3X", CompareMethod.Text) = 0 Then
                UpdateTo2013PR2G(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2013 PR2G", CompareMethod.Text) = 0 Then
                UpdateTo2016PR3A(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2016 PR3A", CompareMethod.Text) = 0 Then
                UpdateTo2016PR3D(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            ' This step has no data change; it only moves the version on so the following step
            ' runs.
            If StrComp(sVersion, "2016 PR3D", CompareMethod.Text) = 0 Then
                sVersion = "2018 R1"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2018 R1", CompareMethod.Text) = 0 Then
                UpdateTo2018PR2D(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves from the old _TradePlans table to the data table: it takes the template name of the
    ''' first enabled row, drops the old table, creates the new one and stores that named template
    ''' from the manager.
    ''' </summary>
    Private Sub UpdateTo2006PR4K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oReader As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_TradePlans") Then
            ' Only the first enabled row counts; further enabled rows are ignored.
            sSQL = "Select [Template] FROM [" & msUniqueID & "_TradePlans] WHERE [Enabled] = True"
            oReader = oConn.GetDataReader(sSQL)
            If oReader.HasRows Then
                oReader.Read()
                sTemplateName = CStr(oReader("Template"))
            End If
            oReader.Close()

            ' The old table is dropped even when no enabled row was found, and the new table is
            ' then left empty.
            sSQL = "Drop Table [" & msUniqueID & "_TradePlans]"
            oConn.ExecuteNonQuery(sSQL)
            CreateTradePlanTable(msUniqueID, oConn)

            ' A name the manager does not know gives a Nothing template, which SaveTemplateData
            ' turns into an empty table.
            If sTemplateName IsNot Nothing AndAlso sTemplateName.Length > 0 Then
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Looks up the stored template by its saved name and writes it again in the current
    ''' serialization; an unknown name empties the table.
    ''' </summary>
    Private Sub UpdateTo2006PR5K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            ' The blob is not used, and a row with a null blob leaves sTemplateBase as Nothing for
            ' the lookup below.
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, Nothing)
            oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
            If oTemplate IsNot Nothing Then
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Same steps as the previous update: re-save the template found by its stored name, or clear
    ''' the table if the name is not found.
    ''' </summary>
    Private Sub UpdateTo2007PR2C(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, Nothing)
            oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
            If oTemplate IsNot Nothing Then
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' The stored blob holds a single plan in an earlier format. It is wrapped in a new template
    ''' named from the key column, with that plan as the long plan and a clone of it as the short
    ''' plan.
    ''' </summary>
    Private Sub UpdateTo2007PR3A(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oPlan As ITradePlan
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim anTradePlanData As Byte() = Nothing
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, anTradePlanData)
            If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
                oStream = New MemoryStream(anTradePlanData)
                oReader = New BinaryReader(oStream)
                ' The version string tells the manager which earlier layout the bytes follow.
                oPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR2C")
                oTemplate = moTradePlanMgr.EmptyTemplate()
                oTemplate.TemplateName = sTemplateBase
                oTemplate.LongPlan = oPlan
                ' A clone is used so the long and short plans are separate objects.
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oPlan)
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                ' Without a blob, the template is looked up by name instead, as in the earlier
                ' updates.
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Same as the previous step, but reads the single stored plan with the "2007 PR3D" layout.
    ''' </summary>
    Private Sub UpdateTo2007PR3D(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oPlan As ITradePlan
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim anTradePlanData As Byte() = Nothing
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, anTradePlanData)
            If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
                oStream = New MemoryStream(anTradePlanData)
                oReader = New BinaryReader(oStream)
                oPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                oTemplate = moTradePlanMgr.EmptyTemplate()
                oTemplate.TemplateName = sTemplateBase
                oTemplate.LongPlan = oPlan
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oPlan)
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' From here on, the blob starts with the template name followed by a long and a short plan,
    ''' which are read in that order with the "2007 PR3D" layout.
    ''' </summary>
    Private Sub UpdateTo2007PR3E(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim anTradePlanData As Byte() = Nothing
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, anTradePlanData)
            If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
                oStream = New MemoryStream(anTradePlanData)
                oReader = New BinaryReader(oStream)
                oTemplate = moTradePlanMgr.EmptyTemplate()
                ' BinaryReader.ReadString reads a length-prefixed string, so the plan reads below
                ' start right after the name.
                oTemplate.TemplateName = oReader.ReadString()
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Same template layout as the previous step, with both plans read in the "2007 PR3E" format.
    ''' </summary>
    Private Sub UpdateTo2007PR3I(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim anTradePlanData As Byte() = Nothing
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, anTradePlanData)
            If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
                oStream = New MemoryStream(anTradePlanData)
                oReader = New BinaryReader(oStream)
                oTemplate = moTradePlanMgr.EmptyTemplate()
                oTemplate.TemplateName = oReader.ReadString()
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Same template layout again, with both plans read in the "2007 PR3I" format before being
    ''' saved in the current one.
    ''' </summary>
    Private Sub UpdateTo2007PR3K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTemplate As ITradePlanTemplate
        Dim oStream As MemoryStream
        Dim oReader As BinaryReader
        Dim anTradePlanData As Byte() = Nothing
        Dim sTemplateBase As String = Nothing

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateBase, anTradePlanData)
            If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
                oStream = New MemoryStream(anTradePlanData)
                oReader = New BinaryReader(oStream)
                oTemplate = moTradePlanMgr.EmptyTemplate()
                oTemplate.TemplateName = oReader.ReadString()
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateBase)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If

        sVersion = "2018 PR2S2"
    End Sub

End Class
