''' <summary>
''' Base for strategy blocks. Every interface adapter below passes Nothing for the CVotingResultBase
''' argument, so overrides of the typed methods must accept a null oResult.
''' </summary>
Public MustInherit Class CStrategyBlockBase
    Implements INSStrategyBlock
    Implements IOTVBAScriptNotify

    ''' <summary>
    ''' The constructor sets nothing, so msUniqueID starts as Nothing, the Boolean flags start False
    ''' and mdSettingsDate holds Date's default value until a derived class assigns them.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Set by derived classes. AddStrategyFinderParameters does nothing while mdelAddParam is
    ''' Nothing.
    ''' </summary>
    Protected mdelAddParam As DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' Nothing in this class reads or assigns mdelAddBlock. EditSettings and EditSettingsEx receive
    ''' a delegate of the same type as their delAddBlock argument, and derived classes decide
    ''' whether to store it here.
    ''' </summary>
    Protected mdelAddBlock As DelegateAddStrategyMakerBlock
    ''' <summary>
    ''' Backs UniqueID, and AddStrategyFinderParameters copies it into every parameter it forwards.
    ''' It stays Nothing until UniqueID is set, so forwarded parameters would then carry Nothing in
    ''' slot 1.
    ''' </summary>
    Protected msUniqueID As String
    ''' <summary>
    ''' Backs Checked only. BlockChecked keeps its own private flag further down.
    ''' </summary>
    Protected mbChecked As Boolean
    ''' <summary>
    ''' This class only reads mbDirty and mdSettingsDate. Only derived classes change them.
    ''' </summary>
    Protected mbDirty As Boolean
    Protected mdSettingsDate As Date
    ''' <summary>
    ''' No member of this class touches mcolTimeframes, so it stays Nothing unless a derived class
    ''' creates it.
    ''' </summary>
    Protected mcolTimeframes As SortedList


    ''' <summary>
    ''' The signature matches AddStrategyFinderParameters argument for argument, and that method
    ''' invokes it with the same order. Its fDisplayMax lands in the fifth slot, named fDisplayMay
    ''' here.
    ''' </summary>
    Public Delegate Sub DelegateAddStrategyFinderParameter( _
     ByVal asParam() As String, _
     ByVal nType As enuFieldType, _
     ByVal bDisplayValues As Boolean, _
     ByVal fDisplayMin As Single, _
     ByVal fDisplayMay As Single, _
     ByVal fDisplayIncrement As Single)

    ''' <summary>
    ''' This is the callback type that EditSettings and EditSettingsEx receive as delAddBlock.
    ''' </summary>
    Public Delegate Sub DelegateAddStrategyMakerBlock( _
  ByVal sUniqueID As String, _
  ByVal sType As String, _
  ByVal bChecked As Boolean, _
    ByVal bFromTemplateFlowChart As Boolean)
    ''' <summary>
    ''' GetParameterList, SetParameters and SetBlocks carry no Implements clause, so only callers
    ''' that hold the class type can reach them. Interface callers cannot.
    ''' </summary>
    Public MustOverride Sub GetParameterList(ByVal colList As SortedList)
    Public MustOverride Sub SetParameters(ByVal colList As SortedList)
    Public MustOverride Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() _
     As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex _
     As Integer, ByVal bSaveSettings As Boolean)
    Public MustOverride ReadOnly Property AcceptsMultipleConnections() As Boolean Implements INSStrategyBlock.AcceptsMultipleConnections
    ''' <summary>
    ''' The interface Analyze adapter is the only caller shown. oVotedSignals is ByRef so an
    ''' override may hand back a different signals object, and tSettings is ByRef all the way from
    ''' the interface caller, so changes to it travel back as well.
    ''' </summary>
    Public MustOverride Sub Analyze( _
      ByVal oDP As CNSDPBase, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lStartRec As Integer, _
      ByVal lNumRec As Integer, _
      ByVal bOptimize As Boolean, _
      ByRef tSettings As TypeAnalyzeSettings, _
      ByVal oSymbol As INSSymbol, _
      ByVal oResult As CVotingResultBase, _
      ByRef oVotedSignals As CVotingSignalsBase)
    ''' <summary>
    ''' Reached from INSStrategyBlock_ClickTrack, which casts oDP and oSignals before the call. A
    ''' null oSignals arrives here as Nothing rather than failing the cast.
    ''' </summary>
    Public MustOverride Sub ClickTrack( _
     ByVal nButton As Short, _
     ByVal nShift As Short, _
     ByVal sUniqueId As String, _
     ByVal oDP As CNSDPBase, _
     ByVal oResult As CVotingResultBase, _
     ByVal oSignals As CVotingSignalsBase, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByVal sName As String, _
     ByVal nType As OTBase2010.enuTrackType)
    ''' <summary>
    ''' The typed parameter order differs from the interface's. oResult is inserted between oDP and
    ''' oSignals, and the adapter fills it with Nothing.
    ''' </summary>
    Public MustOverride Sub ClickVote( _
      ByVal nButton As Short, _
      ByVal nShift As Short, _
      ByVal sStrategyId As String, _
      ByVal sBlockId As String, _
    ByVal oDP As CNSDPBase, _
    ByVal oResult As CVotingResultBase, _
     ByVal oSignals As CVotingSignalsBase, _
      ByVal oSymbol As INSSymbol, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lRec As Integer, _
      ByVal sStrategyPath As String)
    Public MustOverride Sub DeleteSettings(ByVal sPath As String) Implements INSStrategyBlock.DeleteSettings
    Public MustOverride Function Description() As String Implements INSStrategyBlock.Description
    ''' <summary>
    ''' The interface version receives only the block callback. EditSettingsEx below adds
    ''' delAddParam, the delegate AddStrategyFinderParameters forwards to, and it is not part of
    ''' INSStrategyBlock.
    ''' </summary>
    Public MustOverride Function EditSettings(ByVal sProfileName As String, ByVal sPath _
     As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean Implements INSStrategyBlock.EditSettings
    Public MustOverride Function EditSettingsEx( _
        ByVal sProfileName As String, _
        ByVal sPath As String, _
        ByVal delAddParam As DelegateAddStrategyFinderParameter, _
        ByVal delAddBlock As DelegateAddStrategyMakerBlock _
    ) As Boolean
    ''' <summary>
    ''' These three capability flags implement the interface directly, with no adapter and no
    ''' default, so every derived block must answer them.
    ''' </summary>
    Public MustOverride ReadOnly Property HasFilters() As Boolean Implements INSStrategyBlock.HasFilters
    Public MustOverride ReadOnly Property HasTracks() As Boolean Implements INSStrategyBlock.HasTracks
    Public MustOverride ReadOnly Property HasVote() As Boolean Implements INSStrategyBlock.HasVote
    Public MustOverride Sub LoadSettings( _
      ByVal sStrategyPath As String, _
      ByVal sProfilePath As String, _
      ByVal sResultsPath As String, _
      ByVal sStrategyPassWord As String) Implements INSStrategyBlock.LoadSettings
    ''' <summary>
    ''' This second overload also implements INSStrategyBlock.LoadSettings. Besides the paths, it
    ''' receives an open DAO database and an OleDb connection.
    ''' </summary>
    <CLSCompliant(False)> _
    Public MustOverride Sub LoadSettings( _
      ByVal sStrategyPath As String, _
      ByVal sProfilePath As String, _
      ByVal sResultsPath As String, _
      ByVal sStrategyPassWord As String, _
      ByVal oDB As dao.Database, _
      ByVal oADOConn As System.Data.OleDb.OleDbConnection) Implements INSStrategyBlock.LoadSettings
    Public MustOverride Function LongDescription() As String Implements INSStrategyBlock.LongDescription
    Public MustOverride Function Name() As String Implements INSStrategyBlock.Name
    ''' <summary>
    ''' Reached from INSStrategyBlock_Plot. There oPlot arrives as IOTSystemPlot and is cast to
    ''' CSystemPlotExBase, so a plot object of any other class throws before this runs.
    ''' </summary>
    Public MustOverride Sub Plot( _
      ByVal sUniqueId As String, _
      ByVal sName As String, _
      ByVal oDP As CNSDPBase, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lStartRec As Integer, _
      ByVal lNumRec As Integer, _
      ByVal oSymbol As INSSymbol, _
      ByVal oResult As CVotingResultBase, _
      ByVal oSignals As CVotingSignalsBase, _
      ByVal oPlot As CSystemPlotExBase, _
      ByVal oDisplaySettings As INSDisplaySettings)
    Public MustOverride Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean) Implements INSStrategyBlock.SaveSettings
    ''' <summary>
    ''' Both arrays are ByRef. A ReDim or reassignment inside the override replaces the arrays the
    ''' interface caller holds.
    ''' </summary>
    Public MustOverride Sub SetTimeFrames(ByVal nNumPCs As Short, _
      ByRef anPeriodicity() As enuPeriodicity, _
      ByRef anCompression() As Short)

    ''' <summary>
    ''' This is not on INSStrategyBlock. By default a block reports that it may not be the last
    ''' block.
    ''' </summary>
    Public Overridable ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            AllowedAsLastBlock = False
        End Get
    End Property

    ''' <summary>
    ''' The default returns Nothing and leaves bValidParams as the caller passed it.
    ''' </summary>
    Public Overridable Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, _
      ByVal sName As String, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal oResults As CVotingResultBase, _
      ByVal oSignals As CVotingSignalsBase, _
      ByVal bSystem As Boolean, _
      ByRef bValidParams As Boolean) As Single()
    End Function

    ''' <summary>
    ''' Defaults to True. NoOptimization also defaults to True, and Trainable defaults to none.
    ''' </summary>
    Public Overridable Function MechanicalExits() As Boolean Implements INSStrategyBlock.MechanicalExits
        ' The result is assigned through the function name, which returns the same value as a
        ' Return statement.
        MechanicalExits = True
    End Function

    Public Overridable Function NoOptimization() As Boolean Implements INSStrategyBlock.NoOptimization
        Return True
    End Function

    ''' <summary>
    ''' This is Overridable, but AddStrategyFinderParameters reads msUniqueID directly. An override
    ''' that stores the ID elsewhere would leave forwarded parameters stamped with the old field
    ''' value.
    ''' </summary>
    Public Overridable Property UniqueID() As String Implements INSStrategyBlock.UniqueID
        Get
            Return msUniqueID
        End Get
        Set(ByVal sNewValue As String)
            msUniqueID = sNewValue
        End Set
    End Property

    ''' <summary>
    ''' By default the block reports enuAITrainNone.
    ''' </summary>
    Public Overridable ReadOnly Property Trainable() As OTBase2010.enuAITrain Implements INSStrategyBlock.Trainable
        Get
            Trainable = OTBase2010.enuAITrain.enuAITrainNone
        End Get
    End Property

    ''' <summary>
    ''' This returns False until a derived class sets mbDirty, because the base class never writes
    ''' it.
    ''' </summary>
    Public Overridable ReadOnly Property Dirty() As Boolean Implements INSStrategyBlock.Dirty
        Get
            Return mbDirty
        End Get
    End Property

    ''' <summary>
    ''' This returns Date's default value until a derived class assigns mdSettingsDate.
    ''' </summary>
    Public Overridable ReadOnly Property SettingsDate() As Date Implements OTBase2010.INSStrategyBlock.SettingsDate
        Get
            Return mdSettingsDate
        End Get
    End Property

    ''' <summary>
    ''' Every block that does not override Symbol reports an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property Symbol() As String Implements OTBase2010.INSStrategyBlock.Symbol
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Every block that does not override Timeframe reports 0.
    ''' </summary>
    Public Overridable ReadOnly Property Timeframe() As Integer Implements OTBase2010.INSStrategyBlock.Timeframe
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Setup has no Implements clause, so only code that holds the class type sees it. The default
    ''' is an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property Setup() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Checked and BlockChecked are separate flags. Setting one does not change the other.
    ''' </summary>
    Public Overridable Property Checked() As Boolean
        Get
            Return mbChecked
        End Get
        Set(ByVal Value As Boolean)
            mbChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' This private flag can only change through the BlockChecked property. It starts False.
    ''' </summary>
    Private mbBlockChecked As Boolean
    Public Overridable Property BlockChecked() As Boolean
        Get
            Return mbBlockChecked
        End Get
        Set(ByVal Value As Boolean)
            mbBlockChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' This private flag can only change through the BlockReadOnly property. It starts False and
    ''' nothing here enforces it.
    ''' </summary>
    Private mbBlockReadOnly As Boolean
    Public Overridable Property BlockReadOnly() As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbBlockReadOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' The signals object is copied to a typed local and passed ByRef, then copied back after the
    ''' call. Without the copy back, a new signals object created by the override would be lost. The
    ''' cast throws if oVotedSignals is not a CVotingSignalsBase.
    ''' </summary>
    Private Sub INSStrategyBlock_Analyze( _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lStartRec As Integer, _
      ByVal lNumRec As Integer, _
      ByVal bOptimize As Boolean, _
      ByRef tSettings As OTBase2010.TypeAnalyzeSettings, _
      ByVal oSymbol As OTBase2010.INSSymbol, _
      ByRef oVotedSignals As OTBase2010.INSVotingSignals) _
        Implements OTBase2010.INSStrategyBlock.Analyze

        ' CType on a null reference yields Nothing, so a null oVotedSignals reaches Analyze as
        ' Nothing instead of throwing.
        Dim oDotNetVotedSignals As CVotingSignalsBase = CType(oVotedSignals, CVotingSignalsBase)

        ' The interface Analyze has no result argument, so Nothing fills the oResult slot.
        ' tSettings is passed on by reference unchanged.
        Call Analyze(CType(oDP, CNSDPBase), nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, _
            tSettings, oSymbol, Nothing, oDotNetVotedSignals)

        ' This must follow the call so a replacement reaches the interface caller's reference.
        oVotedSignals = oDotNetVotedSignals
    End Sub

    Private Sub INSStrategyBlock_ClickTrack( _
      ByVal nButton As Short, _
      ByVal nShift As Short, _
      ByVal sUniqueId As String, _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal sName As String, _
      ByVal nType As OTBase2010.enuTrackType) Implements OTBase2010.INSStrategyBlock.ClickTrack
        ' Nothing takes the oResult position, the fifth typed argument, so every argument after it
        ' shifts one place compared with the interface signature.
        Call ClickTrack(nButton, nShift, sUniqueId, CType(oDP, CNSDPBase), Nothing, _
            CType(oSignals, CVotingSignalsBase), nPeriodicity, nCompression, sName, nType)
    End Sub

    ''' <summary>
    ''' The interface order is sUniqueId, sName, oSignals, nPeriodicity, nCompression. The typed
    ''' method expects nPeriodicity and nCompression first, then oResults and oSignals, so the
    ''' adapter reorders the arguments.
    ''' </summary>
    Private Function INSStrategyBlock_GetParametersOfRightClickedItem( _
      ByVal sUniqueId As String, _
      ByVal sName As String, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal bSystem As Boolean, _
      ByRef bValidParams As Boolean) As Single() _
     Implements OTBase2010.INSStrategyBlock.GetParametersOfRightClickedItem

        ' bValidParams goes through by reference, so whatever the override writes, or the
        ' untouched incoming value under the default, reaches the interface caller.
        INSStrategyBlock_GetParametersOfRightClickedItem = GetParametersOfRightClickedItem(sUniqueId, _
            sName, nPeriodicity, nCompression, Nothing, CType(oSignals, CVotingSignalsBase), bSystem, bValidParams)
    End Function

    Private Sub INSStrategyBlock_ClickVote( _
      ByVal nButton As Short, _
      ByVal nShift As Short, _
      ByVal sStrategyId As String, _
      ByVal sBlockId As String, _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal oSymbol As OTBase2010.INSSymbol, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lRec As Integer, _
      ByVal sStrategyPath As String) _
     Implements OTBase2010.INSStrategyBlock.ClickVote

        ' oSymbol, nPeriodicity, nCompression, lRec and sStrategyPath pass through unchanged. Only
        ' oDP and oSignals are cast, and Nothing fills oResult.
        Call ClickVote(nButton, nShift, _
            sStrategyId, sBlockId, CType(oDP, CNSDPBase), Nothing, _
            CType(oSignals, CVotingSignalsBase), oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
    End Sub

    ''' <summary>
    ''' The arrays stay ByRef down to the override, so it can resize or replace them for the caller.
    ''' </summary>
    Private Sub INSStrategyBlock_SetTimeFrames( _
      ByVal nNumPCs As Short, _
      ByRef anSAPeriodicity() As OTBase2010.enuPeriodicity, _
      ByRef anSACompression() As Short) _
     Implements OTBase2010.INSStrategyBlock.SetTimeFrames

        ' No casting is needed because the array element types match, so the ByRef arrays go
        ' straight to the abstract method.
        Call SetTimeFrames(nNumPCs, anSAPeriodicity, anSACompression)

    End Sub

    Private Sub INSStrategyBlock_Plot( _
      ByVal sUniqueId As String, _
      ByVal sName As String, _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByVal lStartRec As Integer, _
      ByVal lNumRec As Integer, _
      ByVal oSymbol As OTBase2010.INSSymbol, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal oPlot As OTBase2010.IOTSystemPlot, _
      ByVal oDisplaySettings As OTBase2010.INSDisplaySettings) _
     Implements OTBase2010.INSStrategyBlock.Plot

        ' This makes three casts. oDP must derive from CNSDPBase, oSignals from CVotingSignalsBase
        ' and oPlot from CSystemPlotExBase; null values pass through as Nothing.
        Call Plot(sUniqueId, sName, CType(oDP, CNSDPBase), nPeriodicity, nCompression, lStartRec, _
            lNumRec, oSymbol, Nothing, CType(oSignals, CVotingSignalsBase), CType(oPlot, CSystemPlotExBase), oDisplaySettings)
    End Sub

    ''' <summary>
    ''' oStopInfo must derive from CStopInfoBase, or the cast throws.
    ''' </summary>
    Private Sub INSStrategyBlock_GetCurrentStops( _
      ByVal sUniqueId As String, _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal oStopInfo As OTBase2010.INSStopInfo) Implements OTBase2010.INSStrategyBlock.GetCurrentStops

        ' Nothing lands in the fourth argument, oResult, between the signals and the stop info.
        Call GetCurrentStops(sUniqueId, CType(oDP, CNSDPBase), CType(oSignals, CVotingSignalsBase), Nothing, CType(oStopInfo, CStopInfoBase))
    End Sub

    ''' <summary>
    ''' The ByRef outputs pass straight through, so values the override writes reach the interface
    ''' caller.
    ''' </summary>
    Private Function INSStrategyBlock_CurrentOrderDetails( _
      ByVal oDP As OTBase2010.INSDP, _
      ByVal oSignals As OTBase2010.INSVotingSignals, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByRef dSignalDate As Date, _
      ByRef dEntryDate As Date, _
      ByRef nAdvisor As Integer, _
      ByRef sClosestStop As String, _
      ByRef fClosestStopLevel As Single) As Boolean _
     Implements OTBase2010.INSStrategyBlock.CurrentOrderDetails

        ' The Boolean result of the typed method becomes the interface result, so a block without
        ' an override reports False.
        INSStrategyBlock_CurrentOrderDetails = CurrentOrderDetails(CType(oDP, CNSDPBase), CType(oSignals, CVotingSignalsBase), _
            nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, _
            fClosestStopLevel)
    End Function

    ''' <summary>
    ''' The default does nothing, so oStopInfo keeps whatever stops it already held when the
    ''' interface caller passed it in.
    ''' </summary>
    Public Overridable Sub GetCurrentStops( _
      ByVal sUniqueId As String, _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CVotingSignalsBase, _
      ByVal oResult As CVotingResultBase, _
      ByVal oStopInfo As CStopInfoBase)

    End Sub

    ''' <summary>
    ''' The default returns False and leaves every ByRef output unchanged.
    ''' </summary>
    Public Overridable Function CurrentOrderDetails( _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CVotingSignalsBase, _
      ByVal nPeriodicity As OTBase2010.enuPeriodicity, _
      ByVal nCompression As Short, _
      ByRef dSignalDate As Date, _
      ByRef dEntryDate As Date, _
      ByRef nAdvisor As Integer, _
      ByRef sClosestStop As String, _
      ByRef fClosestStopLevel As Single) As Boolean

    End Function

    ''' <summary>
    ''' The results and cache hooks from here to ResetCache default to doing nothing.
    ''' </summary>
    Public Overridable Sub DeleteSymbolResults(ByVal sSymbol As String, _
            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType)
    End Sub

    Public Overridable Sub DeleteResultsNotInFL(ByVal sProfilePath As String)
    End Sub

    Public Overridable Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, _
                    ByVal sKeepFilter As String, _
                    ByVal bStaticList As Boolean)
    End Sub

    Public Overridable Sub ReleaseResultsDatabase()
    End Sub

    Public Overridable Sub AcquireResultsDatabase(ByVal sResultsDB As String)
    End Sub

    Public Overridable Sub ResetCache()
    End Sub

    ''' <summary>
    ''' Forwards a parameter definition to the registered delegate after stamping this block's ID
    ''' into asParam(1). asParam needs at least two elements, and the caller's array is changed in
    ''' place.
    ''' </summary>
    Public Sub AddStrategyFinderParameters( _
     ByVal asParam() As String, _
     ByVal nType As enuFieldType, _
     ByVal bDisplayValues As Boolean, _
     ByVal fDisplayMin As Single, _
     ByVal fDisplayMax As Single, _
     ByVal fDisplayIncrement As Single)
        ' With no delegate registered, the method returns before touching asParam, so the caller's
        ' slot 1 keeps its value.
        If mdelAddParam Is Nothing Then
            Exit Sub
        End If

        ' This overwrites whatever the caller put in slot 1.
        asParam(1) = msUniqueID
        ' For example, asParam = {"Period", "x"} with msUniqueID = "B7" is sent as {"Period",
        ' "B7"}. The delegate runs synchronously on this thread, so any exception it throws
        ' propagates to the caller.
        Call mdelAddParam.Invoke(asParam, nType, bDisplayValues, fDisplayMin, fDisplayMax, fDisplayIncrement)
    End Sub

#Region " IOTVBAScriptNotify Interface Implementation "

    ''' <summary>
    ''' Calls Name(), which every derived block must supply.
    ''' </summary>
    Public Overridable ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
        Get
            ' Name is MustOverride, so the script notifier sees exactly the name the derived block
            ' reports.
            VBAScriptNotifyName = Name()
        End Get
    End Property

    ''' <summary>
    ''' Stays 0 until set through VBAScriptNotifyUniqueID.
    ''' </summary>
    Private mnVBAScriptUniqueID As Integer = 0
    ''' <summary>
    ''' Unlike its neighbours, this property is not Overridable. It only stores and returns the
    ''' integer it is given.
    ''' </summary>
    Public Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Get
            VBAScriptNotifyUniqueID = mnVBAScriptUniqueID
        End Get
        Set(ByVal Value As Integer)
            mnVBAScriptUniqueID = Value
        End Set
    End Property

    ''' <summary>
    ''' Every block reports medium notify priority unless it overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
        Get
            Return enumNotifyPriority.enuMedium
        End Get
    End Property

    Public Overridable Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, _
                        ByVal sProgID As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
        'Default implementation does nothing
    End Sub

    ''' <summary>
    ''' Both arrays arrive ByRef, so an override could resize or replace the caller's arrays. The
    ''' default leaves them untouched.
    ''' </summary>
    Public Overridable Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, _
                     ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
        'Default implementation does nothing
    End Sub

    Public Overridable Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
        'Default implementation does nothing
    End Sub

#End Region

    ''' <summary>
    ''' DelegatesUpdated has no Implements clause, so only code that holds the class type can call
    ''' it.
    ''' </summary>
    Public Overridable Sub DelegatesUpdated(ByVal nCompileType As enuVBACompileProject)
        'Default implementation does nothing
    End Sub

End Class
